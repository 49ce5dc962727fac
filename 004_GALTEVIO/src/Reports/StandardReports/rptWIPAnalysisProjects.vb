' Defines a report whose captions come from the language table passed in the constructor. At
' report start it applies an optional logo and a localized title. Each group footer labels its
' totals with the text already shown in its matching group header. The logo field must be set
' before the report runs, because it is read only at report start.
Namespace Reports.StandardReports
Public Class rptWIPAnalysisProjects
    ''' <summary>
    ''' An empty value leaves the report's existing logo unchanged.
    ''' </summary>
    Public msGLCompanyLogo As String = String.Empty

    Public Sub New()
        InitializeComponent()
        loadLanguage("{'txtUnbilledProductionExpenses':{},'txtG2UnbilledProductionExpenses':{},'txtGTUnilledLabor':{},'S_36102':{'text':'WIP Analysis Projects Details','DE':'WIP-Analyseprojekte Details','stringKey':36102,'ES':'Detalles de los proyectos de análisis WIP','FR':'Détails des projets d’analyse WIP'},'txtG1UnbilledProductionExpenses':{},'txtProjectFullName':{},'txtGTUnbilledMediaExpenses':{},'txtHeader1':{},'txtG1UnilledLabor':{},'TextBox38':{'FR':'Production','stringKey':34847,'text':'Production','ES':'Producción','DE':'Produktion'},'txtG2UnbilledTotal':{},'txtGTUnbilledProductionExpenses':{},'TextBox37':{'FR':'Travail','stringKey':34849,'text':'Labor','ES':'Trabajo','DE':'Arbeit'},'txtG1UnbilledMediaExpenses':{},'txtUnbilledOtherExpesnses':{},'txtG1UnbilledOtherExpenses':{},'txtGF2Label':{},'S_36103':{'text':'Totals for ','DE':'Summen für ','stringKey':36103,'ES':'Totales para ','FR':'Totaux pour '},'TextBox36':{'FR':'Projet','stringKey':34848,'text':'Project','ES':'Proyecto','DE':'Projekt'},'txtG2UnilledLabor':{},'txtGTUnbilledTotal':{},'txtG2UnbilledOtherExpenses':{},'TextBox39':{'FR':'Médias','stringKey':34850,'text':'Media','ES':'Medio','DE':'Medien'},'TextBox44':{'FR':'Total','stringKey':34851,'text':'Total','ES':'Total','DE':'gesamt'},'txtHeader2':{},'txtUnbilledMediaExpenses':{},'TextBox40':{'FR':'Autres','stringKey':34852,'text':'Other','ES':'Otro','DE':'Andere'},'txtUnbilledLabor':{},'txtG2UnbilledMediaExpenses':{},'txtG1UnbilledTotal':{},'txtUnbilledTotal':{},'txtGF1Label':{},'txtGTUnbilledOtherExpenses':{}}")
    End Sub

    Private Sub rptWIPAnalysisProjects_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' A non-empty path replaces the logo; otherwise the report keeps its default logo.
        If msGLCompanyLogo.Length > 0 Then
            Me.reportLogo = msGLCompanyLogo
        End If

        'localize headers
        Me.setLayout(Me, Me.localize("|36102|WIP Analysis Projects Details|"), 1, "", 1, Nothing, "")

    End Sub

    Private Sub GroupFooter2_Format(sender As Object, e As EventArgs) Handles GroupFooter2.Format
        ' This reuses the current text of the group 2 header, so a header showing "Client A" gives
        ' "Totals for Client A" in English.
        txtGF2Label.Value = localize("|36103|Totals for |") & txtHeader2.Text
    End Sub

    Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupFooter1.Format
        ' This does the same for the outer group 1, pairing txtHeader1 with its footer label.
        txtGF1Label.Value = localize("|36103|Totals for |") & txtHeader1.Text
    End Sub

End Class
End Namespace
