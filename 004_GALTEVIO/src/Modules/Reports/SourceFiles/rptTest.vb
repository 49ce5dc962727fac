Namespace Modules.Reports.SourceFiles

    ''' <summary>
    ''' Layout of the test report of ReportManager: prints the fields of its data source.
    ''' </summary>
    Public Class rptTest
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
