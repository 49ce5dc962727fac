' Defines a localized billing-and-costs report on ActiveReportBase. The constructor builds the
' controls and loads their captions in four languages. When the report starts, it sets the page
' layout under a localized title and reads the InvoiceNumber field.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptVelvaLixBilling
  Inherits ActiveReportBase

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    ' Keys name controls created by InitializeComponent just above. Each filled entry holds
    ' English text, a string key and French, Spanish and German captions. Empty entries carry no
    ' translation.
    loadLanguage("{'Field53':{},'Field2':{'FR':'Date de la facture','stringKey':33912,'text':'Invoice Date','ES':'Fecha de la factura','DE':'Rechnungsdatum'},'TextBox8':{},'TextBox1':{'FR':'Estimation #','stringKey':33913,'text':'Estimate #','ES':'Estimación #','DE':'Schätzung #'},'TextBox2':{'FR':'Date d’estimation','stringKey':33914,'text':'Estimate Date','ES':'Fecha de estimación','DE':'Schätzdatum'},'TextBox3':{'FR':'Montant d’estimation','stringKey':33915,'text':'Estimate Amount','ES':'Importe estimado','DE':'Schätzbetrag'},'TextBox7':{},'TextBox10':{},'S_35845':{'text':'Billing and Costs','DE':'Abrechnung und Kosten','stringKey':35845,'ES':'Facturación y costos','FR':'Facturation et coûts'},'txtTotalCost':{},'txtUnbilledExpenses':{},'TextBox6':{},'Field9':{'FR':'Montant de la facture','stringKey':33917,'text':'Invoice Amount','ES':'Importe de la factura','DE':'Rechnungsbetrag'},'Field7':{'FR':'Article de facturation','stringKey':33916,'text':'Billing Item','ES':'Artículo de facturación','DE':'Fakturierungsartikel'},'txtDetail':{},'txtUnbilledExpensesCostGT':{},'TextBox4':{'FR':'Estimation du coût','stringKey':33918,'text':'Estimate Cost','ES':'Costo estimado','DE':'Geschätzte Kosten'},'txtInvoiceNumber':{},'TextBox5':{},'Field56':{'FR':'Facture #','stringKey':33919,'text':'Invoice #','ES':'Factura #','DE':'Rechnung #'},'txtUnbilledExpensesCost':{},'Field15':{'FR':'Directeur de compte','stringKey':33920,'text':'Account Executive','ES':'Ejecutivo de cuenta','DE':'Account Executive'},'Field10':{'FR':'Classe','stringKey':33921,'text':'Class','ES':'Clase','DE':'Klasse'},'Field12':{'FR':'Projet','stringKey':33922,'text':'Project','ES':'Proyecto','DE':'Projekt'},'txtActualHours':{},'TextBox9':{},'Field64':{},'Field55':{'FR':'Grands Totaux','stringKey':33923,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'},'Field60':{'FR':'Client','stringKey':33924,'text':'Client','ES':'Cliente','DE':'Kunde'}}")
  End Sub

  Private Sub rptVelvaLixBilling_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
    Dim invNumber As String

    ' The title string packs string key 35845 and its English text between pipes, matching the
    ' S_35845 entry loaded in the constructor.
    setLayout(Me, localize("|35845|Billing and Costs|"), 1, "", 1, Nothing, "")
    ' This runs once in ReportStart, before any detail row is formatted, so it is not a per-row
    ' value.
    invNumber = Me.Fields("InvoiceNumber").Value

  End Sub

  ''' <summary>
  ''' Fires before each detail row is rendered; with an empty body, rows keep their designed
  ''' formatting.
  ''' </summary>
  Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
  End Sub

End Class
End Namespace
