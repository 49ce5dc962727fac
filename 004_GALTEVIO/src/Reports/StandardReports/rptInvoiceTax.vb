' Makes this subreport's text follow its parent report: at report start, each style in its own
' style sheet takes the font name, size, bold and italic of the parent's same-named style. When
' mbRemoveCurrencyFormats is set, currency-formatted text boxes are switched to number format
' during that pass.
Imports GALTEVIO.Reports

Namespace Reports.StandardReports

    Partial Public Class rptInvoiceTax

        Public d As GALTEVIO.Framework.DAL
        Public mbRemoveCurrencyFormats As Boolean

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub rptInvoiceTax_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
            Dim iStyle As Int16
            For iStyle = 0 To Me.StyleSheet.Count - 1
                SetStyle(Me.StyleSheet(iStyle).Name)
            Next
        End Sub

        Private Sub SetStyle(ByVal StyleName As String)
            Dim styThis As GrapeCity.ActiveReports.SectionReportModel.Style
            Dim styRpt As GrapeCity.ActiveReports.SectionReportModel.Style

            styThis = Me.StyleSheet(StyleName)
            styRpt = Me.ParentReport.StyleSheet(StyleName)

            ' A style missing from either sheet is skipped, leaving its own font untouched.
            If IsNothing(styThis) Or IsNothing(styRpt) Then Exit Sub

            styThis.FontName = styRpt.FontName
            styThis.FontSize = styRpt.FontSize
            styThis.FontBold = styRpt.FontBold
            styThis.FontItalic = styRpt.FontItalic

            ' This runs only after a style is found in both sheets, so the flag has no effect when
            ' no style name matches.
            If mbRemoveCurrencyFormats Then removeCurrencyFormats(Me)

        End Sub


        Private Sub removeCurrencyFormats(ByVal rpt As GrapeCity.ActiveReports.SectionReport)
            If rpt Is Nothing Then rpt = Me

            Dim secCollection As GrapeCity.ActiveReports.SectionCollection
            Dim sec As GrapeCity.ActiveReports.SectionReportModel.Section
            Dim ctlObject As Object

            secCollection = rpt.Sections

            For Each sec In secCollection
                For Each ctlObject In sec.Controls
                    If TypeOf ctlObject Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
                        ' The whole format string is compared, so "c" becomes "n" but "c2" stays
                        ' unchanged.
                        If ctlObject.OutputFormat = "c" Then ctlObject.OutputFormat = "n"
                    End If
                Next
            Next

        End Sub

    End Class
End Namespace
