Imports WJFramework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports

    Partial Public Class meldeVioChargeability : Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    End Class

End Namespace
