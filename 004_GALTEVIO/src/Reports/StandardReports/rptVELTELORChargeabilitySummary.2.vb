' Holds the controls of a chargeability summary section report as private WithEvents fields typed
' as TextBox, Line, GroupHeader and GroupFooter from the ActiveReports section report model. Most
' text boxes fall into sets named by prefix (txt, D_, C_, GT_, M_). Within each set, the suffix
' names one metric, such as BillableHours or HoursCharged, so the same metric can be found across
' sets by its suffix. Because the class is Partial, any declaration of it can read these fields
' and use Handles clauses on their events. A field declared here holds Nothing until a control is
' assigned to it.
Imports WJFramework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Excel.Section

Namespace Reports.StandardReports
Partial Public Class rptVELTELORChargeabilitySummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Each control is declared WithEvents so methods with Handles clauses can bind to its events.
    ''' Assigning a new control to one of these fields unhooks the handlers from the old control and
    ''' hooks them to the new one. The fields are Private, so only code in this class can reach
    ''' them.
    ''' </summary>
    Private WithEvents txtBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Together with txtBillableHours above, these ten txt fields cover BillableHours through
    ''' TargetBillRate. The D_ set that follows repeats the same suffixes in the same order, so
    ''' adding a metric means adding a field to each set that should show it.
    ''' </summary>
    Private WithEvents txtHoursNonBillableClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursNonBillableMarketingPR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursNonBillableInternal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursNonBillableTimeOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursCharged As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtBilledAndUnbilledRevenue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAverageBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTargetBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The D_ set has one field for each of the ten txt metrics, BillableHours through
    ''' TargetBillRate, in the same order.
    ''' </summary>
    Private WithEvents D_BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_HoursNonBillableClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_HoursNonBillableMarketingPR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_HoursNonBillableInternal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_HoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_HoursNonBillableTimeOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_HoursCharged As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_BilledAndUnbilledRevenue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_AverageBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents D_TargetBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The C_ set repeats the D_ suffixes from HoursNonBillableClient onward but has no
    ''' BillableHours field, so it holds nine fields. Code that touches every D_ metric has no C_
    ''' partner for BillableHours.
    ''' </summary>
    Private WithEvents C_HoursNonBillableClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_HoursNonBillableMarketingPR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_HoursNonBillableInternal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_HoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_HoursNonBillableTimeOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_HoursCharged As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_BilledAndUnbilledRevenue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_AverageBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents C_TargetBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The GT_ set has eleven fields: TargetBillablePercent, followed by the ten D_ metrics in the
    ''' same order.
    ''' </summary>
    Private WithEvents GT_TargetBillablePercent As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_HoursNonBillableClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_HoursNonBillableMarketingPR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_HoursNonBillableInternal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_HoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_HoursNonBillableTimeOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_HoursCharged As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_BilledAndUnbilledRevenue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_AverageBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GT_TargetBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' ActiveReports treats a GroupHeader and its GroupFooter as one group, so change or remove
    ''' these two together.
    ''' </summary>
    Private WithEvents ghManager As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    ''' <summary>
    ''' A Handles clause on gfManager binds only to footer events; header events come through
    ''' ghManager.
    ''' </summary>
    Private WithEvents gfManager As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' TextBox5, TextBox6 and Line3 have numbered names that say nothing about their content, so
    ''' find where each is used before changing or removing it.
    ''' </summary>
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
    ''' <summary>
    ''' These twelve fields cover the same metrics, in the same order, as the GT_ fields above.
    ''' </summary>
    Private WithEvents M_TargetBillablePercent As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_HoursNonBillableClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_HoursNonBillableMarketingPR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_HoursNonBillableInternal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_HoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_HoursNonBillableTimeOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_HoursCharged As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_BilledAndUnbilledRevenue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_AverageBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents M_TargetBillRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' txtTargetBillablePercent gives the txt set the metric that the GT_ and M_ sets begin with,
    ''' but it is declared apart from the other txt fields. Search for it by name rather than by
    ''' position.
    ''' </summary>
    Private WithEvents txtTargetBillablePercent As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The numbered TextBox fields here are declared out of numeric order (8, 12, 7, 11, 10, 9,
    ''' 17), so their declaration order says nothing about their numbering.
    ''' </summary>
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' txtProductivyPct and txtProductivityPct are two separate fields whose names differ by two
    ''' letters. A Handles clause or assignment binds only to the exact name written, so check which
    ''' one a change is meant for.
    ''' </summary>
    Private WithEvents txtProductivyPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtProductivityPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
