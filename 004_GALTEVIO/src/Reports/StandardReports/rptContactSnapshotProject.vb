Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the projects of a contact snapshot (rptContactSnapshot): prints the fields of its data source.
    ''' </summary>
    Public Class rptContactSnapshotProject
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
