' Sets up a localized section report: the constructor builds the controls and registers their
' label translations, and ReportStart applies the layout with a translated title and shows or
' hides the unique auto number pair. Callers must set AutoNbrVisible before the report starts.
Imports GALTEVIO.Reports.StandardReports.SectionReportExtension
Namespace Reports.StandardReports
Partial Public Class rptGLMissingTransactions
    ''' <summary>
    ''' Defaults to False, so both unique auto number controls stay hidden unless the caller sets it
    ''' to True.
    ''' </summary>
    Public AutoNbrVisible As Boolean

    Public Sub New()
        InitializeComponent()
        ' Entries with empty braces carry no text; the others give English text plus FR, ES and DE
        ' strings under a string key.
        loadLanguage("{'TextBox7':{},'nbrUniqueAutoNbr':{},'txtUniqueAutoNbr':{'FR':'Numéro auto unique','stringKey':34165,'text':'Unique Auto Number','ES':'Número automático único','DE':'Eindeutige Autonummer'},'TextBox4':{'FR':'Montant','stringKey':34166,'text':'Amount','ES':'Cantidad','DE':'Menge'},'TextBox3':{'FR':'Statut','stringKey':34167,'text':'Status','ES':'Estado','DE':'Status'},'txtTask':{},'TextBox10':{},'TextBox11':{},'TextBox12':{},'TextBox6':{'FR':'Date d’affichage','stringKey':34164,'text':'Posting Date','ES':'Fecha de contabilización','DE':'Buchungsdatum'},'lblTask':{'FR':'Société','stringKey':34169,'text':'Company','ES':'Empresa','DE':'Unternehmen'},'TextBox9':{},'S_35931':{'text':'Transactions Missing From GL Posting','DE':'Von DER GL-Buchung fehlende Buchungen','stringKey':35931,'ES':'Transacciones que faltan de la contabilización gl','FR':'Transactions manquantes dans l’affichage GL'},'TextBox2':{'FR':'Approbateur','stringKey':34170,'text':'Approver','ES':'Aprobador','DE':'Genehmiger'},'TextBox8':{},'TextBox5':{'FR':'Numéro de réf','stringKey':34168,'text':'Ref Number','ES':'Número de referencia','DE':'Ref-Nummer'}}")
    End Sub

    Private Sub rptGLMissingTransactions_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

        Me.setLayout(Me, localize("|35931|Transactions Missing From GL Posting|"), 1, "", 1, Nothing, "")
        ' The caption and the number field are toggled together, so they always show or hide as a
        ' pair.
        txtUniqueAutoNbr.Visible = AutoNbrVisible
        nbrUniqueAutoNbr.Visible = AutoNbrVisible
    End Sub
End Class
End Namespace
