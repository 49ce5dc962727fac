Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyBlock
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "Designer Block"
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
    Private WithEvents lblTitle As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblClient As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblProduct As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblCampaign As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblProject As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblWorksheet As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtProduct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCampaign As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtWorksheet As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblRev As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtRevNum As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblProjectDates As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblReportDates As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtProjectDates As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtReportDates As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblWorksheetDates As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtWorksheetDates As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblRptType As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtRptType As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line5 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents MarketHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents MarketFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PublicationHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents PublicationFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtMediaCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblCirculation As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtCirculation As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblFrequency As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtFrequency As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSpace1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblSpace As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblPosition As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblPremiums As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblAdCaption As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblCost As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblOrderClose As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblMaterialClose As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtPosition1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPremiums1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAd1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCost1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtOrderClose1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMaterialClose1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtClientInvoices1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtVendorInvoices1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSpace2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPosition2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPremiums2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAd2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCost2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtOrderClose2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMaterialClose2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtClientInvoices2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtVendorInvoices2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSpace3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPosition3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPremiums3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAd3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCost3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtOrderClose3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMaterialClose3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtClientInvoices3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtVendorInvoices3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtSpace4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPosition4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPremiums4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAd4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCost4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtOrderClose4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMaterialClose4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
#End Region

End Class
End Namespace
