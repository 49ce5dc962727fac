' Sets up a report that runs under a parent report, without per-row indentation. The parent's
' DetailHeader and DetailBody fonts are copied in. txtTotal is bound to LaborGross when
' mbBreakoutExpenses is set, or to TotalGross otherwise. Currency formats are removed when
' mbRemoveCurrencyFormats is set. Both flags are read only in ReportStart, so set them before
' running.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Public Class rptEstimateSegments : Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Public mbBreakoutExpenses As Boolean = False
    Public mbRemoveCurrencyFormats As Boolean
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        Me.loadLanguage("{}")

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Private Sub rptEstimateSegments_ReportStart(
   ByVal sender As Object,
   ByVal e As System.EventArgs) _
   Handles MyBase.ReportStart

        Dim oStyle As Style = MyBase.StyleSheet("DetailHeader")
        ' ParentReport must exist, as when this report runs as a subreport. Only font name, size,
        ' bold and italic are taken from it.
        Dim oParentStyle As Style = MyBase.ParentReport.StyleSheet("DetailHeader")
        oStyle.FontName = oParentStyle.FontName
        oStyle.FontSize = oParentStyle.FontSize
        oStyle.FontBold = oParentStyle.FontBold
        oStyle.FontItalic = oParentStyle.FontItalic

        oStyle = MyBase.StyleSheet("DetailBody")
        oParentStyle = MyBase.ParentReport.StyleSheet("DetailBody")
        oStyle.FontName = oParentStyle.FontName
        oStyle.FontSize = oParentStyle.FontSize
        oStyle.FontBold = oParentStyle.FontBold
        oStyle.FontItalic = oParentStyle.FontItalic

        If mbBreakoutExpenses Then
            Me.txtTotal.DataField = "LaborGross"
        Else
            Me.txtTotal.DataField = "TotalGross"
        End If
        If mbRemoveCurrencyFormats Then
            removeCurrencyFormats(Me)
        End If
    End Sub

End Class
End Namespace
