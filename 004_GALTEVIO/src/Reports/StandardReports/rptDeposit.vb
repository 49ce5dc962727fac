' Builds a deposit summary section report on ActiveReportBase; the constructor first creates the
' designer controls, then hands loadLanguage a string of captions keyed by control name.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Public Class rptDeposit
    Inherits ActiveReportBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Each entry pairs a control name with a stringKey, its English text and FR, ES and DE
        ' variants; controls given an empty object, such as txtDatePrinted or txtAccountNumber,
        ' carry no caption data here.
        loadLanguage("{'txtPageCount':{'FR':'M','stringKey':34077,'text':'m','ES':'M','DE':'M'},'txtDatePrinted':{},'TextBox7':{'FR':'Montant','stringKey':34078,'text':'Amount','ES':'Cantidad','DE':'Menge'},'txtPageNumber':{'FR':'#','stringKey':34079,'text':'#','ES':'#','DE':'#'},'TextBox4':{'FR':'Méthode Pmt','stringKey':34082,'text':'Pmt Method','ES':'Método Pmt','DE':'Pmt-Methode'},'TextBox3':{'FR':'Référence','stringKey':34081,'text':'Reference','ES':'Referencia','DE':'Verweis'},'txtAccountNumber':{},'lblTopLabel':{'FR':'Résumé du dépôt','stringKey':34083,'text':'Deposit Summary','ES':'Resumen del depósito','DE':'Deposit Summary'},'TextBox1':{},'TextBox11':{},'TextBox12':{},'TextBox13':{},'TextBox6':{'FR':'Mémo','stringKey':34076,'text':'Memo','ES':'memorándum','DE':'Memo'},'TextBox8':{},'TextBox10':{},'TextBox2':{},'TextBox9':{},'txtConditions':{},'TextBox5':{'FR':'Rec De','stringKey':34080,'text':'Rec From','ES':'Rec De','DE':'Rec From'}}")
    End Sub

    Private Sub rptDeposit_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart

    End Sub
End Class
End Namespace
