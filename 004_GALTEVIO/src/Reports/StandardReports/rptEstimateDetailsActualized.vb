' Sets up the estimate details subreport. When the report starts, it copies font settings from the
' parent report's DetailHeader and DetailBody styles, so the subreport matches its parent's fonts.
' It can also strip currency formats.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptEstimateDetailsActualized

  ''' <summary>
  ''' This flag is read in ReportStart, so the caller must set it before the report runs.
  ''' </summary>
  Public mbRemoveCurrencyFormats As Boolean

  Public Sub New()
    MyBase.New()
    InitializeComponent()
    loadLanguage("{'txtTaskTitle':{},'txtEstExpenses':{}}")
  End Sub

  Private Sub rptEstimateDetailsActualized_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
    Dim curStyle As Style
    Dim parentStyle As Style
    'Set the style sheet for the header
    curStyle = Me.StyleSheet.Item("DetailHeader")
    ' ParentReport must be set, and its style sheet must contain DetailHeader and DetailBody.
    parentStyle = Me.ParentReport.StyleSheet.Item("DetailHeader")
    curStyle.FontName = parentStyle.FontName
    curStyle.FontSize = parentStyle.FontSize
    curStyle.FontBold = parentStyle.FontBold
    curStyle.FontItalic = parentStyle.FontItalic
    'Set the style sheet for the body
    curStyle = Me.StyleSheet.Item("DetailBody")
    parentStyle = Me.ParentReport.StyleSheet.Item("DetailBody")
    curStyle.FontName = parentStyle.FontName
    curStyle.FontSize = parentStyle.FontSize
    curStyle.FontBold = parentStyle.FontBold
    curStyle.FontItalic = parentStyle.FontItalic

    ' Currency formats are removed only when the caller has asked for it.
    If mbRemoveCurrencyFormats Then
      removeCurrencyFormats(Me)
    End If

  End Sub


  Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
  End Sub
End Class
End Namespace
