' A report built on ActiveReportBase that, at report start, applies the shared layout with a
' localized security-group title.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptSecurityGroups
    Inherits ActiveReportBase

    Public securityGroupName As String
    Public securityGroupUsers As String
    Public useDesktopLayout As String
    Public useDeskTopColors As String
    Public useWindowColors As String
    Public securityGroupLevel As Int32


    Private Sub rptAPAging_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        setLayout(Me, localize("|36074|Security Group|"), 1, "", 1, Nothing, "")
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
End Namespace
