' Sets up a report whose constructor loads translations for string key 35805 and whose ReportStart
' handler uses that string as the layout title, while both header Format handlers do nothing.
Namespace Reports.StandardReports
Partial Public Class rptAPAgingBarbarian

    Public notToWrap As Boolean

    Public Sub New()

        ' $LANG:ORIG=This call is required by the ActiveReports Designer$-.
        Me.InitializeComponent()
        ' $LANG:ORIG=Add any initialization after the InitializeComponent() call.$
        Me.loadLanguage("{'S_35805':{'text':'For Upload - F09 AP Balance','DE':'Zum Hochladen - F09 AP Balance','stringKey':35805,'ES':'Para carga - F09 AP Balance','FR':'Pour télécharger - F09 AP Balance'}}")

    End Sub

    Private Sub PageHeader1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageHeader1.Format

    End Sub

    Private Sub rptAPAgingBarbarian_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' The pipe-delimited argument carries key 35805 with fallback text, which matches the
        ' entry loaded in the constructor, so the title can take the DE, ES or FR text.
        Me.setLayout(Me, localize("|35805|For Upload - F09 AP Balance|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub ReportHeader1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportHeader1.Format

    End Sub

End Class
End Namespace
