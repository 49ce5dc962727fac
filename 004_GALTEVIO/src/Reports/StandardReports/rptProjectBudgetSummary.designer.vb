Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptProjectBudgetSummary
	Inherits ActiveReportBase

      Private mcUnbilledExpensesGross(3) As Double
      Private mcUnbilledTotalGross(3) As Double
      Private mcTotalBillableAmount(3) As Double
      Private mcUnbilledOrders(3) As Double
      Private mcEstimateL(3) As Double
      Private mcEstimateE(3) As Double
      Private mcWriteOff(3) As Double

    Private WithEvents ReportHeader As SectionReportModel.ReportHeader = Nothing
	Private WithEvents PageHeader As SectionReportModel.PageHeader = Nothing
	Public WithEvents GroupHeader1 As SectionReportModel.GroupHeader = Nothing
	Public WithEvents GroupHeader2 As SectionReportModel.GroupHeader = Nothing
	Private WithEvents Detail As SectionReportModel.Detail = Nothing
	Public WithEvents GroupFooter2 As SectionReportModel.GroupFooter = Nothing
	Public WithEvents GroupFooter1 As SectionReportModel.GroupFooter = Nothing
	Private WithEvents PageFooter As SectionReportModel.PageFooter = Nothing
	Private WithEvents ReportFooter As SectionReportModel.ReportFooter = Nothing
      Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

      Public Sub New()
            MyBase.New()
            InitializeComponent()
            loadLanguage("{'TextBox18':{},'TextBox19':{},'TextBox14':{'FR':'Alloué (Avenir)','stringKey':34517,'text':'Allocated (Future)','ES':'Asignado (futuro)','DE':'Zugeordnet (Zukunft)'},'txtOrdersUnbilled':{},'TextBox16':{'FR':'Heures','stringKey':34518,'text':'Hours','ES':'Horas','DE':'Stunden'},'TextBox17':{'FR':'$','stringKey':34519,'text':'$','ES':'$','DE':'$'},'TextBox10':{},'TextBox11':{'FR':'Notes','stringKey':34520,'text':'Notes','ES':'Notas','DE':'Notizen'},'TextBox12':{},'TextBox13':{'text':'$','stringKey':34519},'TextBox4':{'FR':'Estimation','stringKey':34521,'text':'Estimate','ES':'Estimación','DE':'Schätzung'},'Field55':{'FR':'Grands Totaux','stringKey':34522,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'},'Field54':{},'Field19':{'FR':'Diff','stringKey':34523,'text':'Diff','ES':'Diff','DE':'Unterschiede'},'Field18':{'FR':'Total','stringKey':34524,'text':'Total','ES':'Total','DE':'gesamt'},'txtHeader1':{},'txtProjectName':{},'Field17':{'text':'Total','stringKey':34524},'Field16':{'FR':'Factures','stringKey':34525,'text':'Invoices','ES':'Facturas','DE':'Rechnungen'},'Field10':{'FR':'Dépenses','stringKey':34526,'text':'Expense','ES':'Gasto','DE':'Kosten'},'Field13':{'text':'Total','stringKey':34524},'Field7':{'FR':'Travail','stringKey':34527,'text':'Labor','ES':'Trabajo','DE':'Arbeit'},'TextBox8':{},'txtWriteOffGF2':{},'txtTotalGross':{},'txtEstimateLGT':{},'TextBox2':{'text':'Expense','stringKey':34526},'txtDifference':{},'txtEstimateEGT':{},'txtUnbilledExpensesGF1':{},'txtInvoicesGT':{},'txtInvoices':{},'txtTotalGrossGF2':{},'txtTotalGrossGT':{},'txtTotalAmount':{},'txtEstimateE':{},'txtEstimateGT':{},'txtInvoicesGF2':{},'TextBox28':{},'TextBox29':{},'txtDifferenceGT':{},'txtDifferenceGF2':{},'TextBox24':{},'TextBox25':{},'TextBox26':{},'TextBox27':{},'TextBox20':{},'TextBox21':{},'TextBox22':{},'txtEstimateLGF2':{},'txtEstimateLGF1':{},'txtTotalGrossGF1':{},'txtUnbilledExpensesGT':{},'TextBox5':{'FR':'Commandes ouvertes','stringKey':34528,'text':'Open Orders','ES':'Ordenes abiertas','DE':'Offene Aufträge'},'txtEstimateEGF2':{},'txtEstimateEGF1':{},'Field32':{},'txtEstimateGF1':{},'txtTotalAmountGT':{},'txtUnbilledExpenses':{},'TextBox7':{},'txtEstimateL':{},'TextBox23':{},'TextBox3':{'text':'Labor','stringKey':34527},'Field20':{'FR':'Radiez-vous','stringKey':34529,'text':'Write Off','ES':'Write Off','DE':'Write Off'},'Field8':{'FR':'Non facturé','stringKey':34530,'text':'Unbilled','ES':'Sin facturar','DE':'Unbilled'},'S_36032':{'text':'Project Budget Summary','DE':'Projektbudgetzusammenfassung','stringKey':36032,'ES':'Resumen del presupuesto del proyecto','FR':'Résumé du budget du projet'},'txtWriteOffGF1':{},'txtTotalAmountGF2':{},'txtTotalAmountGF1':{},'TextBox1':{'FR':'Alloué','stringKey':34531,'text':'Allocated','ES':'Asignado','DE':'Zugeordnet'},'txtDifferenceGF1':{},'txtInvoicesGF1':{},'TextBox15':{},'TextBox9':{},'txtUnbilledExpensesGF2':{},'Field2':{'FR':'Projet','stringKey':34532,'text':'Project','ES':'Proyecto','DE':'Projekt'},'txtEstimateGF2':{},'txtWriteOff':{},'txtHeader2':{},'txtWriteOffGT':{},'Field43':{},'txtLaborGross':{},'TextBox6':{'text':'Hours','stringKey':34518},'TextBox30':{},'TextBox31':{},'txtEstimate':{}}")
      End Sub
End Class
End Namespace
