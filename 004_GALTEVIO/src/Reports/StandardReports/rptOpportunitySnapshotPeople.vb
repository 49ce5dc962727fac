Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the people involved in an opportunity (rptOpportunitySnapshot): prints the fields of its data source.
    ''' </summary>
    Public Class rptOpportunitySnapshotPeople
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
