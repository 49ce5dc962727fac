' Lays out a section report of label and value rows, where DisplayType 8 rows become full-width
' gray bands without a value. The group header shows sSubject, which callers must set before
' running the report.
Namespace Reports.StandardReports
Partial Public Class rptRalriLioJobJacketSpecs
    Inherits GrapeCity.ActiveReports.SectionReport

    Public sSubject As String
    Dim u As New GALTEVIO.Framework.Utilities
    Dim arb As New GALTEVIO.Reports.Framework.ActiveReportBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        rtfFieldValue.Visible = False
        Field2.Visible = True

        ' Field1 and Field2 are reset on every row because a section's controls keep the previous
        ' row's settings.
        If Me.Fields("DisplayType").Value = 8 Then
            Me.Detail.BackColor = Drawing.Color.LightGray
            Me.Field1.Width = 7.0
            Me.Field2.Visible = False
        Else
            Me.Detail.BackColor = Drawing.Color.White
            Me.Field1.Width = 1.5
            ' Empty or null values blank Field2 instead of going through formatCF.
            If u.OverrideNull(Me.Fields("FieldValue").Value).Length > 0 Then
                Me.Field2.Text = arb.formatCF(Me.Fields("DisplayType").Value, Me.Fields("FieldValue").Value, Me.Fields("DecimalPlaces").Value)
            Else
                Me.Field2.Text = ""
            End If
        End If
    End Sub

    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        txtHeader1.Text = sSubject

    End Sub
End Class
End Namespace
