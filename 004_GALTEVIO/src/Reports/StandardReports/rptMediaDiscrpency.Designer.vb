Namespace Reports.StandardReports
Partial Public Class rptMediaDiscrpency
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtGF3NetOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF3NetInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF3NetDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF3GrossOrdered As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF3GrossInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF3GrossDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooter2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooter3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrp1NetInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrp1GrsInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrp2NetInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrp2GrsInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrp3NetInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrp3GrsInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
