' Builds a project reconciliation report with ActiveReports, one group per project and one detail
' row per invoice. The constructor loads localized captions, and ReportStart applies the layout
' and the localized title. The group header adds up estimated and actual totals and starts a
' running balance at the actual total. Each detail row subtracts its billed amount from that
' balance and labels its invoice number. The group footer sets billed-to-estimate percentages and
' variances from the header values and the footer's billed totals.
Imports GrapeCity.ActiveReports


Public Class rptProjectReconciliationSummary

	''' <summary>
	''' Runs InitializeComponent, then passes loadLanguage a JSON map keyed by control name; entries
	''' hold a string key, default text and FR/ES/DE captions, and a few entries are empty objects.
	''' </summary>
	Sub New()
		InitializeComponent()
    'load dynamicly generated Language object from JSON string
    loadLanguage("{'txtProjectName':{'FR':'Projectname','stringKey':34562,'text':'ProjectName','ES':'Nombredeproyecto','DE':'Projectname'},'txtEstTotal':{'FR':'EstTotal EstTotal','stringKey':34563,'text':'EstTotal','ES':'EstTotal','DE':'EstTotal'},'txtClientNotes':{},'txtEstExpenses':{'FR':'EstExpenses (EstExpenses)','stringKey':34565,'text':'EstExpenses','ES':'EstExpenses','DE':'EstExpenses'},'txtActualLaborVarTotal':{'FR':'ActualLaborVarTotal','stringKey':34566,'text':'ActualLaborVarTotal','ES':'ActuallaborVarTotal','DE':'ActualLaborVarTotal'},'txtActualExpenseVarTotal':{'FR':'RéelExpenseVarTotal','stringKey':34567,'text':'ActualExpenseVarTotal','ES':'ActualExpenseVarTotal','DE':'ActualExpenseVarTotal'},'txtBilledLabor':{},'txtBilledExpense':{},'txtEstimateVarTotal':{'FR':'EstimationVarTotal','stringKey':34568,'text':'EstimateVarTotal','ES':'EstimateVarTotal','DE':'EstimateVarTotal'},'txtActTotal':{'FR':'ActTotal ActTotal','stringKey':34569,'text':'ActTotal','ES':'ActTotal','DE':'ActTotal'},'txtLaborPct':{'FR':'% Travail','stringKey':34564,'text':'% Labor','ES':'% Mano de obra','DE':'% Arbeit'},'txtEstimateExpenseVarTotal':{'FR':'EstimationExpenseVarTotal','stringKey':34570,'text':'EstimateExpenseVarTotal','ES':'EstimateExpenseVarTotal','DE':'EstimateExpenseVarTotal'},'txtPrimaryContactName':{'FR':'PrimaryContactName (en)','stringKey':34571,'text':'PrimaryContactName','ES':'PrimaryContactName','DE':'PrimaryContactName'},'txtClientProjectNumber':{'FR':'ClientProjetNumber','stringKey':34572,'text':'ClientProjectNumber','ES':'ClientProjectNumber','DE':'ClientProjectNumber'},'txtExpensesVariance':{'FR':'DépensesVariance','stringKey':34573,'text':'ExpensesVariance','ES':'GastosVariancia','DE':'AusgabenVarianz'},'txtTotalPct':{'FR':'% Total','stringKey':34574,'text':'% Total','ES':'% Total','DE':'% Gesamt'},'txtBilledAmount':{},'txtVarianceTotal':{'FR':'VarianceTotal','stringKey':34575,'text':'VarianceTotal','ES':'VarianceTotal','DE':'VarianceTotal'},'txtInvoiceNumber':{'FR':'FactureNmber','stringKey':34576,'text':'InvoiceNumber','ES':'InvoiceNumber','DE':'InvoiceNumber'},'txtEstimateLaborVarTotal':{'FR':'EstimationLaborVarTotal','stringKey':34577,'text':'EstimateLaborVarTotal','ES':'EstimatelaborVarTotal','DE':'EstimateLaborVarTotal'},'txtLaborTotal':{'FR':'BilledLaborTotal','stringKey':34578,'text':'BilledLaborTotal','ES':'BilledLaborTotal','DE':'BilledLaborTotal'},'txtEstLabor':{'FR':'EstLabor EstLabor','stringKey':34579,'text':'EstLabor','ES':'EstLabor','DE':'EstLabor'},'txtExpenseTotal':{'FR':'BilledExpenseTotal','stringKey':34580,'text':'BilledExpenseTotal','ES':'BilledExpenseTotal','DE':'BilledExpenseTotal'},'txtActLaborGross':{'FR':'ActLaborGross ActLaborGross','stringKey':34581,'text':'ActLaborGross','ES':'ActlaborGross','DE':'ActLaborGross'},'txtActualVarTotal':{'FR':'ActualVarTotal (en)','stringKey':34582,'text':'ActualVarTotal','ES':'ActualVarTotal','DE':'ActualVarTotal'},'txtLaborVariance':{'FR':'LaborVariance (en)','stringKey':34583,'text':'LaborVariance','ES':'LaborVariance','DE':'LaborVarianz'},'txtReportDate':{'FR':'Aujourd’huiDate','stringKey':34584,'text':'TodaysDate','ES':'TodaysDate','DE':'TodaysDate'},'txtExpensePct':{'FR':'% De frais','stringKey':34585,'text':'% Expense','ES':'% Gasto','DE':'% Aufwand'},'txtBilledAmountTotal':{'FR':'BilledAmountTotal','stringKey':34586,'text':'BilledAmountTotal','ES':'BilledAmountTotal','DE':'BilledAmountTotal'},'txtActExpenses':{'FR':'ActExpenses (ActExpenses)','stringKey':34587,'text':'ActExpenses','ES':'ActExpenses','DE':'ActExpenses'}}")
	End Sub
	''' <summary>
	''' Running amount kept between events: the group header sets it to the actual total, and each
	''' detail row lowers it by its billed amount. For example, an actual total of 1000 followed by
	''' invoices of 300 and 200 leaves 500.
	''' </summary>
	Dim balance As Double = 0

  Private Sub rptProjectReconciliationSummary_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
    ' The localize argument packs a string key and default text between pipe characters, the same
    ' format used for the invoice label.
    setLayout(Me, localize("|36042|Project Reconciliation Summary|"))
  End Sub

  Private Sub GroupHeader1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
    txtReportDate.Value = Now
    ' Each operand passes through OverrideBlank with the same arguments (0, "", 2) before it is
    ' added. For example, estimated labor 800 plus estimated expenses 200 gives 1000.
    txtEstTotal.Value = OverrideBlank(txtEstLabor.Value, 0, "", 2) + OverrideBlank(txtEstExpenses.Value, 0, "", 2)
    txtActTotal.Value = OverrideBlank(txtActLaborGross.Value, 0, "", 2) + OverrideBlank(txtActExpenses.Value, 0, "", 2)
    ' Subtracts without OverrideBlank because both totals were just assigned. For example, an
    ' estimate of 1000 and an actual of 950 give 50.
    txtVarianceTotal.Value = txtEstTotal.Value - txtActTotal.Value
    ' Resets the balance for each group, so amounts billed in one project do not carry into the
    ' next.
    balance = txtActTotal.Value
  End Sub
  Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
    ' Runs once per invoice row after the header has set the balance for its group.
    balance -= OverrideBlank(txtBilledAmount.Value, 0, "", 2)
    ' Joins the localized label with the row's InvoiceNumber field.
    txtInvoiceNumber.Value = localize("|36043|Invoice #: |") & Fields("InvoiceNumber").Value
  End Sub

  Private Sub GroupFooter1_BeforePrint(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupFooter1.BeforePrint
    ' Gives 0 when estimated labor is 0; otherwise it is the share of estimated labor already
    ' billed. For example, billed 400 against an estimate of 800 gives 0.5.
    txtLaborPct.Value = IIf(OverrideBlank(txtEstLabor.Value, 0, "", 2) = 0, 0, OverrideBlank(txtLaborTotal.Value, 0, "", 2) / OverrideBlank(txtEstLabor.Value, 0, "", 2))

    txtExpensePct.Value = IIf(OverrideBlank(txtEstExpenses.Value, 0, "", 2) = 0, 0, OverrideBlank(txtExpenseTotal.Value, 0, "", 2) / OverrideBlank(txtEstExpenses.Value, 0, "", 2))


    ' Divides the billed total for the group by the estimated total set in the header, again
    ' giving 0 when the estimate is 0.
    txtTotalPct.Value = IIf(OverrideBlank(txtEstTotal.Value, 0, "", 2) = 0, 0, OverrideBlank(txtBilledAmountTotal.Value, 0, "", 2) / OverrideBlank(txtEstTotal.Value, 0, "", 2))

    ' The three actual variances are actual minus billed. For example, actual labor 700 minus
    ' billed labor 400 gives 300.
    txtActualLaborVarTotal.Value = OverrideBlank(txtActLaborGross.Value, 0, "", 2) - OverrideBlank(txtLaborTotal.Value, 0, "", 2)
    txtActualExpenseVarTotal.Value = OverrideBlank(txtActExpenses.Value, 0, "", 2) - OverrideBlank(txtExpenseTotal.Value, 0, "", 2)
    txtActualVarTotal.Value = OverrideBlank(txtActTotal.Value, 0, "", 2) - OverrideBlank(txtBilledAmountTotal.Value, 0, "", 2)
    ' The three estimate variances are estimate minus billed. For example, estimated labor 800
    ' minus billed labor 400 gives 400.
    txtEstimateLaborVarTotal.Value = OverrideBlank(txtEstLabor.Value, 0, "", 2) - OverrideBlank(txtLaborTotal.Value, 0, "", 2)
    txtEstimateExpenseVarTotal.Value = OverrideBlank(txtEstExpenses.Value, 0, "", 2) - OverrideBlank(txtExpenseTotal.Value, 0, "", 2)
    txtEstimateVarTotal.Value = OverrideBlank(txtEstTotal.Value, 0, "", 2) - OverrideBlank(txtBilledAmountTotal.Value, 0, "", 2)

  End Sub

End Class
