' Defines a report class whose start and detail-format event handlers have empty bodies.
Option Strict Off
Namespace Reports.StandardReports
Public Class rptCBChargebacks
    Private Sub rptCBChargebacks_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
    End Sub

    ''' <summary>
    ''' Formatting of the Detail section proceeds unchanged by this handler.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
    End Sub
End Class
End Namespace
