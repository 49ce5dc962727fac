' Declares the state of a GrapeCity ActiveReports section report that inherits ActiveReportBase:
' public settings and data inputs, private Double and String fields, and the Label and TextBox
' controls of its layout. Because the class is Partial, every field here belongs to the one
' compiled class and is shared with the members of its other Partial declarations. Option
' statements apply per file, so Option Strict Off allows late binding and implicit narrowing
' conversions only in this file, while Option Explicit On still requires every variable here to be
' declared.
Option Explicit On
Option Strict Off

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptProjectSnapshot
    Inherits ActiveReportBase

    ''' <summary>
    ''' These three settings are public fields rather than properties, so any code holding the
    ''' report can assign them at any time with no validation. Unassigned, bShowProfit is False,
    ''' iRateCalcMethod is 0, and rptType holds the default value of SnapshotType.
    ''' </summary>
    Public rptType As SnapshotType
    Public bShowProfit As Boolean
    Public iRateCalcMethod As Integer
    ''' <summary>
    ''' The private Double fields start at 0.0 for each new report instance, and only members of
    ''' this class can change them. Any code that adds into them will therefore also count values
    ''' from an earlier run if the same instance is run again without resetting them.
    ''' </summary>
    Private mdTotalBilledAmount As Double
    Private mdTotalWrittenOff As Double
    Private mdTotalApprovedBudget As Double
    ''' <summary>
    ''' As a String field, msClientLabel is Nothing until it is assigned. Code that calls members on
    ''' it before assignment, such as Length, will throw.
    ''' </summary>
    Private msClientLabel As String
    ''' <summary>
    ''' The controls from here to TextBox23 are declared WithEvents, so methods of this class can
    ''' attach to their events with Handles clauses. Assigning a new control object to one of these
    ''' fields removes those handlers from the old object and adds them to the new one. The controls
    ''' declared later without WithEvents cannot be wired this way and need AddHandler instead.
    ''' </summary>
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtEstimatedVALLELOR As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimatedVallelorPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label10 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label11 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The project row is a public DataRow field with no default, so it is Nothing until a caller
    ''' assigns it. Reading a column from it before then throws.
    ''' </summary>
    Public rowProject As DataRow
    ''' <summary>
    ''' This public field holds an ActiveReports data source that reads through an OLE DB
    ''' connection. Like the other public inputs, it is Nothing until assigned.
    ''' </summary>
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    ''' <summary>
    ''' From here on, most controls are Private and without WithEvents, so only this class's code
    ''' can reach them. The few Public controls, txtConditions and txtDatePrinted, can be written
    ''' directly by whatever code builds the report.
    ''' </summary>
    Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Being public, txtConditions can have its Text or other properties set from outside the class
    ''' without any accessor in between.
    ''' </summary>
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label52 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label53 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label54 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBillingStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblClient As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Field32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label21 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private eLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label22 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private EstimateExpenseNet1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label23 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Many value controls are declared next to a matching control whose name ends in Pct, for
    ''' example txtProjProfit and txtProjProfitPct. When one member of such a pair is renamed or
    ''' removed, its partner should be checked too.
    ''' </summary>
    Private txtProjProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjProfitPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label24 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtWIPLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label25 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotBillableAmt As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label27 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label29 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtTotalAmtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtIndirectExpNet As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRevenuePct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtVALLELORPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label30 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtProjectGrossProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtInsideExpenseCostPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label31 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label32 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private UnbilledLabor3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtExpensesDirectPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectNetProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtNetProfitPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label33 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label34 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label35 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private LaborNet1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private LaborNet2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private InsideCostWriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtLaborWriteOffGrossPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOutsideCostsWriteOffPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtInsideCostWriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label36 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtTotalWriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalWriteOffPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label55 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtAccruedExpNet As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOutsideCostsPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label56 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WIPVoucherAssetAccountAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalWIP As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label57 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label58 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private InsideCostsNetApproved1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtInsideLaborCostPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The fields named Label and TextBox reuse the names of their own control types. Their
    ''' declarations spell out the full namespace, which keeps each type reference unambiguous even
    ''' with a field of the same name in scope.
    ''' </summary>
    Private Label As GrapeCity.ActiveReports.SectionReportModel.Label
    Private TextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOperatingProfitPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOtherIncomePct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOtherExpensePct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label37 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label38 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private VoucherCostWriteOff1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBudgetHoursPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private ActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtActualHoursPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label39 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtRemainingBudgetHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRemainingBudgetHoursPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label40 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtProjAvgHourlyRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label41 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtRealizedAvgHourlyRate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label42 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtBudgetFromApprovedEstimates As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBudgetFromApprovedEstimatesPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label43 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtBudgetFromApprovedChangeOrders As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtBudgetFromApprovedChangeOrdersPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label44 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtTotalApprovedBudget As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalApprovedBudgetPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label45 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtTotalActualBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalActualBillablePct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label46 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtRemainingBudgetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRemainingBudgetAmountPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label47 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label48 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label49 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRemainingToBill As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOpenUnappliedAdvBillPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalStdBillingPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label51 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtTotalAmountBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtRemainingToBillPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The page number and page count fields are plain TextBox controls. Nothing declared here
    ''' fills them; any values they show come from property settings or code elsewhere in the class.
    ''' </summary>
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' txtDatePrinted is public, so code outside the class can set the printed date text directly
    ''' before the report renders.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
