''' <summary>
''' Prints a localized total label and, when ShowAsDebit is set before ReportStart, negates each
''' Amount in the bound rows.
''' </summary>
Public Class rptGLAcctRecDetail
    Public TotalLabel As String = localize("|35903|Total|")
    Public ShowAsDebit As Boolean = False
    Private Sub rptGLAcctRecDetail_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        txtTotal.Text = TotalLabel

        setSubReportFonts(Me.ParentReport)
        setLayout(Me, "", 1, "", 1, Nothing, "")
        If (ShowAsDebit) Then
            For Each r As System.Data.DataRowView In Me.DataSource
                ' Edits the bound rows in place, so each ReportStart run flips the sign again; for
                ' example, 50 becomes -50.
                r("Amount") = r("Amount") * -1
            Next
        End If
    End Sub

    Private Sub ReportFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter1.Format

    End Sub
End Class
