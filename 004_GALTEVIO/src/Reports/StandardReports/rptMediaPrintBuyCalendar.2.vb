' Defines a section report on ActiveReportBase with page header, detail and page footer sections
' and public settings that keep their defaults unless callers change them; the constructor calls
' InitializeComponent.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyCalendar
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter

    ''' <summary>
    ''' The default is the localized text for the Scheduled label, set as the object is created.
    ''' </summary>
    Public ReportType As String = localize("|36002|Scheduled|")
    Public CostBase As Byte = 1
    Public GroupByMarket As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
