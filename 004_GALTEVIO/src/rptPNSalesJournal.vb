''' <summary>
''' Report built from its designer layout in the constructor, exposing public Short starting month
''' and year fields that callers can set.
''' </summary>
Public Class rptPNSalesJournal
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public miStartingMonth As Short
    Public miStartingYear As Short

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub rptPNSalesJournal_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart

    End Sub

End Class
