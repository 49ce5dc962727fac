Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the activities of a lead snapshot (rptLeadSnapshot): prints the fields of its data source.
    ''' </summary>
    Public Class rptLeadSnapshotActivity
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
