Namespace Modules.Reports.SourceFiles

    ''' <summary>
    ''' Layout of the chargeback batch list (ReportManager): prints the fields of its data source.
    ''' </summary>
    Public Class rptCBChargebackCode
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
