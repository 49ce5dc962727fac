Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the level trend of the business development report (rptCMBusinessDevelopment): prints the fields of its data source.
    ''' </summary>
    Public Class rptCMBusinessDevelopmentLevels
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public marketingListInfo As String = ""

    End Class

End Namespace
