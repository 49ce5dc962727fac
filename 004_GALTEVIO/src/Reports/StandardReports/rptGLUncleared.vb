Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the uncleared GL transactions (GLUnclearedTransactions): prints the fields of its data source.
    ''' </summary>
    Public Class rptGLUncleared
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public msGLCompanyLogo As String = ""

    End Class

End Namespace
