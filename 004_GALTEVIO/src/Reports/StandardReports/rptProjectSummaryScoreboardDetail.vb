' Groups the report's rows under one optional header chosen by the public groupBy code.
' ReportStart sets the header's grouping field and visibility, and each header Format writes that
' field's value into the group label. Set groupBy before the report starts, since both handlers
' read it.
Namespace Reports.StandardReports
Public Class rptProjectSummaryScoreboardDetail

    Inherits Framework.ActiveReportBase

    ''' <summary>
    ''' A value of zero or less hides the group header; 1 to 4 group by project type, client,
    ''' division or office.
    ''' </summary>
    Public groupBy As Short

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub rptProjectSummaryScoreboardDetail_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        With GroupHeader1
            If groupBy > 0 Then
                .Visible = True
                ' For example, groupBy 2 groups by ClientName, so a new header prints each time
                ' the client changes.
                Select Case groupBy
                    Case 1
                        .DataField = "ProjectTypeName"
                    Case 2
                        .DataField = "ClientName"
                    Case 3
                        .DataField = "DivisionName"
                    Case 4
                        .DataField = "OfficeName"
                End Select
            Else
                .Visible = False
            End If
        End With
    End Sub

    Private Sub GroupHeader1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format
        If groupBy > 0 Then
            Dim s As String = ""
            ' Repeats the ReportStart mapping; keep both Select blocks in step.
            Select Case groupBy
                Case 1
                    s = "ProjectTypeName"
                Case 2
                    s = "ClientName"
                Case 3
                    s = "DivisionName"
                Case 4
                    s = "OfficeName"
            End Select
            txtGroupLabel.Text = m.OverrideNull(Fields(s).Value)
        End If
    End Sub
End Class
End Namespace
