' Builds a section report titled for multicurrency realized gains/losses: the constructor loads
' the title's translations, then at report start an optional logo and the localized title are
' applied to the layout.
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Public Class rptFinancialMCRealized
    ''' <summary>
    ''' Must be set before the report runs, because ReportStart reads it.
    ''' </summary>
    Public msGLCompanyLogo As String = String.Empty

    Public Sub New()
        InitializeComponent()
        loadLanguage(
            "{'S_35891':{'text':'Multicurrency Realized Gains/Losses','DE':'Multicurrency Realisierte Gewinne/Verluste','stringKey':35891,'ES':'Ganancias/Pérdidas Realizadas Multimoneda','FR':'Gains/pertes réalisés par multidevises'}}")

    End Sub
    Private Sub rptFinancialMCRealized_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' An empty string leaves reportLogo unchanged.
        If msGLCompanyLogo.Length > 0 Then reportLogo = msGLCompanyLogo
        setLayout(Me, localize("|35891|Multicurrency Realized Gains/Losses|"))
    End Sub

End Class
End Namespace
