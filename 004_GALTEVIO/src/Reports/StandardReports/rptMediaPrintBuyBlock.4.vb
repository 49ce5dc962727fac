' Declares the controls of the rptMediaPrintBuyBlock section report as private WithEvents fields:
' GrapeCity ActiveReports text boxes, labels, lines, one shape and one ReportInfo. Most of them
' form series told apart by a numeric suffix, mostly 1 to 6, so that one role repeats across six
' parallel columns. Because the fields are private members of a partial class, every part of the
' class can read, set and handle events of these controls, while nothing outside it can reach
' them.
Imports GALTEVIO.Data
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports.Formatting.Base
Imports GALTEVIO.Reports.StandardReports.Formatting.Formatter
Imports GALTEVIO.Reports.StandardReports.Options

Namespace Reports.StandardReports
    Partial Public Class rptMediaPrintBuyBlock
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase


        ''' <summary>
        ''' The group-4 client and vendor invoice boxes come first here, followed by complete
        ''' nine-box sets for groups 5 and 6 in the same role order.
        ''' </summary>
        Private WithEvents txtClientInvoices4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtVendorInvoices4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Group 5 runs space, position, premiums, ad, cost, order close, material close, client
        ''' invoices and vendor invoices, and group 6 repeats that order.
        ''' </summary>
        Private WithEvents txtSpace5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtPosition5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtPremiums5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtAd5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCost5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtOrderClose5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtMaterialClose5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtClientInvoices5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtVendorInvoices5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtSpace6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' The group-6 position box is named txtPosition, without the suffix its neighbours carry,
        ''' so any reference to it, including a name built from a role and a number, must use that
        ''' exact name.
        ''' </summary>
        Private WithEvents txtPosition As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtPremiums6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtAd6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCost6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtOrderClose6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtMaterialClose6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtClientInvoices6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtVendorInvoices6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' These two boxes belong to no numbered group and stand as single totals next to the
        ''' series.
        ''' </summary>
        Private WithEvents txtCostTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtIns As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' The six month labels use the same suffix range 1 to 6 as the issue-date boxes and the
        ''' per-month total boxes, so a suffix can select matching controls across those series.
        ''' </summary>
        Private WithEvents lblMonth1 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents lblMonth2 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents lblMonth3 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents lblMonth4 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents lblMonth5 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents lblMonth6 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents lblIns As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents lblTotalCost As GrapeCity.ActiveReports.SectionReportModel.Label
        ''' <summary>
        ''' Each insertion total has a cost counterpart with the same suffix, and the unsuffixed
        ''' txtInsPubTotal and txtCostPubTotal sit beside the two series.
        ''' </summary>
        Private WithEvents txtInsMonthPubTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthPubTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthPubTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthPubTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthPubTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsMonthPubTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtInsPubTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostPubTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthPubTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthPubTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthPubTotal3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthPubTotal4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthPubTotal5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtCostMonthPubTotal6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Because these fields are WithEvents, assigning a different control to one of them
        ''' detaches any Handles-clause handlers from the old control and attaches them to the new
        ''' one.
        ''' </summary>
        Private WithEvents Line12 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents Line11 As GrapeCity.ActiveReports.SectionReportModel.Line
        ''' <summary>
        ''' The lineSep series runs from 0 to 7, eight lines with lineSep0 declared further down,
        ''' whereas the lineTotalSep series runs only from 1 to 6.
        ''' </summary>
        Private WithEvents lineSep1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineSep2 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineSep3 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineSep4 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineSep5 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineSep6 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineSep7 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineTotalSep1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineTotalSep2 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineTotalSep3 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineTotalSep4 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineTotalSep5 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents lineTotalSep6 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line7 As GrapeCity.ActiveReports.SectionReportModel.Line
        ''' <summary>
        ''' A ReportInfo control shows run-time report details, such as page numbers or the run
        ''' date, chosen by its format string rather than taken from a data field.
        ''' </summary>
        Private WithEvents ReportInfo1 As GrapeCity.ActiveReports.SectionReportModel.ReportInfo
        Private WithEvents lineSep0 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line14 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Shape2 As GrapeCity.ActiveReports.SectionReportModel.Shape
        Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
        Private WithEvents Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
        ''' <summary>
        ''' One issue-date label heads six issue-date boxes that follow the 1 to 6 suffix range of
        ''' the month labels.
        ''' </summary>
        Private WithEvents lblIssueDate As GrapeCity.ActiveReports.SectionReportModel.Label
        Private WithEvents txtIssueDate1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtIssueDate2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtIssueDate3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtIssueDate4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtIssueDate5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtIssueDate6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    End Class
End Namespace
