' Builds a report whose constructor loads a translated title and whose ReportStart handler applies
' the page layout using that localized title.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports GALTEVIO.BLL.Standard
Imports GrapeCity.ActiveReports.Export.Pdf


Namespace Reports.StandardReports
Public Class rptAPAgingSummaryBarbarian

    'æ³¨æ: ä»¥ä¸ã®ã¹ãã¼ãã¡ã³ãã¯Reportsãã¹ã§å¿è¦ã§ãã
    'Microsoft Visual Studio ãã¶ã¤ãã使ç¨ãã¦å¤æ´ã§ãã¾ãã
    'ã³ã¼ã  ã¨ãã£ã¿ã使ç¨ãã¦å¤æ´ããªã§ãã ãã

    Public notToWrap As Boolean

    Public Sub New()
        MyBase.New()

        '
        'ãã®å¼ã³åºãã¯ããã¶ã¤ãã¼ã§å¿è¦ã§ãã
        '

        InitializeComponent()
        ' The stringKey 35808 here matches the number inside the token passed to localize in
        ' ReportStart, so the two must change together.
        loadLanguage("{'S_35808':{'text':'For Upload - F05 AP Balance','DE':'Zum Hochladen - F05 AP Balance','stringKey':35808,'ES':'Para carga - Saldo F05 AP','FR':'Pour le téléchargement - F05 AP Balance'}}")

    End Sub

    Private Sub PageHeader1_Format(sender As Object, e As EventArgs) Handles PageHeader1.Format
    End Sub

    Private Sub rptAPAgingSummaryBarbarian_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        ' ReportStart runs after the constructor, so the entry for key 35808 is already loaded
        ' when localize reads it.
        setLayout(Me, localize("|35808|For Upload - F05 AP Balance|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub ReportHeader1_Format(sender As Object, e As EventArgs) Handles ReportHeader1.Format
    End Sub

End Class
End Namespace
