' Prints one spec-sheet row per detail section: FetchData stores the row's custom field key, then
' Detail_Format uses that key to fill or hide a custom-field subreport and shows the description
' with HTML stripped.
Imports GrapeCity.ActiveReports.Document.Section

Namespace Modules.Reports.SourceFiles
Public Class rptSpecSheetSub
    ''' <summary>
    ''' Set in FetchData and read in Detail_Format; a value of zero or less hides the subreport.
    ''' </summary>
    Dim mlCustomFieldKey As Long
    Dim u As New GALTEVIO.Framework.Utilities

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim rd As GALTEVIO.Framework.DAL
        rd = New GALTEVIO.Framework.DAL

        Dim oReportCFData As rptFormDetailCF
        Dim CFDataView As DataView

        oReportCFData = New rptFormDetailCF
        ' A new DAL and subreport are built for each row, so parameters never carry over between
        ' rows.
        If mlCustomFieldKey > 0 Then
            rd.AddParameter("@ObjectFieldSetKey", mlCustomFieldKey, 0, 0)
            rd.AddParameter("@PrintMode", 1L, 0, 0)
            CFDataView = rd.ExecuteDataView("spCF_GetFieldData")
            oReportCFData.DataSource = CFDataView
            CFSubReport.Report = oReportCFData
            CFSubReport.Visible = True
        Else
            CFSubReport.Visible = False
        End If

        Dim raw As String = u.OverrideBlank(Me.Fields("Description").Value, "")
        txtDescription.Text = u.StripHTML(raw, False, False)


    End Sub

    Private Sub rptSpecSheetSub_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        ' Fires before Detail_Format for the same record, so the key matches the row being
        ' printed.
        mlCustomFieldKey = u.OverrideNull(Me.Fields("CustomFieldKey").Value, 0L)
    End Sub
End Class
End Namespace
