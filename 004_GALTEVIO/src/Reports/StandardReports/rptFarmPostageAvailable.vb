' Builds a report whose constructor sets up its designer controls and their French, Spanish and
' German captions, then gives it the shared layout titled "Postage Available" when the report
' starts.
Namespace Reports.StandardReports
Public Class rptFarmPostageAvailable

    Public Sub New()
        InitializeComponent()
        ' The table maps each control name to a stringKey, English text and FR, ES and DE text;
        ' controls listed with empty braces carry no text here. It is loaded after
        ' InitializeComponent so the named controls already exist.
        loadLanguage("{'txtDueDate':{},'Field40':{'FR':'Date d’échéance','stringKey':34123,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'TextBox5':{},'txtClientFullName':{},'txtOutsideCosts':{},'TextBox4':{},'TextBox3':{},'S_35884':{'text':'Postage Available','DE':'Porto verfügbar','stringKey':35884,'ES':'Envío disponible','FR':'Frais d’affranchissement disponibles'},'TextBox1':{'FR':'Coûts extérieurs','stringKey':34121,'text':'Outside Costs','ES':'Costos externos','DE':'Externe Kosten'},'Field41':{'FR':'Montant payé','stringKey':34122,'text':'Amount Paid','ES':'Importe pagado','DE':'Bezahlter Betrag'},'txtAdvanceBill':{},'txtProjectFullName':{},'txtAmountOpen':{},'TextBox6':{},'Field39':{'FR':'Projet','stringKey':34125,'text':'Project','ES':'Proyecto','DE':'Projekt'},'Field38':{'FR':'Nom complet du client','stringKey':34126,'text':'Client Full Name','ES':'Nombre completo del cliente','DE':'Vollständiger Clientname'},'TextBox2':{'FR':'Montant ouvert','stringKey':34127,'text':'Amount Open','ES':'Importe abierto','DE':'Betrag offen'},'Field36':{'FR':'Client ID','stringKey':34128,'text':'Client ID','ES':'ID de cliente','DE':'Client-ID'},'Field58':{'FR':'Facture avancée de facturation','stringKey':34124,'text':'Advanced Billing Invoice','ES':'Factura ción avanzada','DE':'Erweiterte Abrechnungsrechnung'},'txtAmountPaid':{},'txtClientID':{}}")
    End Sub

    ''' <summary>
    ''' The handler is bound through Handles MyBase.ReportStart, so its rptCheckListing name has no
    ''' effect on when it runs.
    ''' </summary>
    Private Sub rptCheckListing_ReportStart(sender As Object, e As System.EventArgs) Handles MyBase.ReportStart
        ' The title key 35884 and its English text match the S_35884 entry loaded in the
        ' constructor.
        Me.setLayout(Me, localize("|35884|Postage Available|"), 1, "", 1, Nothing, "")

    End Sub

End Class
End Namespace
