Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the stage history of an opportunity (rptOpportunitySnapshot): prints the fields of its data source.
    ''' </summary>
    Public Class rptOpportunitySnapshotStage
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
