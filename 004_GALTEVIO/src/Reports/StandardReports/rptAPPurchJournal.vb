Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the AP purchase journal (APPurchaseJournal): prints the fields of its data source.
    ''' </summary>
    Public Class rptAPPurchJournal
        Inherits GALTEVIO.Reports.Framework.FieldListReport


    End Class

End Namespace
