' Sets up the multicurrency unrealized gains/losses report: the constructor builds its components
' and registers the title string, and the ReportStart handler applies an optional logo and then
' the title through setLayout.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports com.fs
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
	Partial Public Class rptFinancialMCUnrealized
		Inherits ActiveReportBase
	
        ''' <summary>
        ''' Must be set before the report starts; while it stays empty, reportLogo is left
        ''' unchanged.
        ''' </summary>
        Public msGLCompanyLogo As String = String.Empty
		Protected Overloads Overrides Sub Dispose(disposing As Boolean)
			If disposing Then
			End If
			MyBase.Dispose(disposing)
        End Sub

        Public Sub New()

            InitializeComponent()

            loadLanguage("{'S_35892':{'text':'Multicurrency Unrealized Gains/Losses','DE':'Nicht realisierte Gewinne/Verluste in mehrfacher Währung','stringKey':35892,'ES':'Ganancias/pérdidas no realizadas multidivisa','FR':'Gains/pertes non réalisés multidevises'}}")

        End Sub

        Private Sub rptFinancialMCUnrealized_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

            If msGLCompanyLogo.Length > 0 Then
                reportLogo = msGLCompanyLogo
            End If

            ' Key 35892 matches the string entry loaded in the constructor.
            setLayout(Me, localize("|35892|Multicurrency Unrealized Gains/Losses|"), 1, "", 1, Nothing, "")

        End Sub

    End Class
End Namespace
