' Chooses the report layout from the ActivityType field at report start, then for each detail row
' fills txtNotes from the Notes field and shows a custom-field subreport only when the row's
' CustomFieldKey is positive and returns data.
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
Partial Public Class rptActivity
    Private d As New GALTEVIO.Framework.DAL

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.loadLanguage("{}")
    End Sub

    Private Sub rptActivity_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        setLayout(Me, CStr(Me.Fields("ActivityType").Value), 1, "", 1, Nothing, "")

    End Sub

    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format

        ' remove blank lines
        Dim s As String = m.Replace(m.OverrideBlank(Me.Fields("Notes").Value), "&apos;", "'")
        s = m.StripHTML(s, True, True)
        s = m.Replace(s, vbNewLine & vbNewLine, vbNewLine)
        txtNotes.Value = s

        ' custom fields
        GetCF(m.OverrideNull(Me.Fields("CustomFieldKey").Value, 0L))

    End Sub

    Private Sub GetCF(ByVal lCustomFieldKey As Long)
        If lCustomFieldKey > 0 Then
            ' The field d serves every detail row, so its parameters are reset before each query.
            d.RemoveParameters(False)
            d.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
            d.AddParameter("@PrintMode", 1L, 0, 0)
            Dim dvCF As DataView = d.ExecuteDataView("spCF_GetFieldData")
            If d.Populated Then
                ' Each row gets a new subreport bound to its own result, so rows never share
                ' custom field data.
                Dim rptCF As New rptActivityCF()
                rptCF.DataSource = dvCF
                CFSubReport.Report = rptCF
                CFSubReport.Visible = True
            Else
                CFSubReport.Visible = False
            End If
        Else
            CFSubReport.Visible = False
        End If

    End Sub

End Class
End Namespace
