' Each detail row's CustomFieldKey drives a spCF_GetFieldData query, and the resulting DataView
' feeds a new rptFormDetailCF subreport; rows without a key hide the subreport instead.
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules
Imports System.Data

Namespace Modules.Reports.SourceFiles
Partial Public Class rptSpecSheet_Lead
    Inherits GrapeCity.ActiveReports.SectionReport

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim objData As New DAL

        ' Format runs once per detail row, so the subreport is rebuilt or hidden for every record.
        If IsDBNull(Fields.Item("CustomFieldKey").Value) = False Then

            objData.AddParameter("@ObjectFieldSetKey", Fields.Item("CustomFieldKey").Value, 0, 0)
            objData.AddParameter("@PrintMode", 1L, 0, 0)
            Dim dv As DataView = objData.ExecuteDataView("spCF_GetFieldData")
            ' create a new report instance 
            CFSubReport.Report = New rptFormDetailCF()
            CFSubReport.Report.DataSource = dv
            CFSubReport.Visible = True
        Else
            ' Set explicitly because an earlier row may have left the subreport visible.
            CFSubReport.Visible = False
        End If
    End Sub

 
End Class
End Namespace
