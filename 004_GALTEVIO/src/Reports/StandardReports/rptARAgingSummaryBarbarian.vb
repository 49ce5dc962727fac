' Defines a report whose constructor loads one translated title and whose ReportStart handler
' passes that title to the shared layout setup.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptARAgingSummaryBarbarian
    Inherits ActiveReportBase

    Public notToWrap As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

		' Key 35826 here must match the key in the localize call in ReportStart, which also
		' carries the English text between its pipes.
		loadLanguage("{'S_35826':{'text':'For Upload - F05 AR Balance','DE':'Zum Hochladen - F05 AR Balance','stringKey':35826,'ES':'Para carga - F05 AR Balance','FR':'Pour le téléchargement - Solde AR F05'}}")
    End Sub

    Private Sub PageHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader1.Format

    End Sub

	Private Sub rptARAgingSummaryBarbarian_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
		setLayout(Me, localize("|35826|For Upload - F05 AR Balance|"), 1, "", 1, Nothing, "")
	End Sub

	Private Sub ReportHeader1_Format(sender As Object, e As EventArgs) Handles ReportHeader1.Format

	End Sub

End Class
End Namespace
