' For each detail row, fetches custom field data for the row's CustomFieldKey through the
' spCF_GetFieldData procedure and shows it in a subreport, or hides the subreport when the key is
' null.
Imports GALTEVIO.Framework
Namespace Modules.Reports.SourceFiles
Public Class rptSpecSheet

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        Dim objDAL As DAL

        objDAL = New DAL

        If Not IsDBNull(Me.Fields("CustomFieldKey").Value) Then
            objDAL.AddParameter("@ObjectFieldSetKey", Me.Fields("CustomFieldKey").Value, 0, 0)
            objDAL.AddParameter("@PrintMode", 1, 0, 0)
            Dim dvCustomFields As System.Data.DataView = objDAL.ExecuteDataView("spCF_GetFieldData")


            ' A fresh rptFormDetailCF is assigned per row, so each row's subreport binds only to
            ' that row's DataView.
            Me.CFSubReport.Report = New rptFormDetailCF
            Me.CFSubReport.Report.DataSource = dvCustomFields
            Me.CFSubReport.Visible = True
        Else
            ' Hiding is explicit because the same subreport control is formatted for every detail
            ' row.
            Me.CFSubReport.Visible = False
        End If

    End Sub

End Class
End Namespace
