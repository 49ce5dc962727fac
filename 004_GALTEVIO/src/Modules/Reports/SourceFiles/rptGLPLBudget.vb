' Declares the fields and designer controls of a GrapeCity ActiveReports section report with a
' detail band nested inside two group levels, each with its own header and footer, plus page and
' report bands. Public fields let a caller set sales totals, budget month and name, display flags,
' the OLE DB data source and several header text boxes before the report runs. Private fields hold
' layout numbers, two hashtables, group-tracking integers, a two-dimensional running-total array
' and eight accumulators that start at zero. The constructor calls the base constructor and then
' InitializeComponent.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document

Namespace Modules.Reports.SourceFiles
Partial Public Class rptGLPLBudget
    Inherits GrapeCity.ActiveReports.SectionReport
    ''' <summary>
    ''' Four public sales figures that outside code can assign or read; each starts at 0 until it is
    ''' set.
    ''' </summary>
    Public MTDActualSales As Double = 0
    Public MTDBudgetSales As Double = 0
    Public YTDActualSales As Double = 0
    Public YTDBudgetSales As Double = 0

    Dim lWidth As Double = 4.5
    Dim lLeft As Double = 0.188
    ''' <summary>
    ''' Both hashtables are created empty with each instance, and their keys and values are typed as
    ''' Object, so any lookup needs a cast.
    ''' </summary>
    Dim txtLeft As New Hashtable
    Dim txtWidth As New Hashtable
    Public SummarySubTotal As Boolean
    Public HideSubaccounts As Boolean
    ''' <summary>
    ''' All four integers share one Dim and each defaults to 0.
    ''' </summary>
    Dim lCurMinor, lReadMinor, lCurMajor, lReadMajor As Integer
    ''' <summary>
    ''' Both strings default to Nothing, so code that reads them must handle an unset value.
    ''' </summary>
    Public BudgetMonth As String, BudgetName As String
    ''' <summary>
    ''' Short holds only -32768 through 32767.
    ''' </summary>
    Public MonthNumber As Short
    Dim BudgetMonthCol As String
    Dim iLevel As Short
    ' iLevel keeps track of the level we on; positive are Debits; negative are credits; zero is calculate only
    Dim sAccountName As String
    Dim miRollup As Short
    ''' <summary>
    ''' VB array bounds are upper indexes, so (5, 4) gives 6 by 5 cells: 30 doubles, indexed 0..5
    ''' and 0..4.
    ''' </summary>
    Dim mcTotal(5, 4) As Double ' Store running totals for all the different values
    Dim u As New GALTEVIO.Framework.Utilities
    ' set difference based on minor, major, grand or left over columns
    Dim mdMTDActual As Double = 0
    ''' <summary>
    ''' The eight accumulators come in two sets of four; the RU set mirrors the MTD/YTD actual and
    ''' budget names of the first set, and all start at 0.
    ''' </summary>
    Dim mdMTDBud As Double = 0
    Dim mdYTDActual As Double = 0
    Dim mdYTDBud As Double = 0
    Dim mdMTDActualRU As Double = 0
    Dim mdMTDBudRU As Double = 0
    Dim mdYTDActualRU As Double = 0
    Dim mdYTDBudRU As Double = 0

    Public Sub New()
        ' Field initializers such as the hashtables run right after MyBase.New and before
        ' InitializeComponent, so they already exist when the designer code runs.
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "ActiveReports Designer generated code"
    ''' <summary>
    ''' WithEvents on the nine sections allows handlers declared with Handles clauses. The order is
    ''' report header, page header, the Major header, the Minor header, detail, then the footers in
    ''' reverse, so Minor nests inside Major.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents MajorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents MinorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents MinorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents MajorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    ''' <summary>
    ''' The data source is Public, so the caller can configure it before running.
    ''' </summary>
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' txtConditions, txtCompanyName and txtDatePrinted are the only Public text boxes, which lets
    ''' the caller set their text from outside.
    ''' </summary>
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRangeHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field62 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMTDLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Detail text boxes: ten value fields, whose names each group footer and the report footer
    ''' repeat with their own suffix.
    ''' </summary>
    Private YTDVar As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDBud As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDBud As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDBudPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDVar As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDBudPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMinorFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The MI set uses the same ten base names as the detail fields.
    ''' </summary>
    Private YTDVarMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDActualMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDActualMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDBudMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDPercMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDBudMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDBudPercMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDVarMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDPercMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDBudPercMI As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMajorFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The MJ set uses the same ten base names.
    ''' </summary>
    Private YTDVarMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDActualMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDActualMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDBudMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDPercMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDBudMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDBudPercMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDVarMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDPercMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDBudPercMJ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' These two text boxes hold the page number and page count.
    ''' </summary>
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field63 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The GT set uses the same ten base names, so a field added to one set can be added to the
    ''' others under the matching name.
    ''' </summary>
    Private YTDVarGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDActualGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDActualGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDBudGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDPercGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDBudGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDBudPercGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private MTDVarGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDPercGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private YTDBudPercGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
#End Region

End Class
End Namespace
