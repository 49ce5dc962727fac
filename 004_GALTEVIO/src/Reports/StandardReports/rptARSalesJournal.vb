Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the AR sales journal (ARR): prints the fields of its data source.
    ''' </summary>
    Public Class rptARSalesJournal
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public txtParentClient As New SectionReportModel.TextBox
        Public lblParentClient As New SectionReportModel.Label

        Public Sub New()
            MyBase.New()
            lblParentClient.Name = "lblParentClient"
            GroupHeader1.Controls.Add(lblParentClient)
            txtParentClient.Name = "txtParentClient"
            txtParentClient.DataField = "ParentClient"
            Detail.Controls.Add(txtParentClient)
        End Sub

    End Class

End Namespace
