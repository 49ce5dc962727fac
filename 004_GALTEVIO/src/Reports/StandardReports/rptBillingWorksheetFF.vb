' Builds a fixed-fee billing worksheet whose header shows the estimate, how the fixed fee is
' invoiced, how it is billed, and the fixed-fee total. Depending on miFixedFeeDisplay, the detail
' band is either hidden or filled with a task subreport or with service and item subreports. Each
' loader resets the shared DAL parameters, passes the billing and project keys, adds the estimate
' key when one is set, and then adds computed budget columns to the returned view. Callers must
' set the public fields before the report starts, because ReportStart reads them.
Imports System.Data.OleDb
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports

Public Class rptBillingWorksheetFF
  Inherits GALTEVIO.Reports.Framework.ActiveReportBase

  ''' <summary>
  ''' A single DAL instance is shared by all three loaders, so each one clears its parameters first
  ''' and then reads d.Populated from its own call.
  ''' </summary>
  Private d As New GALTEVIO.Framework.DAL
  Public mlBillingKey As Long
  Public mlProjectKey As Long
  Public mlEstimateKey As Long
  ''' <summary>
  ''' Values other than 1, 2 and 3 match no case, which leaves the detail band and the subreports as
  ''' designed.
  ''' </summary>
  Public miFixedFeeDisplay As Integer
  ''' <summary>
  ''' Only 0 and 2 set txtBillAs; any other value leaves its text untouched.
  ''' </summary>
  Public miFixedFeeCalcMethod As Integer
  Public msEstimate As String
  Public mdFFTotal As Double
  Private mdvServices As DataView
  Private mdvItems As DataView
  Private mdvTasks As DataView
  Public Sub New()
    MyBase.new()
    Me.InitializeComponent()
    ' Each string key in this table (33908, 33909, 35842–35844) is one that the localize calls in
    ' ReportStart pass.
    loadLanguage(
                "{'txtEstimate':{},'txtBillAs':{'FR':'Pourcentage de restants','stringKey':33908,'text':'Percentage of Remaining','ES':'Porcentaje de restantes','DE':'Prozentsatz des Verbleibs'},'S_35844':{'text':'Percentage of Estimate Total','DE':'Prozentsatz der geschätzten Gesamtsumme','stringKey':35844,'ES':'Porcentaje del total de la estimación','FR':'Pourcentage de l’estimation totale'},'S_33909':{'text':'Percentage of Estimate','DE':'Prozentsatz der Schätzung','stringKey':33909,'ES':'Porcentaje de Estimación','FR':'Pourcentage d’estimation'},'S_33908':{'stringKey':33908,'text':'Percentage of Remaining'},'txtFFTotal':{},'txtInvoiceBy':{'stringKey':33909,'FR':'Pourcentage d’estimation','DE':'Prozentsatz der Schätzung','ES':'Porcentaje de Estimación','text':'Percentage of Estimate'},'S_35843':{'text':'Percentage of Service / Item','DE':'Prozentsatz des Service / Artikels','stringKey':35843,'ES':'Porcentaje de Servicio / Artículo','FR':'Pourcentage de service / article'},'S_35842':{'text':'Percentage of Task','DE':'Prozentsatz der Aufgabe','stringKey':35842,'ES':'Porcentaje de tarea','FR':'Pourcentage de tâches'}}"
                )
  End Sub


  Private Sub rptBillingWorksheetFF_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart


    Me.txtEstimate.Text = msEstimate
    Select Case miFixedFeeDisplay
      Case 1 'percentage of estimate
        txtInvoiceBy.Text = Me.localize("|33909|Percentage of Estimate|")

        ' With the detail band hidden, only the header and the fixed-fee total print.
        Detail.Visible = False
      Case 2 'percentage of tasks
        txtInvoiceBy.Text = Me.localize("|35842|Percentage of Task|")

        Detail.Visible = True
        srItem.Visible = False
        Call GetTaskList()
        ' If the task list is empty, the subreport is hidden rather than rendered with no rows.
        If mdvTasks.Count > 0 Then
          Dim rpt As New rptBillingWorksheetFFTask
          ' The subreport gets this report's culture so that it formats numbers the same way.
          rpt.culture = Me.culture
          rpt.DataSource = mdvTasks
          Me.srTaskService.Report = rpt

        Else
          Me.srTaskService.Visible = False
        End If
      Case 3 'percentage of services and items
        txtInvoiceBy.Text = Me.localize("|35843|Percentage of Service / Item|")

        Detail.Visible = True
        srItem.Visible = True
        Call GetServiceList()
        ' Count only includes rows that pass the RowFilter set in GetServiceList, so services with
        ' no hours or billing activity count as empty.
        If mdvServices.Count > 0 Then
          Dim rpt As New rptBillingWorksheetFFService
          rpt.culture = Me.culture
          rpt.DataSource = mdvServices
          Me.srTaskService.Report = rpt
        Else
          Me.srTaskService.Visible = False
        End If
        ' Items load after services; GetItemList clears the DAL parameters again, so nothing from
        ' the service call carries over.
        Call GetItemList()
        If mdvItems.Count > 0 Then
          Dim rpt As New rptBillingWorksheetFFItem
          rpt.culture = Me.culture
          rpt.DataSource = mdvItems
          Me.srItem.Report = rpt
        Else
          Me.srItem.Visible = False
        End If
    End Select

    Select Case miFixedFeeCalcMethod
      Case 0
        txtBillAs.Text = Me.localize("|33908|Percentage of Remaining|")

      Case 2
        txtBillAs.Text = Me.localize("|35844|Percentage of Estimate Total|")

    End Select
    ' The total is formatted to two decimals in the report's culture.
    txtFFTotal.Text = m.FormatNumber(mdFFTotal, Me.culture, 2)
  End Sub
  ''' <summary>
  ''' Loads the services for the billing and project, scoped to the estimate when one is set.
  ''' </summary>
  Private Sub GetServiceList()
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    ' An estimate key of zero means no estimate, so the procedure that takes no @EstimateKey is
    ' used.
    If mlEstimateKey = 0 Then
      mdvServices = d.ExecuteDataView("sptBillingFixedFeeGetServiceList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      mdvServices = d.ExecuteDataView("sptBillingFixedFeeGetServiceEstimateList")
    End If

    ' The computed columns, filter and sort are applied only when the call reported data.
    If d.Populated Then
      ' RemainingInv is written below but is not added here, so it must come from the procedure's
      ' result.
      mdvServices.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
      mdvServices.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
      For Each dr As DataRowView In mdvServices
        ' Each term goes through m.OverrideNull with a fallback of 0. For example, BudgetAmt 1000,
        ' COAmt 200 and AmountBilled 300 give RemainingInv 900 and BudgetAmount 1200.
        dr("RemainingInv") = m.OverrideNull(dr("BudgetAmt"), 0, 2) + m.OverrideNull(dr("COAmt"), 0, 2) - m.OverrideNull(dr("AmountBilled"), 0, 2)
        dr("BudgetAmount") = m.OverrideNull(dr("BudgetAmt"), 0, 2) + m.OverrideNull(dr("COAmt"), 0, 2)
      Next

      ' This keeps services with any hours or billing activity; a row whose listed columns are all
      ' zero drops out.
      mdvServices.RowFilter = "BudgetHrs > 0.0 OR COHrs > 0.0 OR ActHrs > 0.0 OR AmountBilled > 0.0 Or AllEstimatesAmountBilled > 0.0 Or InvoiceLineAmount > 0.0 "
      mdvServices.Sort = "Description"
    End If

  End Sub
  ''' <summary>
  ''' Does the same as GetServiceList for items, but filters on amounts instead of hours and sorts
  ''' by item name.
  ''' </summary>
  Private Sub GetItemList()
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    If mlEstimateKey = 0 Then
      mdvItems = d.ExecuteDataView("sptBillingFixedFeeGetItemList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      mdvItems = d.ExecuteDataView("sptBillingFixedFeeGetItemEstimateList")
    End If
    If d.Populated Then
      mdvItems.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
      mdvItems.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
      For Each dr As DataRowView In mdvItems
        dr("RemainingInv") = m.OverrideNull(dr("BudgetAmt"), 0, 2) + m.OverrideNull(dr("COAmt"), 0, 2) - m.OverrideNull(dr("AmountBilled"), 0, 2)
        dr("BudgetAmount") = m.OverrideNull(dr("BudgetAmt"), 0, 2) + m.OverrideNull(dr("COAmt"), 0, 2)
      Next

      ' Items also qualify through open purchase order amounts, a column the service filter does
      ' not check.
      mdvItems.RowFilter = "BudgetAmt > 0.0 OR COAmt > 0.0 OR OpenPOAmt > 0.0 OR ActAmt > 0.0 OR AmountBilled > 0.0 OR AllEstimatesAmountBilled > 0.0 Or InvoiceLineAmount > 0"
      mdvItems.Sort = "ItemName"
    End If

  End Sub
  ''' <summary>
  ''' Loads tasks, computes per-row budget and remaining values, and then rolls values up through
  ''' the task hierarchy.
  ''' </summary>
  Private Sub GetTaskList()
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    If mlEstimateKey = 0 Then
      mdvTasks = d.ExecuteDataView("sptBillingFixedFeeGetTaskList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      mdvTasks = d.ExecuteDataView("sptBillingFixedFeeGetTaskEstimateList")
    End If
    If d.Populated Then
      mdvTasks.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
      ' Unlike services and items, tasks add RemainingInv themselves before filling it.
      mdvTasks.Table.Columns.Add("RemainingInv", Type.GetType("System.Double"))
      mdvTasks.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
      For Each dr As DataRowView In mdvTasks
        ' The budget is estimated labor and expenses plus approved change orders. For example, 500
        ' + 100 + 50 + 0 with 200 billed gives RemainingInv 450 and BudgetAmount 650.
        dr("RemainingInv") = m.OverrideNull(dr("EstLabor"), 0, 2) + m.OverrideNull(dr("EstExpenses"), 0, 2) + m.OverrideNull(dr("ApprovedCOLabor"), 0, 2) + m.OverrideNull(dr("ApprovedCOExpense"), 0, 2) - m.OverrideNull(dr("AmountBilled"), 0, 2)
        dr("BudgetAmount") = m.OverrideNull(dr("EstLabor"), 0, 2) + m.OverrideNull(dr("EstExpenses"), 0, 2) + m.OverrideNull(dr("ApprovedCOLabor"), 0, 2) + m.OverrideNull(dr("ApprovedCOExpense"), 0, 2)
      Next
      ' Rollups run after the per-row values are computed, so RemainingInv is rolled up from those
      ' values; BudgetAmount is not passed to RollupValues.
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "EstHours")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "ApprovedCOHours")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "EstLabor")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "ApprovedCOLabor")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "EstExpenses")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "ApprovedCOExpense")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "ActHours")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "ActualLabor")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "ExpReceiptAmt")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "MiscCostAmt")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "VoucherAmt")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "AmountBilled")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "AllEstimatesAmountBilled")
      m.RollupValues(mdvTasks, "TaskKey", "SummaryTaskKey", "RemainingInv")
      ' No filter is applied, so every task row is kept and counted in ReportStart.
      mdvTasks.RowFilter = ""

      ' Tasks print in project order, not sorted by name.
      mdvTasks.Sort = "ProjectOrder"
    End If

  End Sub
End Class
End Namespace
