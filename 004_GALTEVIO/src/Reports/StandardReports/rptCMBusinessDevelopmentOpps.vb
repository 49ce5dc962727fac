Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the opportunities of the business development report (rptCMBusinessDevelopment): prints the fields of its data source.
    ''' </summary>
    Public Class rptCMBusinessDevelopmentOpps
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public marketingListInfo As String = ""

    End Class

End Namespace
