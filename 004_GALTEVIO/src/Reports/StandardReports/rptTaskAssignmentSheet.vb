Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the task assignment sheet (TaskAssignmentSheet): prints the fields of its data source.
    ''' </summary>
    Public Class rptTaskAssignmentSheet
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public lblClient As New SectionReportModel.Label

        Public Sub New()
            MyBase.New()
            lblClient.Name = "lblClient"
            GroupHeader1.Controls.Add(lblClient)
        End Sub

    End Class

End Namespace
