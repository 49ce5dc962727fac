Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports

Partial Public Class rptGLAcctRecHeader
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public PrintFormat As String = localize("|35904|detail|")
    Public printName As String = localize("|35905|Reconciliation Summary|")
    Public glCompanyLogo As String = ""

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
