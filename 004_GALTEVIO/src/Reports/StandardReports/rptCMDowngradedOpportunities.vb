Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the downgraded opportunities list (CMDowngradedOpportunities): prints the fields of its data source.
    ''' </summary>
    Public Class rptCMDowngradedOpportunities
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
