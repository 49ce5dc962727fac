Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the opportunities of a contact snapshot (rptContactSnapshot): prints the fields of its data source.
    ''' </summary>
    Public Class rptContactSnapshotOpportunity
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
