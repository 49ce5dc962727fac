' Event handlers for an overhead allocation detail report: at report start a company logo value is
' applied if one is set, and then the layout is set; each group footer gets a localized total
' caption with its account type; each detail row shows a cleaned memo.
Namespace Reports.StandardReports
Partial Public Class rptFinancialOverheadAllocationDetail

  Public msGLCompanyLogo As String = String.Empty

  Private Sub rptFinancialOverheadAllocationDetail_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart

    ' An empty msGLCompanyLogo leaves reportLogo unchanged; any non-empty value is assigned before
    ' setLayout runs.
    If msGLCompanyLogo.Length > 0 Then
      reportLogo = msGLCompanyLogo
    End If
    setLayout(Me, localize("|35893|Overhead Allocation Detail|"), 1, "", 1, Nothing, "")

  End Sub

  Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupFooter1.Format

    txtAccountTypeGroupFooter.Value = localize("|35894|Total for |") & txtGroupAccountType.Text

  End Sub

  Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail1.Format
    Dim strMemo As String
    ' Overrides TextBox9's bound Memo value, turning "&apos;" into an apostrophe before markup is
    ' stripped.
    strMemo = StripHTML(Replace(OverrideBlank(Fields("Memo").Value), "&apos;", "'"), True, True)
    TextBox9.Text = strMemo
  End Sub

End Class
End Namespace
