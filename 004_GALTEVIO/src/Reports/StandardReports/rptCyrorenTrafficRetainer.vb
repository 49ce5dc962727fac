' Defines a report that, on ReportStart, passes itself to setLayout with a localized job-by-job
' title, an empty second title and no logo.
Namespace Reports.StandardReports
Public Class rptCyrorenTrafficRetainer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub rptCyrorenTrafficRetainer_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' Both titles use alignment value 1, and the logo arguments are left empty.
        Me.setLayout(rpt:=Me, _
                     titleLabel:=localize("|0|Job-by-Job|"), _
                     titleAlign:=1, _
                     title2Label:="", _
                     title2Align:=1, _
                     logoSection:=Nothing, _
                     GLCompanyLogo:="")
    End Sub


End Class
End Namespace
