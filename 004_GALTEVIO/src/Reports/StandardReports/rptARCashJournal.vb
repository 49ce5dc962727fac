Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the AR cash receipts journal (ARCashReceiptsJournal): prints the fields of its data source.
    ''' </summary>
    Public Class rptARCashJournal
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
