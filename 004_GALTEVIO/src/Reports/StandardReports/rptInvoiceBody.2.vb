Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptInvoiceBody
    Inherits ActiveReportBase

End Class

End Namespace
