' Renders a general-ledger trial balance report in which each detail row nets its Debit and Credit
' fields and shows the difference in one column only. ReportStart resets two running totals and
' sets the layout. Detail.Format then adds each row's net amount to the matching total, and
' ReportFooter.Format writes both totals out, so the footer relies on every detail row being
' formatted first.
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptGLTrailBalance
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Dim mcTotalDebit As Double
    Dim mcTotalCredit As Double

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'Field55':{'FR':'Grands Totaux   ','stringKey':34208,'text':'Grand Totals   ','ES':'Grand Totals   ','DE':'Grand Totals   '},'Field56':{},'txtTotalCredit':{},'txtDebit':{},'Field16':{'FR':'Nom du compte','stringKey':34204,'text':'Account Name','ES':'Nombre de la cuenta','DE':'Kontoname'},'Field10':{'FR':'Crédit','stringKey':34205,'text':'Credit','ES':'Crédito','DE':'Kredit'},'Field13':{'FR':'Compte #','stringKey':34206,'text':'Account #','ES':'Cuenta #','DE':'Konto #'},'Field12':{'FR':'Débit','stringKey':34207,'text':'Debit','ES':'Débito','DE':'Debit'},'txtDatePrinted':{},'txtCredit':{},'txtDetail':{},'txtTotalDebit':{},'S_35939':{'text':'Trial Balance','DE':'Trial Balance','stringKey':35939,'ES':'Balance de prueba','FR':'Équilibre d’essai'}}")
    End Sub

    Private Sub rptGLTrailBalance_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' The totals are cleared here so that running the report again starts from zero instead of
        ' adding to the earlier sums.
        mcTotalCredit = 0
        mcTotalDebit = 0
        setLayout(Me, localize("|35939|Trial Balance|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim cDebit As Double = OverrideBlank(Me.Fields("Debit").Value, 0, "", 2)
        Dim cCredit As Double = OverrideBlank(Me.Fields("Credit").Value, 0, "", 2)

        ' For example, Debit 100 and Credit 30 show 70 as a debit and add 70 to the debit total.
        ' Equal amounts give a difference of 0, which falls to the Else branch and shows 0 as a
        ' credit.
        If cDebit - cCredit > 0 Then
            txtCredit.Value = ""
            txtDebit.Value = cDebit - cCredit
            mcTotalDebit = mcTotalDebit + cDebit - cCredit
        Else
            txtDebit.Value = ""
            txtCredit.Value = cCredit - cDebit
            mcTotalCredit = mcTotalCredit + cCredit - cDebit
        End If

    End Sub

    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        txtTotalDebit.Value = mcTotalDebit
        txtTotalCredit.Value = mcTotalCredit
    End Sub

End Class
End Namespace
