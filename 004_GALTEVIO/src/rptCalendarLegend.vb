' Sets the heading text from title when the report starts, then colors each detail row's box from
' that row's color field.
Imports System.Drawing
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Extensibility.Rendering

Public Class rptCalendarLegend
    ''' <summary>
    ''' Set this before the report runs, because ReportStart reads it only once.
    ''' </summary>
    Public title As String = ""

    Private Sub rptCalendarLegend_ReportStart(sender As Object, e As System.EventArgs) Handles MyBase.ReportStart

        txtLegendTitle.Text = title
    End Sub

    Private Sub Detail1_Format(sender As Object, e As EventArgs) Handles Detail1.Format

        ' The field must hold an HTML color string, such as #FF0000 or Red, for
        ' ColorTranslator.FromHtml to parse.
        box.BackColor = ColorTranslator.FromHtml(Fields("color").Value)

    End Sub
End Class
