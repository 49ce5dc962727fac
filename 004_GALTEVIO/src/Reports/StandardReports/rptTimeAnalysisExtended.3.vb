' Part of the partial report class deriving from ActiveReportBase, declaring only GrapeCity
' section-report TextBox fields. The fields fall into four sets by name prefix: four plain ones,
' then five each prefixed GrandTotal, GF1 and GF2. Every name ends in the same suffix 3.
Namespace Reports.StandardReports
Partial Public Class rptTimeAnalysisExtended
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' WithEvents lets methods in this class bind to these text boxes' events through Handles
    ''' clauses. Each field stays Nothing until a control is assigned, so touching it earlier throws
    ''' NullReferenceException.
    ''' </summary>
    Private WithEvents txtPercBillable3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtNonBillableHours3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPercNonBillable3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrossAmount3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The GrandTotal set has five boxes, one more than the set above.
    ''' </summary>
    Private WithEvents txtGrandTotalBillableHours3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrandTotalPercBillable3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrandTotalNonBillableHours3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrandTotalPercNonBillable3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGrandTotalGrossAmount3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The GF1 set repeats the GrandTotal measures under the GF1 prefix.
    ''' </summary>
    Private WithEvents txtGF1BillableHours3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF1PercBillable3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF1NonBillableHours3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF1PercNonBillable3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF1GrossAmount3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The GF2 set repeats the same five measures under the GF2 prefix.
    ''' </summary>
    Private WithEvents txtGF2BillableHours3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF2PercBillable3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF2NonBillableHours3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF2PercNonBillable3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF2GrossAmount3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
