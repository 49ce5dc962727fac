' Prints a trial balance, optionally titled with one GL account, by netting each record's Debit
' and Credit into one column. ReportStart zeroes the running totals and builds the title. Each
' detail row puts its net in the debit or credit column and adds it to the matching total. The
' footer then writes both totals. GLAccount must be set before the report runs, because the title
' reads its length.
Namespace Reports.StandardReports
Partial Public Class rptGLTrailBalanceDD
    ''' <summary>
    ''' Running sums over the detail rows. ReportStart resets them, so a rerun does not carry over
    ''' earlier totals.
    ''' </summary>
    Private mcTotalDebit As Double
    Private mcTotalCredit As Double
    Public GLAccount As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'Field55':{'FR':'Grands Totaux   ','stringKey':34209,'text':'Grand Totals   ','ES':'Grand Totals   ','DE':'Grand Totals   '},'txtName':{},'txtTotalCredit':{},'S_35940':{'text':'Trial Balance','DE':'Trial Balance','stringKey':35940,'ES':'Balance de prueba','FR':'Équilibre d’essai'},'txtDebit':{},'txtDate':{},'TextBox3':{'FR':'Nom','stringKey':34210,'text':'Name','ES':'Nombre','DE':'Namen'},'Field10':{'FR':'Crédit','stringKey':34211,'text':'Credit','ES':'Crédito','DE':'Kredit'},'Field13':{'FR':'Type','stringKey':34212,'text':'Type','ES':'Tipo','DE':'Typ'},'txtType':{},'txtReference':{},'TextBox1':{'FR':'Date','stringKey':34213,'text':'Date','ES':'Fecha','DE':'Datum'},'txtDatePrinted':{},'txtCredit':{},'txtTotalDebit':{},'Field16':{'FR':'Référence','stringKey':34214,'text':'Reference','ES':'Referencia','DE':'Verweis'},'Field12':{'FR':'Débit','stringKey':34215,'text':'Debit','ES':'Débito','DE':'Debit'},'TextBox2':{'FR':'Mémo','stringKey':34216,'text':'Memo','ES':'memorándum','DE':'Memo'},'txtMemo':{}}")
    End Sub

    Private Sub rptGLTrailBalance_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Dim lsTitle As String
        lsTitle = ""
        mcTotalCredit = 0
        mcTotalDebit = 0
        ' An empty account leaves only the localized caption as the title, while "1200" appends ":
        ' 1200".
        If GLAccount.Length > 0 Then lsTitle = ": " & GLAccount
        Call setLayout(Me, localize("|35940|Trial Balance|") & lsTitle, 1, "", 1, Nothing, "")
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' A positive net goes to debit, and a zero or negative net goes to credit: Debit 100 and
        ' Credit 30 shows 70 debit, Debit 20 and Credit 50 shows 30 credit, and equal amounts show
        ' 0 credit.
        If (Me.Fields("Debit").Value - Me.Fields("Credit").Value) > 0 Then
            txtDebit.Value = Me.Fields("Debit").Value - Me.Fields("Credit").Value
            txtCredit.Value = ""
            mcTotalDebit = mcTotalDebit + Me.Fields("Debit").Value - Me.Fields("Credit").Value
        Else
            txtCredit.Value = Me.Fields("Credit").Value - Me.Fields("Debit").Value
            txtDebit.Value = ""
            mcTotalCredit = mcTotalCredit + Me.Fields("Credit").Value - Me.Fields("Debit").Value
        End If
    End Sub

    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        ' The footer formats after every detail row, so both totals are complete here.
        txtTotalDebit.Value = mcTotalDebit
        txtTotalCredit.Value = mcTotalCredit
    End Sub

End Class
End Namespace
