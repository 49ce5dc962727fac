' Builds the general ledger summary report, whose title is localized from a translation table
' loaded at construction.
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptGLGeneralLedgerSummary
    Public sConditions As String

    '-------------------------------------------------------------------------------------------------------------------------
    Private Sub rptGLGeneralLedgerSummary_ReportStart(sender As Object, Binding As System.EventArgs) Handles Me.ReportStart
        ' Key 35930 matches the entry that the constructor registers, and the constructor always
        ' runs before ReportStart.
        setLayout(Me, localize("|35930|General Ledger Summary|"), 1, "", 1, Nothing, "")
    End Sub

    ''' <summary>
    ''' Builds the designer controls, then registers the German, Spanish and French title texts.
    ''' </summary>
    Sub New()
        'initial controls
        MyBase.New()
        InitializeComponent()

        'load reports language
        loadLanguage("{'S_35930':{'text':'General Ledger Summary','DE':'Hauptbuchzusammenfassung','stringKey':35930,'ES':'Resumen de Contabilidad General','FR':'Résumé du Grand Livre'}}")

    End Sub

End Class
End Namespace
