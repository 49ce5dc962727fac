' Lays out a localized check listing whose title is set at report start. The counter i, reset to 1
' by each check header, lets only the first detail row under a check show its number, payment date
' and payee.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptCheckListing
    Inherits ActiveReportBase

    ''' <summary>
    ''' Holds 1 until the first detail row of the current check is formatted, then 2.
    ''' </summary>
    Dim i As Long

    Public Sub New()
        InitializeComponent()
        ' Keys with empty braces get no translation; the others supply English text plus FR, ES
        ' and DE captions.
        loadLanguage("{'Field56':{},'Field19':{},'txtPaymentDate':{},'txtCheckNumber':{},'Field36':{'FR':'Numéro de vérification','stringKey':33966,'text':'Check Number','ES':'Verificar número','DE':'Prüfnummer'},'Field41':{'FR':'Montant','stringKey':33967,'text':'Amount','ES':'Cantidad','DE':'Menge'},'Field40':{'FR':'Facture','stringKey':33968,'text':'Invoice','ES':'Factura','DE':'Rechnung'},'Amount1':{},'S_35851':{'text':'Check Listing','DE':'Check Listing','stringKey':35851,'ES':'Lista de cheques','FR':'Vérifier la liste'},'txtPayee':{},'Field39':{'FR':'Bénéficiaire','stringKey':33969,'text':'Payee','ES':'Beneficiario','DE':'Zahlungsempfänger'},'Field38':{'FR':'Date','stringKey':33970,'text':'Date','ES':'Fecha','DE':'Datum'},'Field59':{},'Field58':{'FR':'Compte','stringKey':33971,'text':'Account','ES':'Cuenta','DE':'Konto'},'Field20':{}}")
    End Sub

    Private Sub rptCheckListing_ReportStart(ByVal sender As Object,
                                            ByVal e As EventArgs) Handles Me.ReportStart
        'set the ocx layout
        setLayout(Me, localize("|35851|Check Listing|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub CheckHeader_Format(ByVal sender As Object,
                                   ByVal e As EventArgs) Handles CheckHeader.Format
        i = 1
        txtCheckNumber.Visible = True
        txtPaymentDate.Visible = True
        txtPayee.Visible = True
    End Sub

    Private Sub Detail_Format(ByVal sender As Object,
                              ByVal e As EventArgs) Handles Detail.Format
        ' With three invoice rows under one check, row one shows the check fields and sets i to 2,
        ' so rows two and three hide them.
        If i = 1 Then
            txtCheckNumber.Visible = True
            txtPaymentDate.Visible = True
            txtPayee.Visible = True
            i = 2
        Else
            txtCheckNumber.Visible = False
            txtPaymentDate.Visible = False
            txtPayee.Visible = False
        End If
    End Sub

End Class
End Namespace
