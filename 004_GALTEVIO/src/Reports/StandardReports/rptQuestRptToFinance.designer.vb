Namespace Reports.StandardReports
Partial Public Class rptQuestRptToFinance
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents TextBox39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
