' Defines a report whose constructor builds its designer layout, then passes loadLanguage a table
' of captions for its account, debit and credit labels.
Namespace Reports.StandardReports
Public Class rptARSalesJournalSummary

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys are control names; entries hold English text, a stringKey and FR, ES and DE
        ' captions, while entries such as Debit1 are empty.
        loadLanguage("{'TextBox12':{'FR':'Résumé du compte','stringKey':33710,'text':'Account Summary','ES':'Resumen de la cuenta','DE':'Kontozusammenfassung'},'Debit1':{},'TextBox9':{},'TextBox7':{'FR':'Débit','stringKey':33712,'text':'Debit','ES':'Débito','DE':'Debit'},'S_33710':{'stringKey':33710,'text':'Account Summary'},'TextBox8':{'FR':'Crédit','stringKey':33713,'text':'Credit','ES':'Crédito','DE':'Kredit'},'Credit1':{},'TextBox6':{'FR':'Compte','stringKey':33711,'text':'Account','ES':'Cuenta','DE':'Konto'},'TextBox10':{},'TextBox11':{}}")
    End Sub

    Private Sub rptARSalesJournalSummary_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

    End Sub
End Class
End Namespace
