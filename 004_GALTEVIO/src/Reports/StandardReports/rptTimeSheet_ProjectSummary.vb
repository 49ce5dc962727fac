' Formats each detail row of a timesheet project summary report, building one project caption from
' the row's project and campaign fields. The constructor loads per-language control text,
' ReportStart applies the shared layout with a blank title, and Detail_Format rewrites txtProject
' for every row before it prints.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptTimeSheet_ProjectSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field11 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.loadLanguage("{'txtProject':{},'Field11':{'FR':'ActualCost (en)','stringKey':34828,'text':'ActualCost','ES':'ActualCost','DE':'ActualCost'}}")
    End Sub

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        Me.txtProject.Text = Trim(m.OverrideNull(Me.Fields("ProjectNumber").Value)) & " - " & Trim(m.OverrideNull(Me.Fields("ProjectName").Value))
        If m.OverrideNull(Me.Fields("CampaignID").Value) <> "" Then
            ' Rows with a campaign get a second, indented line: P1 / Web with C7 / Launch print
            ' "P1 - Web \", a line break, ten spaces, then "C7 - Launch".
            Me.txtProject.Text &= " \ " & vbCrLf & "          " & Trim(m.OverrideNull(Me.Fields("CampaignID").Value)) & " - " & Trim(m.OverrideNull(Me.Fields("CampaignName").Value))
        End If
    End Sub

    Private Sub rptTimeSheet_ProjectSummary_ReportStart(sender As Object, e As System.EventArgs) Handles Me.ReportStart
        Me.setLayout(Me, "", 1, "", 1, Nothing, "")

    End Sub

End Class
End Namespace
