Namespace Reports.StandardReports
Partial Public Class meldeVioChargeability
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "ActiveReports Designer generated code"
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
#End Region

End Class
End Namespace
