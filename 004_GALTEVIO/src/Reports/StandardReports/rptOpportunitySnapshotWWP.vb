Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the level history of an opportunity (rptOpportunitySnapshot): prints the fields of its data source.
    ''' </summary>
    Public Class rptOpportunitySnapshotWWP
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
