' Lays out a cash disbursement journal report. The constructor loads localized captions,
' ReportStart sets the title and page width once, each group header picks the reference label from
' the Entity field, and each detail row joins account number and name and strips HTML from the
' description box. The caller's AutoNbrVisible flag drives both the width and the unique-reference
' columns.
Namespace Reports.StandardReports
Partial Public Class rptAPPayJournal
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Read only in ReportStart, so it must be set before the report runs, and later changes have
    ''' no effect.
    ''' </summary>
    Public AutoNbrVisible As Boolean

    Public Sub New()
        InitializeComponent()
        loadLanguage("{'txtGLAccount':{},'nbrUniqueAutoNbr':{},'txtUniqueAutoNbr':{'FR':'Réf unique #','stringKey':33660,'text':'Unique Ref #','ES':'Ref único #','DE':'Einzigartige Ref #'},'S_35810':{'text':'Cash Disbursement Journal','DE':'Kassenauszahlungsjournal','stringKey':35810,'ES':'Diario de desembolsos en efectivo','FR':'Journal des décaissements en espèces'},'S_35811':{'text':'Check #','DE':'prüfen #','stringKey':35811,'ES':'Comprobar #','FR':'Vérifier #'},'TextBox18':{},'TextBox19':{},'S_35812':{'text':'Ref #','DE':'Ref #','stringKey':35812,'ES':'Ref #','FR':'Ref #'},'TextBox14':{},'TextBox15':{},'TextBox10':{'FR':'Crédit','stringKey':33661,'text':'Credit','ES':'Crédito','DE':'Kredit'},'TextBox12':{},'TextBox13':{},'TextBox6':{'FR':'Compte','stringKey':33662,'text':'Account','ES':'Cuenta','DE':'Konto'},'TextBox9':{'FR':'Débit','stringKey':33663,'text':'Debit','ES':'Débito','DE':'Debit'},'TextBox24':{'FR':'Classe','stringKey':33664,'text':'Class','ES':'Clase','DE':'Klasse'},'TextBox23':{},'TextBox8':{'FR':'Description','stringKey':33665,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'TextBox22':{},'TextBox4':{}}")
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim plainText As String

        txtGLAccount.Text = Fields("AccountNumber").Value & " - " & Fields("AccountName").Value

        'clean the incoming text of all html and whitepace
        plainText = TextBox13.Text & ""
        plainText = StripHTML(plainText, False, True)
        TextBox13.Text = plainText

    End Sub

    Private Sub rptAPPayJournal_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

        setLayout(Me, localize("|35810|Cash Disbursement Journal|"), 1, "", 1, Nothing, "")

        PrintWidth = 7.4
        ' Width grows from 7.4 to 8.4 only when the unique-reference controls are shown.
        If AutoNbrVisible = True Then PrintWidth = 8.4
        txtUniqueAutoNbr.Visible = AutoNbrVisible
        nbrUniqueAutoNbr.Visible = AutoNbrVisible
    End Sub

    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        ' Only an Entity of exactly "PAYMENT" gets the check-number caption, and any other value,
        ' including empty, gets the generic reference caption.
        If Fields("Entity").Value = "PAYMENT" Then
            lblCheckNumber.Text = localize("|35811|Check #|")
        Else
            lblCheckNumber.Text = localize("|35812|Ref #|")
        End If

    End Sub

End Class
End Namespace
