' Sets up the billing worksheet section report. It holds fields that callers can set, a
' data-access object, three sets of running totals and the report's section objects, then builds
' the layout and loads translated captions when constructed. The constructor runs in a fixed
' order: the base report first, then InitializeComponent, then loadLanguage with a map keyed by
' control name. The section fields are declared WithEvents so that methods with Handles clauses
' can receive section events.
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptBillingWorksheet
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	''' <summary>
	''' Public and empty by default, so the invoice number can be assigned after the report object
	''' is constructed.
	''' </summary>
	Public sInvoiceNumber As String = ""
	''' <summary>
	''' Defaults to the English word Client. Because the field is public, a caller can replace it
	''' before the report runs.
	''' </summary>
	Public clientText As String = "Client"
	''' <summary>
	''' Public and empty by default, like sInvoiceNumber. A caller can assign it after construction.
	''' </summary>
	Public glCompanyLogo As String = ""

	''' <summary>
	''' A new instance is created for each report object. In VB, field initializers run right after
	''' MyBase.New and before the rest of the constructor, so d already exists when
	''' InitializeComponent is called.
	''' </summary>
	Dim d As New GALTEVIO.Framework.DAL
#Region "Local Variables"
	''' <summary>
	''' First set of five accumulators: quantity, cost, billable cost, amount billed and unbilled
	''' amount. They are Doubles starting at zero, so fractional amounts are subject to binary
	''' rounding, for example 0.1 + 0.2 gives 0.30000000000000004.
	''' </summary>
	Dim mdTotalQuantity As Double = 0
	''' <summary>
	''' Each field ending in 2 mirrors its partner above, giving a second, independent set of the
	''' same five measures.
	''' </summary>
	Dim mdTotalQuantity2 As Double = 0
	Dim mdTotalCost As Double = 0
	Dim mdTotalCost2 As Double = 0
	Dim mdTotalBillableCost As Double = 0
	Dim mdTotalBillableCost2 As Double = 0
	Dim mdTotalAmountBilled As Double = 0
	Dim mdTotalAmountBilled2 As Double = 0
	Dim mdTotalUnbilledAmount As Double = 0
	Dim mdTotalUnbilledAmount2 As Double = 0
	''' <summary>
	''' The grand totals form a third set covering the same five measures. Unlike the other two
	''' sets, they have no 2 variant.
	''' </summary>
	Dim mdGrandTotalQuantity As Double = 0
	Dim mdGrandTotalCost As Double = 0
	Dim mdGrandTotalBillableCost As Double = 0
	Dim mdGrandTotalAmountBilled As Double = 0
	Dim mdGrandTotalUnbilledAmount As Double = 0
#End Region

#Region "Variables"
	''' <summary>
	''' These fields start as Nothing. Assigning an object to a WithEvents field attaches its
	''' Handles-clause methods, and reassigning the field detaches them from the previous object.
	''' </summary>
	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing

	''' <summary>
	''' GroupHeader1 and GroupHeader2 are Public, unlike ProjectHeader, so code outside this class
	''' can reach them. The same applies to GroupFooter1 and GroupFooter2 below.
	''' </summary>
	Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	''' <summary>
	''' ProjectHeader and ProjectFooter are declared around Detail and stay Private to this class.
	''' </summary>
	Private WithEvents ProjectHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents ProjectFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
	Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

#End Region

#Region "Internal Functions"


	''' <summary>
	''' Constructor for class
	''' </summary>
	Public Sub New()
		' VB requires MyBase.New to be the first statement, so ActiveReportBase finishes its own
		' setup before this class's field initializers and InitializeComponent run.
		MyBase.New()

		'This section is required to support the Activereports Designer
		InitializeComponent()
		' The argument is a JSON-style map. Each key names a report control or an S_ label string,
		' and each value holds an English text, a stringKey and, in most entries, FR, ES and DE
		' versions. Some entries are empty objects with no text at all.
		loadLanguage("{'TextBox18':{},'TextBox19':{},'TextBox14':{'FR':'Dépenses:','stringKey':33752,'text':'Expense:','ES':'Gasto:','DE':'Kosten:'},'TextBox15':{'FR':'Total:','stringKey':33753,'text':'Total:','ES':'Total:','DE':'gesamt:'},'TextBox16':{'FR':'Budget','stringKey':33907,'text':'Budget','ES':'Presupuesto','DE':'Budget'},'l9':{'FR':'Numéro de facture','stringKey':33743,'text':'Invoice Number','ES':'Número de factura','DE':'Rechnungsnummer'},'TextBox10':{'text':'Project :','DE':'Projekt:','stringKey':33748,'ES':'Proyecto:','FR':'Projet:'},'TextBox11':{'text':'AE:','DE':'Ae:','stringKey':33746,'ES':'Ae:','FR':'Ae:'},'TextBox12':{},'TextBox13':{'FR':'Travail:','stringKey':33902,'text':'Labor:','ES':'Trabajo:','DE':'Arbeit:'},'TextBox4':{'FR':'Client:','stringKey':33898,'text':'Client :','ES':'Cliente:','DE':'Kunde:'},'TextBox23':{},'l1':{'FR':'ID de tâche','stringKey':33899,'text':'Task ID','ES':'ID de tarea','DE':'Aufgaben-ID'},'l5':{'FR':'Quantité','stringKey':33745,'text':'Quantity','ES':'Cantidad','DE':'Menge'},'txtTotalUnbilledAmount':{},'txtCurrencySummary':{},'TextBox8':{'FR':'Statut:','stringKey':33742,'text':'Status:','ES':'Estado:','DE':'Status:'},'TextBox6':{},'txtTotalCost':{},'txtTotalQuanitity':{},'TextBox2':{'FR':'Ae:','stringKey':33746,'text':'AE:','ES':'Ae:','DE':'Ae:'},'txtTotalAmountBilled':{},'txtProjectName':{},'TextBox45':{},'TextBox46':{'FR':'Montant total non facturé :','stringKey':33904,'text':'Total Unbilled Amount:','ES':'Importe total no facturado:','DE':'Nicht abgerechneter Gesamtbetrag insgesamt:'},'TextBox40':{'FR':'Numéro auto unique','stringKey':33905,'text':'Unique Auto Number','ES':'Número automático único','DE':'Eindeutige Autonummer'},'txtTotalBillableCost':{},'S_35837':{'text':'No','DE':'Nein','stringKey':35837,'ES':'No','FR':'non'},'TextBox28':{'FR':'Non facturé','stringKey':33751,'text':'Unbilled','ES':'Sin facturar','DE':'Unbilled'},'TextBox29':{},'TextBox24':{'FR':'Restant','stringKey':33894,'text':'Remaining','ES':'Restante','DE':'verbleibend'},'TextBox25':{},'TextBox26':{},'TextBox27':{},'TextBox20':{'FR':'Réelle','stringKey':33895,'text':'Actual','ES':'Real','DE':'Aktuell'},'txtStatus':{'FR':'Statut','stringKey':33903,'text':'Status','ES':'Estado','DE':'Status'},'TextBox22':{},'txtNetCost':{'FR':'Coût net','stringKey':33901,'text':'Net Cost','ES':'Coste neto','DE':'Nettokosten'},'l2':{'FR':'Type','stringKey':33747,'text':'Type','ES':'Tipo','DE':'Typ'},'S_35836':{'text':'Billing Title','DE':'Abrechnungstitel','stringKey':35836,'ES':'Título de facturación','FR':'Titre de facturation'},'TextBox5':{'text':'Client :','stringKey':33898},'S_35834':{'text':'Billing Worksheet','DE':'Abrechnungsarbeitsblatt','stringKey':35834,'ES':'Hoja de trabajo de facturación','FR':'Feuille de calcul de facturation'},'S_35835':{'text':'Item/Service','DE':'Artikel/Service','stringKey':35835,'ES':'Artículo/Servicio','FR':'Article/Service'},'S_35838':{'text':'No Account Manager','DE':'Kein Account Manager','stringKey':35838,'ES':'Sin administrador de cuentas','FR':'Pas de Gestionnaire de compte'},'S_35839':{'text':'No Campaign','DE':'Keine Kampagne','stringKey':35839,'ES':'Sin campaña','FR':'Pas de campagne'},'txtProjectStatus':{},'l7':{'FR':'Montant brut','stringKey':33741,'text':'Gross Amount','ES':'Importe bruto','DE':'Bruttobetrag'},'TextBox21':{},'txtCustomerName':{},'S_35841':{'text':'Totals for ','DE':'Summen für ','stringKey':35841,'ES':'Totales para ','FR':'Totaux pour '},'TextBox7':{},'l4':{'FR':'Description','stringKey':33740,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'TextBox3':{'FR':'Projet:','stringKey':33748,'text':'Project :','ES':'Proyecto:','DE':'Projekt:'},'TextBox17':{},'txtCurrency':{},'TextBox1':{'FR':'État du projet :','stringKey':33744,'text':'Project Status:','ES':'Estado del proyecto:','DE':'Projektstatus:'},'txtAccountManagerName':{},'TextBox9':{},'txtGroupHeader':{},'txtBilled':{'FR':'Facturé','stringKey':33906,'text':'Billed','ES':'Facturado','DE':'Abgerechnet'},'TextBox38':{},'TextBox39':{},'TextBox34':{'FR':'Avance facturée:','stringKey':33749,'text':'Advance Billed:','ES':'Facturado anticipado:','DE':'Voraus Rechnung gestellt:'},'TextBox35':{'FR':'Avance billed Open:','stringKey':33750,'text':'Advance Billed Open:','ES':'Apertura anticipada de facturación:','DE':'Advance Billed Open:'},'TextBox36':{},'TextBox37':{},'TextBox30':{},'TextBox31':{},'TextBox32':{'FR':'Commandes ouvertes brutes :','stringKey':33896,'text':'Open Orders Gross:','ES':'Ordenes abiertas brutas:','DE':'Offene Aufträge Brutto:'},'TextBox33':{'FR':'Montant facturé :','stringKey':33897,'text':'Amount Billed:','ES':'Importe facturado:','DE':'In Rechnung gestellter Betrag:'},'S_35840':{'text':'No Campaign Segment','DE':'Kein Kampagnensegment','stringKey':35840,'ES':'Sin segmento de campaña','FR':'Aucun segment de campagne'},'l3':{'FR':'Date','stringKey':33900,'text':'Date','ES':'Fecha','DE':'Datum'}}")
	End Sub

#End Region

End Class
End Namespace
