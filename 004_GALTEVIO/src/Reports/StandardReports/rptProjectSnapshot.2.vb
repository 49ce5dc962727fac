' Declares part of a section-based ActiveReports project snapshot report built on the framework's
' ActiveReportBase. The constructor runs InitializeComponent and then passes loadLanguage a single
' map of translatable control text. The WithEvents fields hold the report's text boxes, labels and
' five section objects, so event handlers elsewhere in the class can use Handles clauses on them.
' Callers can supply a client caption through the write-only ClientLabel property before the
' report is used.
Imports System
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel
Imports WJRpt = GALTEVIO.Reports.Framework
Imports VB = Microsoft.VisualBasic
Imports WJFramework
Imports System.Data.SqlClient

Namespace Reports.StandardReports
Partial Public Class rptProjectSnapshot
    Inherits WJRpt.ActiveReportBase

    ''' <summary>
    ''' Generic text boxes and labels are keyed by name in the language map passed to loadLanguage,
    ''' so renaming one here also means renaming its key in that string.
    ''' </summary>
    Private WithEvents TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label12 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label13 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label14 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' The realized average hourly rate, cost and margin boxes are declared together, and each has
    ''' an empty entry in the language map, so none of them gets translated text.
    ''' </summary>
    Private WithEvents txtRealizedAvgHourlyRate2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRealizedAvgHourlyCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtRealizedAvgHourlyMargin As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label16 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The percentage boxes declared from here on appear in the language map only with empty
    ''' entries, so any text they show comes from elsewhere rather than from translations.
    ''' </summary>
    Private WithEvents txtFutureAllocatedHoursPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label17 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtTotalAmountBilledPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAllocatedHoursPct As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label15 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalAdvBillingPct As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' The base constructor runs first, then InitializeComponent, then loadLanguage. This order
    ''' sets up the report's controls before the map that names them is handed over.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Each key is a control name. Its value is either empty or holds a numeric stringKey, the
        ' default English text, and optional FR, ES and DE strings. Some keys share a stringKey
        ' and text, such as several '%' headers using 34617, or txtClient and txtProjectNumber
        ' both using 34622 with a single space. Some of those, like TextBox17, carry no FR, ES or
        ' DE strings.
        loadLanguage("{'TextBox18':{},'TextBox19':{},'txtRemainingBudgetAmountPct':{},'txtBudgetFromApprovedChangeOrdersPct':{},'TextBox14':{'FR':'Résumé du montant','stringKey':34616,'text':'Amount Summary','ES':'Resumen de la cantidad','DE':'Betragszusammenfassung'},'TextBox15':{'FR':'%','stringKey':34617,'text':'%','ES':'%','DE':'%'},'TextBox16':{'FR':'Résumé de la facturation','stringKey':34620,'text':'Billing Summary','ES':'Resumen de facturación','DE':'Abrechnungszusammenfassung'},'TextBox17':{'stringKey':34617,'text':'%'},'TextBox10':{'stringKey':34617,'text':'%'},'TextBox':{},'TextBox21':{},'TextBox13':{'stringKey':34617,'text':'%'},'InsideCostWriteOff':{},'txtOutsideCostsWriteOffPct':{},'TextBox4':{},'txtAllocatedHoursPct':{},'InsideCostsNetApproved1':{},'txtBudgetHoursPct':{},'txtProjectGrossProfit':{},'txtBudgetFromApprovedEstimatesPct':{},'txtNetProfitPct':{},'txtWIPLabor':{},'txtExpensesDirectPct':{},'txtActualHoursPct':{},'txtOtherExpensePct':{},'txtOtherIncomePct':{},'txtOutsideCostsPct':{},'TextBox2':{'FR':'Bénéfice estimé','stringKey':34619,'text':'Estimated Profit','ES':'Beneficio estimado','DE':'Geschätzter Gewinn'},'txtEstimatedVALLELOR':{},'VoucherCostWriteOff1':{},'txtInsideCostWriteOff':{},'txtTotalApprovedBudgetPct':{},'txtTotalAmountBilled':{},'txtProjProfit':{},'LaborNet2':{},'LaborNet1':{},'TextBox8':{'stringKey':34617,'text':'%'},'txtRealizedAvgHourlyRate':{},'WIPVoucherAssetAccountAmount1':{},'txtInsideExpenseCostPct':{},'txtTotBillableAmt':{},'txtIndirectExpNet':{},'eLaborGross':{},'txtRealizedAvgHourlyCost':{},'txtBillingStatus':{},'txtAccruedExpNet':{},'TextBox12':{'FR':'Résumé des heures à ce jour','stringKey':34621,'text':'Hours Summary to date','ES':'Resumen de horas hasta la fecha','DE':'Stundenzusammenfassung bis heute'},'TextBox28':{},'txtOperatingProfitPct':{},'TextBox24':{},'TextBox25':{},'UnbilledLabor3':{},'TextBox27':{},'TextBox20':{},'txtStatus':{},'TextBox22':{},'TextBox23':{},'txtConditions':{},'txtTotalAmtBilled':{},'TextBox26':{},'TextBox5':{'FR':'Travaux en cours','stringKey':34624,'text':'Work in Progress','ES':'Trabajo en curso','DE':'Work in Progress'},'txtBudgetFromApprovedChangeOrders':{},'Field32':{'FR':'Informations sur les bénéfices','stringKey':34618,'text':'Profit Information','ES':'Información sobre los beneficios','DE':'Gewinninformationen'},'txtClient':{'stringKey':34622,'text':' '},'txtProjProfitPct':{},'txtTotalApprovedBudget':{},'txtTotalWIP':{},'txtTotalAmountBilledPct':{},'txtProjectNetProfit':{},'txtRemainingToBill':{},'txtTotalAdvBillingPct':{},'txtRevenuePct':{},'txtTotalActualBillable':{},'TextBox7':{'FR':'Bénéfice réel','stringKey':34625,'text':'Actual Profit','ES':'Beneficio real','DE':'Tatsächlicher Gewinn'},'txtPageNumber':{'FR':'#','stringKey':34626,'text':'#','ES':'#','DE':'#'},'txtEstimatedVallelorPct':{},'TextBox3':{'stringKey':34617,'text':'%'},'txtRemainingBudgetAmount':{},'txtRealizedAvgHourlyRate2':{},'txtFutureAllocatedHoursPct':{},'txtTotalActualBillablePct':{},'txtDatePrinted':{},'txtProjAvgHourlyRate':{},'TextBox1':{},'txtProjectNumber':{'stringKey':34622,'text':' '},'txtTotalWriteOff':{},'txtPageCount':{'FR':'M','stringKey':34623,'text':'m','ES':'M','DE':'M'},'txtVALLELORPct':{},'txtRemainingBudgetHours':{},'TextBox9':{'FR':'Ecrire le résumé','stringKey':34627,'text':'Write Off Summary','ES':'Resumen de cancelación de','DE':'Write Off-Zusammenfassung'},'txtOpenUnappliedAdvBillPct':{},'EstimateExpenseNet1':{},'txtTotalWriteOffPct':{},'txtRemainingBudgetHoursPct':{},'txtInsideLaborCostPct':{},'TextBox29':{},'txtLaborWriteOffGrossPct':{},'ActualHours':{},'TextBox11':{'FR':'Informations sommaires','stringKey':34628,'text':'Summary Information','ES':'Información resumida','DE':'Zusammenfassungsinformationen'},'txtRealizedAvgHourlyMargin':{},'txtTotalStdBillingPct':{},'TextBox6':{},'TextBox30':{},'TextBox31':{},'TextBox32':{},'TextBox33':{},'txtBudgetFromApprovedEstimates':{},'txtRemainingToBillPct':{}}")
    End Sub

    ''' <summary>
    ''' Has no getter, so the assigned caption can only be read through msClientLabel inside the
    ''' class.
    ''' </summary>
    Public WriteOnly Property ClientLabel As String
        Set(value As String)
            ' The value is stored unchanged, with no check for Nothing or an empty string.
            msClientLabel = value
        End Set
    End Property

    ''' <summary>
    ''' The five section fields start as Nothing, and they must be assigned before any member
    ''' touches them. Their declaration order is page header, group header, detail, group footer,
    ''' page footer, which follows how ActiveReports nests a group's sections.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing

End Class

End Namespace
