' Declares a section report layout on top of ActiveReportBase, using GrapeCity ActiveReports
' SectionReportModel sections and controls. The fields are split into two groups: sections that
' run from ReportHeader through ReportFooter around a Detail band with three numbered group
' levels, and text boxes and a line for the report's columns. Each column set has Month1 to
' Month12, TotalHours, OOP and Pieces, repeated with a _d suffix, a _gf3 suffix and a _gf1 suffix,
' plus label boxes. The constructor runs base construction and then InitializeComponent, so a new
' instance is ready to use as soon as New returns.
Partial Public Class rptPNMonthlyHours
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' WithEvents lets this class attach handlers to a section's events, such as Format, through
    ''' Handles clauses. The explicit = Nothing only restates the default that a reference-type
    ''' field already gets.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' The group headers are numbered 1 to 3 and the footers below are declared 3, 2, 1, so the
    ''' footers mirror the headers. Match a header to its footer by number, not by where it is
    ''' declared.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' PageFooter is the only Public section, which makes it reachable from outside the class, so
    ''' renaming it or narrowing its access can break callers. It has no initializer but still
    ''' starts as Nothing, like the other sections.
    ''' </summary>
    Public WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    ''' <summary>
    ''' These text boxes are declared without WithEvents, so no Handles clause can bind to them.
    ''' Code can only reach them by field name.
    ''' </summary>
    Private txtGH1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGH3Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The _d fields are not declared in numeric month order (Month12 comes right after TotalHours,
    ''' and 11, 9, 8 and 10 are out of sequence). Look a month up by its name rather than by its
    ''' position in this list.
    ''' </summary>
    Private txtMonth1_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtOOP_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalHours_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPieces_d As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The _gf3 set repeats the same columns (Month1 to Month12, TotalHours, OOP, Pieces) and adds
    ''' its own label box. Its suffix ties it to GroupFooter3.
    ''' </summary>
    Private txtMonth1_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalHours_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtOOP_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPieces_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF3Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The _gf1 set mirrors the _gf3 set for GroupFooter1, but here Month12 is declared after
    ''' TotalHours and OOP. Keep the suffixes consistent when adding a column, so that each footer
    ''' level gets its matching box.
    ''' </summary>
    Private txtMonth1_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth2_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth10_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth11_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalHours_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtOOP_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth12_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPieces_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' This block declares its fields WithEvents with no initializer, so they also start as
    ''' Nothing. Only months 3 and 8 to 12 have an unsuffixed box here, alongside TotalHours, OOP,
    ''' Pieces, TimeCost, TotalEst, Line1 and several numbered text boxes.
    ''' </summary>
    Private WithEvents txtMonth8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtOOP As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPieces As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents txtMonth3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTimeCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalEst As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox42 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox43 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox40 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' VB requires MyBase.New to be the first statement, which means ActiveReportBase is fully
    ''' constructed before InitializeComponent runs. Any section or control field that is read
    ''' before it has been assigned is still Nothing and throws a NullReferenceException.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
