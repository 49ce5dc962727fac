' Formats detail rows for a report that runs under a parent report. At report start it takes the
' parent's DetailHeader and DetailBody fonts, chooses the field behind txtTotal and may strip
' currency formats. Each detail row is then indented by its line level. Both public flags are read
' only in ReportStart, so they must be set before the report runs.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Public Class rptEstimateProjects : Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Public mbBreakoutExpenses As Boolean = False
    Public mbRemoveCurrencyFormats As Boolean
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        Me.loadLanguage("{}")

        ' Add any initialization after the InitializeComponent() call.
    End Sub
    Private Sub rptEstimateProjects_ReportStart(
   ByVal sender As Object,
   ByVal e As System.EventArgs) _
   Handles MyBase.ReportStart

        Dim oStyle As Style = MyBase.StyleSheet("DetailHeader")
        ' Needs ParentReport to be set, as when this report runs as a subreport. Only the four
        ' font properties are copied, so other style settings stay this report's own.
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
    Private Sub Detail1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail1.Format
        ' A null LineLevel counts as 0, so that row is not indented.
        Dim lLineLevel As Integer = CInt(OverrideNull(Me.Fields("LineLevel").Value, 0L))
        ' Format fires for every row on the same control, so both branches must set Left. For
        ' example, a level 2 row moves to 0.342 inches and the next level 0 row resets to 0.06.
        If lLineLevel > 0 Then
            Me.txtProject.Left = 0.342
        Else
            Me.txtProject.Left = 0.06
        End If
    End Sub
End Class
End Namespace
