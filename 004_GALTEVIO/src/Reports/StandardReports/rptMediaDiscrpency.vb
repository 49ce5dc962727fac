' Declares the fields and constructor of a partial ActiveReports section report based on
' ActiveReportBase, with report, page and detail sections and group headers and footers at three
' levels. Public fields for a wrap flag, a hide-details setting, an invoice DataView and three
' group-by strings are open to callers. Three private row-filter strings go with the three group
' levels. Construction runs InitializeComponent first, then hands loadLanguage a table of control
' names with their label texts and translations.
Imports System.Data
Imports GALTEVIO.Framework.Classes
Imports WJFramework.Classes
Imports WJFramework.Classes.Validators.Assertion
Imports WJFramework.Classes.Validators.Exceptions


Namespace Reports.StandardReports
Partial Public Class rptMediaDiscrpency
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' The sections are declared WithEvents so that methods with Handles clauses can bind to their
    ''' events, such as formatting a group header when it is printed.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    ''' <summary>
    ''' These fields have no explicit initializer, unlike the sections above, but Visual Basic
    ''' reference fields start as Nothing anyway, so both forms begin in the same state.
    ''' </summary>
    Private WithEvents txtAcctMgr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The third group level is Public, like the first two group headers and footers, so code
    ''' outside the class can reach it and its header text box.
    ''' </summary>
    Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' These public fields are read and written directly, with no property wrapper, so no
    ''' validation runs when a caller assigns them.
    ''' </summary>
    Public notToWrap As Boolean
    Public miHideDetails As Integer
    Public mdvInvoices As DataView
    ''' <summary>
    ''' There are three group-by strings, one for each group level; the private row filters below
    ''' match them one to one.
    ''' </summary>
    Public sGroupBy1 As String
    Public sGroupBy2 As String
    Public sGroupBy3 As String
    ''' <summary>
    ''' The filters are private, unlike the group-by strings, so only code inside this class can
    ''' change them. They start as empty strings rather than Nothing.
    ''' </summary>
    Private sGroupRowFilter As String = ""
    Private sGroup2RowFilter As String = ""
    Private sGroup3RowFilter As String = ""

    ''' <summary>
    ''' The constructor takes no arguments; a caller fills in the public fields after creating the
    ''' report.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent because the table is keyed by control names such as
        ' txtAcctMgr and TextBox1. Each entry gives a stringKey, a default text and FR, ES and DE
        ' texts. Entries with empty braces carry no text. lblGrossDifference, lblNetInvoiced and
        ' lblNetOrdered have only English text, and they reuse stringKeys 34398, 34395 and 34407
        ' from lblNetDifference, lblGrossInvoiced and lblGrossOrdered.
        loadLanguage("{'TextBox18':{'FR':'Totaux','stringKey':34396,'text':'Totals','ES':'Totales','DE':'Summen'},'txtPageNumber':{'FR':'#','stringKey':34394,'text':'#','ES':'#','DE':'#'},'txtGF3GrossInvoiced':{},'txtGF3GrossOrdered':{},'txtNetInvoiced':{},'lblGrossInvoiced':{'FR':'Facturés','stringKey':34395,'text':'Invoiced','ES':'Facturado','DE':'Rechnung gestellt'},'txtGrossInvoiced':{},'txtGF2GrossOrdered':{},'txtFooter2':{},'txtGrossOrdered':{},'txtNetInvoices':{},'txtGF1NetInvoiced':{},'txtGF1GrossInvoiced':{},'txtGrp1NetInvoices':{},'txtGF3NetInvoiced':{},'txtGrp3GrsInvoices':{},'txtGF3NetDifference':{},'txtGF2NetDifference':{},'txtFooter3':{},'lblOrderNumber':{'FR':'commande #','stringKey':34397,'text':'Order #','ES':'Orden #','DE':'Bestellung #'},'txtGrossDifference':{},'S_35972':{'text':'pd.','DE':'Pd.','stringKey':35972,'ES':'Pd.','FR':'.'},'txtHeader3':{},'txtGTNetInvoiced':{},'lblNetDifference':{'FR':'Différence','stringKey':34398,'text':'Difference','ES':'Diferencia','DE':'Unterschied'},'lblNetInvoices':{'FR':'Vendeur Inv.','stringKey':34399,'text':'Vendor Inv.','ES':'Proveedor Inv.','DE':'Kreditor Inv.'},'txtLineNumber':{},'lblGross':{'FR':'Brut','stringKey':34400,'text':'Gross','ES':'Bruto','DE':'Brutto'},'txtStartDate':{},'txtNetDifference':{},'txtGrp3NetInvoices':{},'txtHeader1':{},'lblGrossDifference':{'text':'Difference','stringKey':34398},'txtGrp2NetInvoices':{},'txtGTNetOrdered':{},'txtShortDescription':{},'txtConditions':{},'txtPageCount':{'FR':'M','stringKey':34401,'text':'m','ES':'M','DE':'M'},'lblStartDate':{'FR':'Date de début','stringKey':34402,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'lblName':{'FR':'Nom','stringKey':34403,'text':'Name','ES':'Nombre','DE':'Namen'},'txtGF3NetOrdered':{},'txtGTGrossDifference':{},'txtFooter1':{},'txtGTGrossOrdered':{},'txtGrp2GrsInvoices':{},'txtGF2GrossDifference':{},'txtGF1GrossDifference':{},'lblEndDate':{'FR':'Date de fin','stringKey':34405,'text':'End Date','ES':'Fecha de finalización','DE':'Enddatum'},'txtEndDate':{},'txtGF1GrossOrdered':{},'txtAcctMgr':{},'txtGTNetDifference':{},'txtGF2NetInvoiced':{},'lblNetInvoiced':{'text':'Invoiced','stringKey':34395},'txtGrossInvoices':{},'lblTopLabel':{'FR':'Rapport sur les détails des médias','stringKey':34406,'text':'Media Details Report','ES':'Informe de detalles de los medios de comunicación','DE':'Medienbericht'},'lblGrossOrdered':{'FR':'Commandé','stringKey':34407,'text':'Ordered','ES':'Ordenó','DE':'Bestellt'},'txtPurchaseOrderNumber':{},'txtDatePrinted':{},'txtGF2NetOrdered':{},'TextBox1':{'FR':'Gestionnaire de compte','stringKey':34408,'text':'Account Manager','ES':'Gerente de cuenta','DE':'Account Manager'},'txtGF2GrossInvoiced':{},'txtGF1NetOrdered':{},'lblGrossInvoices':{'FR':'Client Inv.','stringKey':34409,'text':'Client Inv.','ES':'Cliente Inv.','DE':'Client Inv.'},'txtGrp1GrsInvoices':{},'lblLineNumber':{'FR':'Ligne #','stringKey':34404,'text':'Line #','ES':'Línea #','DE':'Linie #'},'txtGTGrossInvoiced':{},'txtHeader2':{},'txtNetOrdered':{},'txtCompanyName':{},'txtGF3GrossDifference':{},'lblNet':{'FR':'Net','stringKey':34410,'text':'Net','ES':'Red','DE':'netto'},'txtGF1NetDifference':{},'lblNetOrdered':{'text':'Ordered','stringKey':34407}}")
    End Sub

End Class
End Namespace
