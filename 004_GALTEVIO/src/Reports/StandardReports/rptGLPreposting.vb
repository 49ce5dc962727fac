Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the GL preposting list (GLPreposting): prints the fields of its data source.
    ''' </summary>
    Public Class rptGLPreposting
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public AutoNbrVisible As Boolean = False

    End Class

End Namespace
