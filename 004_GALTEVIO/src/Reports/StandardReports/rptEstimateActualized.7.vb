' Builds the body of an estimate report. Each time the Detail section formats, it picks child
' reports for the two subreport slots according to miEstDisplayMode. In each mode, helper methods
' supply DataViews. Those views are filtered and sorted from the report's option fields, handed to
' a newly created child report with the same options copied over, and then shown or hidden
' depending on whether any rows are left. SubReport1 carries the main estimate lines (tasks,
' services, people, labor types, projects, segments or billing items), and SubReport2 carries
' expenses. The One Line mode instead shows a single description and amount, with an optional
' expense list placed below it.
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Partial Public Class rptEstimateActualized
	Inherits ActiveReportBase

	''' <summary>
	''' Handles Detail.Format, so the subreports are rebuilt from new child report objects on every
	''' format of the Detail section; no child report state is kept between passes.
	''' </summary>
	Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
		' Set before branching so every mode shows the estimate total; One Line later hides this
		' box and shows the same value in txtOneLineAmount instead.
		txtEstimateTotal.Value = mdEstimateTotal
		' A value that matches no Case leaves both subreports as the designer set them.
		Select Case miEstDisplayMode
			Case 1  '  "Tasks"
				Dim dv As DataView
				' All three child reports are created before the data is known, and only the
				' currency-format flag is shared up front; at most one expense report is actually
				' attached below.
				Dim oRpt As New rptEstimateTasks
				Dim oRptExp As New rptEstimateExpenses
				Dim oRptMultExp As New rptEstimateExpensesMult

				oRpt.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptMultExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				dv = GetTasks()
				' SubReport2 is hidden in both branches here; only the breakout block further down
				' can make it visible again.
				If dv Is Nothing Then
					'  No task records exist
					SubReport1.Visible = False
					SubReport2.Visible = False
				Else
					SubReport1.Visible = True
					SubReport2.Visible = False
					'  Add columns to filter subtasks and rollup amounts for subtasks
					dv.Table.Columns.Add("SummaryHours", System.Type.GetType("System.Decimal"))
					dv.Table.Columns.Add("SummaryLabor", System.Type.GetType("System.Decimal"))
					dv.Table.Columns.Add("SummaryExpense", System.Type.GetType("System.Decimal"))
					RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstHours", "SummaryHours")
					RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstLabor", "SummaryLabor")
					RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstExpenses", "SummaryExpense")
					'  Initialize DataView filter
					Dim sFilter As String
					sFilter = ""
					'  Dynamically determine sorting and filtering for DataView
					Select Case miEstShowSubTasks
						Case 0 '  Rollup
							sFilter = "SummaryTaskKey = 0"
							oRpt.mbShowSubtasks = False
						Case 1 '  One Level,
							sFilter = "BudgetTaskType = 1"
							oRpt.mbShowSubtasks = True
						Case Else
							oRpt.mbShowSubtasks = True
					End Select

					' The zero-amount test is joined with " and " only when a sub-task filter
					' already exists. For example, rollup mode with breakout gives "SummaryTaskKey
					' = 0 and (EstLabor <> 0 OR SummaryLabor <> 0)", while mode 2 without breakout
					' gives just the parenthesised test.
					If miEstShowZeroAmounts = 0 Then
						'   NOTE: FILTERING INCLUDES SUBTASKS 
						If sFilter.Length > 0 Then
							sFilter = sFilter & " and "
						End If

						' With breakout on, expense columns are left out of the test because the
						' expenses appear in SubReport2 instead; a row with only expense amounts
						' is then dropped.
						If DBBool(miEstBreakoutExpenses) Then
							sFilter = sFilter & "(EstLabor <> 0 OR SummaryLabor <> 0)"
						Else
							sFilter = sFilter & "(EstLabor <> 0 OR EstExpenses <> 0 OR SummaryLabor <> 0 OR SummaryExpense <> 0)"
						End If
					End If

					' Integer option flags go through DBBool for the Boolean mb fields on the task
					' report; miEstShowSubTasks and miEstShowZeroAmounts are passed as raw
					' integers.
					oRpt.miEstShowSubTasks = miEstShowSubTasks
					oRpt.mbShowQuantity = DBBool(miEstShowQuantity)
					oRpt.mbShowRate = DBBool(miEstShowRate)
					oRpt.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
					oRpt.mbShowExpRate = DBBool(miEstShowExpRate)
					oRpt.mbShowQuantityText = DBBool(miEstShowQuantityText)
					oRpt.mbBreakoutExpenses = DBBool(miEstBreakoutExpenses)
					oRpt.miEstType = miEstType
					oRpt.mbShowAmountOnSummary = DBBool(miShowAmountOnSummary)
					oRpt.miEstShowZeroAmounts = miEstShowZeroAmounts

					' Applied after the rollups, so the Summary columns used in the filter are
					' already filled.
					dv.RowFilter = sFilter

					' The EstType field of the current record, with null treated as 1, picks the
					' labor detail view: 2 uses services, 3 uses people, and any other value
					' attaches no labor detail.
					If miEstShowDetail = 1 Then
						oRpt.mbShowDetail = True
						If OverrideNull(Fields("EstType").Value, 1) = 2 Then
							oRpt.dvLabor = GetDetailServices()
						ElseIf OverrideNull(Fields("EstType").Value, 1) = 3 Then
							oRpt.dvLabor = GetDetailPeople
						End If
						' Expense detail goes inside the task report only when expenses are not
						' broken out; otherwise they are listed separately in SubReport2.
						If miEstBreakoutExpenses = 0 Then
							oRpt.dvExpense = GetExpenses
						End If
					End If

					' Count is read after RowFilter, so a filter that removes every row hides the
					' task subreport, the same as having no tasks.
					dv.Sort = "ProjectOrder"
					If dv.Count > 0 Then
						oRpt.DataSource = dv
						oRpt.miHeaderBorderStyle = miHeaderBorderStyle
						oRpt.culture = culture
						SubReport1.Report = oRpt
						SubReport1.Visible = True
					Else
						SubReport1.Visible = False
						SubReport2.Visible = False
					End If
				End If

				' Runs whether or not any tasks were found, so an estimate with expenses only can
				' still show SubReport2.
				If miEstBreakoutExpenses = 1 Then
					Dim dvExp As DataView
					dvExp = GetExpenses()
					If dvExp Is Nothing Then
						SubReport2.Visible = False
					Else
						' With one expense level, only ApprovedBillableCost is tested. Otherwise a
						' row stays if any of the six BillableCost columns is non-zero, with
						' ISNULL turning nulls into 0. For example, BillableCost null and
						' BillableCost3 = 5 keeps the row.
						If miEstShowZeroAmounts = 0 Then
							If miNumExpenses = 1 Then
								dvExp.RowFilter = " ApprovedBillableCost <> 0 "
							Else
								dvExp.RowFilter = " ISNULL(BillableCost,0) <> 0 Or ISNULL(BillableCost2,0) <> 0 Or ISNULL(BillableCost3,0) <> 0 Or ISNULL(BillableCost4,0) <> 0 Or ISNULL(BillableCost5,0) <> 0 Or ISNULL(BillableCost6,0) <> 0 "
							End If
						End If
						If dvExp.Count = 0 Then
							SubReport2.Visible = False
						Else
							SubReport2.Visible = True
							' The single-level report has its group header turned on and shows
							' only the expense label, while the multi-level report is given the
							' level count, option and label it needs for its columns.
							If miNumExpenses = 1 Then
								oRptExp.DataSource = dvExp
								oRptExp.GroupHeader1.Visible = True
								oRptExp.lblHours.Visible = False
								oRptExp.lblRate.Visible = False
								oRptExp.lblTotal.Visible = False
								oRptExp.lblExpense.Visible = True
								oRptExp.mbShowExpRate = DBBool(miEstShowExpRate)
								oRptExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
								oRptExp.miHeaderBorderStyle = miHeaderBorderStyle
								SubReport2.Report = oRptExp
							Else
								oRptMultExp.DataSource = dvExp
								oRptMultExp.miHeaderBorderStyle = miHeaderBorderStyle
								oRptMultExp.miNumExpenses = miNumExpenses
								oRptMultExp.miExpenseOption = miExpenseOption
								oRptMultExp.msExpenseLabel = msExpenseLabel
								SubReport2.Report = oRptMultExp
							End If
						End If
					End If
				End If
				oRpt = Nothing
				oRptExp = Nothing
			Case 2  '  "Services"
				Dim dvSvc As DataView
				Dim dvExp As DataView
				' Services mode passes dvActualized to the actualized expense report and calls
				' AddActualizedToExpenses with the expense view before any filter is set, so the
				' actualized expense data is in place when the view is filtered.
				dvSvc = GetServices()
				dvExp = GetExpenses()
				Dim oRpt As New rptEstimateService
				Dim oRptExpert As New rptEstimateExpensesActualized
				oRptExpert.dvActualized = dvActualized
				AddActualizedToExpenses(dvExp, dvActualized)

				Dim oRptMultExp As New rptEstimateExpensesMult
				oRpt.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptExpert.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptMultExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				If dvSvc Is Nothing Then
					SubReport1.Visible = False
				Else
					' Services with a zero TotalAmt are hidden unless miEstShowZeroAmounts is
					' nonzero.
					If miEstShowZeroAmounts = 0 Then
						dvSvc.RowFilter = " TotalAmt <> 0 "
					End If

					If dvSvc.Count = 0 Then
						SubReport1.Visible = False
					Else
						SubReport1.Visible = True
						' Sorting by BillingItemID first keeps each billing item's rows together,
						' so the extra group footer can subtotal them.
						If miSubtotalByBillingItem = 1 Then
							dvSvc.Sort = "BillingItemID, ServiceCode"
							oRpt.mbGroupByBillingItem = True
							oRpt.GroupFooter2.Visible = True
						End If
						oRpt.DataSource = dvSvc
						oRpt.mbShowQuantity = DBBool(miEstShowQuantity)
						oRpt.mbShowRate = DBBool(miEstShowRate)
						oRpt.miHeaderBorderStyle = miHeaderBorderStyle
						SubReport1.Report = oRpt
					End If
				End If

				' Unlike the Tasks mode, expenses here are shown whatever miEstBreakoutExpenses
				' is.
				If dvExp Is Nothing Then
					SubReport2.Visible = False
				Else
					If miEstShowZeroAmounts = 0 Then
						If miNumExpenses = 1 Then
							dvExp.RowFilter = " ApprovedBillableCost <> 0 "
						Else
							dvExp.RowFilter = " ISNULL(BillableCost,0) <> 0 Or ISNULL(BillableCost2,0) <> 0 Or ISNULL(BillableCost3,0) <> 0 Or ISNULL(BillableCost4,0) <> 0 Or ISNULL(BillableCost5,0) <> 0 Or ISNULL(BillableCost6,0) <> 0 "
						End If
					End If
					If dvExp.Count = 0 Then
						SubReport2.Visible = False
					Else
						SubReport2.Visible = True
						' Single-level expenses use the actualized expense report instead of the
						' plain rptEstimateExpenses used by other modes.
						If miNumExpenses = 1 Then
							oRptExpert.DataSource = dvExp
							oRptExpert.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
							oRptExpert.mbShowExpRate = DBBool(miEstShowExpRate)
							oRptExpert.miHeaderBorderStyle = miHeaderBorderStyle
							SubReport2.Report = oRptExpert
						Else
							oRptMultExp.DataSource = dvExp
							oRptMultExp.miHeaderBorderStyle = miHeaderBorderStyle
							oRptMultExp.miNumExpenses = miNumExpenses
							oRptMultExp.miExpenseOption = miExpenseOption
							oRptMultExp.msExpenseLabel = msExpenseLabel
							SubReport2.Report = oRptMultExp
						End If
					End If
				End If

				oRptExpert = Nothing
				oRpt = Nothing
			Case 3  '  People
				Dim dv As DataView
				Dim dvExp As DataView
				Dim oRpt As New rptEstimatePeople
				Dim oRptExp As New rptEstimateExpenses
				Dim oRptMultExp As New rptEstimateExpensesMult
				oRpt.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptMultExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				' People mode follows the Services pattern without actualized data: a TotalAmt
				' filter on the main view and expenses shown regardless of breakout.
				dv = GetPeople()
				If dv Is Nothing Then
					SubReport1.Visible = False
				Else
					If miEstShowZeroAmounts = 0 Then
						dv.RowFilter = " TotalAmt <> 0 "
					End If

					If dv.Count = 0 Then
						SubReport1.Visible = False
					Else
						SubReport1.Visible = True
						oRpt.DataSource = dv
						oRpt.mbShowQuantity = DBBool(miEstShowQuantity)
						oRpt.mbShowRate = DBBool(miEstShowRate)
						oRpt.miHeaderBorderStyle = miHeaderBorderStyle
						SubReport1.Report = oRpt
					End If
				End If

				dvExp = GetExpenses()
				If dvExp Is Nothing Then
					SubReport2.Visible = False
				Else
					If miEstShowZeroAmounts = 0 Then
						If miNumExpenses = 1 Then
							dvExp.RowFilter = " ApprovedBillableCost <> 0 "
						Else
							dvExp.RowFilter = " ISNULL(BillableCost,0) <> 0 Or ISNULL(BillableCost2,0) <> 0 Or ISNULL(BillableCost3,0) <> 0 Or ISNULL(BillableCost4,0) <> 0 Or ISNULL(BillableCost5,0) <> 0 Or ISNULL(BillableCost6,0) <> 0 "
						End If
					End If
					If dvExp.Count = 0 Then
						SubReport2.Visible = False
					Else
						SubReport2.Visible = True
						If miNumExpenses = 1 Then
							oRptExp.DataSource = dvExp
							oRptExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
							oRptExp.mbShowExpRate = DBBool(miEstShowExpRate)
							oRptExp.miHeaderBorderStyle = miHeaderBorderStyle
							SubReport2.Report = oRptExp
						Else
							oRptMultExp.DataSource = dvExp
							oRptMultExp.miHeaderBorderStyle = miHeaderBorderStyle
							oRptMultExp.miNumExpenses = miNumExpenses
							oRptMultExp.miExpenseOption = miExpenseOption
							oRptMultExp.msExpenseLabel = msExpenseLabel
							SubReport2.Report = oRptMultExp
						End If
					End If
				End If

				oRptExp = Nothing
				oRpt = Nothing
			Case 5  '  Labor Types
				Dim dv As DataView
				Dim dvExp As DataView
				Dim oRpt As New rptEstimateBillingItems
				Dim oRptExp As New rptEstimateExpenses
				Dim oRptMultExp As New rptEstimateExpensesMult
				oRpt.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptMultExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				dv = GetBillingItems()
				If dv Is Nothing Then
					SubReport1.Visible = False
				Else
					' This filter applies even when miEstShowZeroAmounts is nonzero. Without
					' breakout a labor type stays if it has labor or expenses; with breakout only
					' labor counts, because expenses move to SubReport2.
					If miEstBreakoutExpenses = 0 Then
						dv.RowFilter = " EstLabor <> 0 or EstExpenses <> 0 "
					Else
						dv.RowFilter = " EstLabor <> 0 "
					End If

					dv.Sort = "DisplayOrder, WorkTypeName "
					If dv.Count = 0 Then
						SubReport1.Visible = False
					Else
						SubReport1.Visible = True
						oRpt.DataSource = dv
						' Quantity and rate options are passed only with breakout; otherwise the
						' child report keeps its own defaults for them.
						If miEstBreakoutExpenses = 1 Then
							oRpt.mbShowQuantity = DBBool(miEstShowQuantity)
							oRpt.mbShowRate = DBBool(miEstShowRate)
						End If
						oRpt.miHeaderBorderStyle = miHeaderBorderStyle
						oRpt.mbBreakoutExpenses = DBBool(miEstBreakoutExpenses)
						SubReport1.Report = oRpt
					End If
				End If
				' Without breakout the expenses are already inside the labor-type rows, so
				' SubReport2 is hidden.
				If miEstBreakoutExpenses = 1 Then
					dvExp = GetExpenses()
					If dvExp Is Nothing Then
						SubReport2.Visible = False
					Else
						If miEstShowZeroAmounts = 0 Then
							If miNumExpenses = 1 Then
								dvExp.RowFilter = " ApprovedBillableCost <> 0 "
							Else
								dvExp.RowFilter = " ISNULL(BillableCost,0) <> 0 Or ISNULL(BillableCost2,0) <> 0 Or ISNULL(BillableCost3,0) <> 0 Or ISNULL(BillableCost4,0) <> 0 Or ISNULL(BillableCost5,0) <> 0 Or ISNULL(BillableCost6,0) <> 0 "
							End If
						End If
						If dvExp.Count = 0 Then
							SubReport2.Visible = False
						Else
							SubReport2.Visible = True
							If miNumExpenses = 1 Then
								oRptExp.DataSource = dvExp
								oRptExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
								oRptExp.mbShowExpRate = DBBool(miEstShowExpRate)
								oRptExp.miHeaderBorderStyle = miHeaderBorderStyle
								SubReport2.Report = oRptExp
							Else
								oRptMultExp.DataSource = dvExp
								oRptMultExp.miHeaderBorderStyle = miHeaderBorderStyle
								oRptMultExp.miNumExpenses = miNumExpenses
								oRptMultExp.miExpenseOption = miExpenseOption
								oRptMultExp.msExpenseLabel = msExpenseLabel
								SubReport2.Report = oRptMultExp
							End If
						End If
					End If
				Else
					SubReport2.Visible = False
				End If

				oRptExp = Nothing
				oRpt = Nothing
			' Replaces both detail subreports with a single description and amount; any expense
			' list is then positioned manually below that line.
			Case 4 '  One Line
				SubReport1.Visible = False
				SubReport2.Visible = False
				lblEstimateTotal.Visible = False
				txtEstimateTotal.Visible = False
				txtOneLineDescription.Visible = True
				txtOneLineAmount.Visible = True

				txtOneLineDescription.Text = msEstimateDescription
				txtOneLineAmount.Value = mdEstimateTotal

				Dim dvExp As DataView
				' Stays 0 when GetExpenses returns Nothing, so the conditions below treat a
				' missing view like an empty one.
				Dim nExpCount As Long = 0

				dvExp = GetExpenses()
				If Not (dvExp Is Nothing) Then
					nExpCount = dvExp.Count()
				End If
				Dim oRptExp As New rptEstimateExpenses
				Dim oRptMultExp As New rptEstimateExpensesMult
				oRptExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptMultExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				' True when there are several expense levels and either there is no breakout, or
				' there is breakout but no expense rows. For example, breakout 0 with 3 levels
				' matches whatever the row count, while breakout 1 with 4 rows does not and falls
				' to the next block. The multi-level report gets no DataSource and shows labels
				' only.
				If ((miEstBreakoutExpenses = 0 And miNumExpenses > 1) Or (miEstBreakoutExpenses = 1 And nExpCount = 0 And miNumExpenses > 1)) Then
					'   The expenses must be displayed using the same method as the expense breakout selected
					'       when multiple expense level selected
					oRptMultExp.miHeaderBorderStyle = miHeaderBorderStyle
					oRptMultExp.miNumExpenses = miNumExpenses
					oRptMultExp.miExpenseOption = miExpenseOption
					oRptMultExp.msExpenseLabel = msExpenseLabel
					oRptMultExp.miShowExpenseLabelsOnly = 1
					SubReport2.Visible = True
					SubReport2.Report = oRptMultExp
					'   Move the second report below the one line description
					SubReport2.Top = txtOneLineDescription.Top + txtOneLineDescription.Height + 0.1
					' The top borders of the six level totals are removed in this labels-only
					' layout.
					txtEstimateTotal1.Border.TopStyle = BorderLineStyle.None
					txtEstimateTotal2.Border.TopStyle = BorderLineStyle.None
					txtEstimateTotal3.Border.TopStyle = BorderLineStyle.None
					txtEstimateTotal4.Border.TopStyle = BorderLineStyle.None
					txtEstimateTotal5.Border.TopStyle = BorderLineStyle.None
					txtEstimateTotal6.Border.TopStyle = BorderLineStyle.None
					'   Hide the total column
					txtOneLineAmount.Visible = False
				End If
				' With breakout and at least one expense row, the one-line amount becomes the
				' labor-only total and the expenses are listed separately below it.
				If miEstBreakoutExpenses = 1 And nExpCount > 0 Then
					SubReport2.Visible = True
					txtOneLineAmount.Value = mdEstimateTotalLabor
					lblEstimateTotal.Visible = True
					If miNumExpenses = 1 Then
						'   Single expense column.
						txtEstimateTotal.Visible = True
						'   The labor and expense are displayed in separate reports
						oRptExp.DataSource = dvExp
						oRptExp.GroupHeader1.Visible = True
						oRptExp.lblHours.Visible = False
						oRptExp.lblRate.Visible = False
						oRptExp.lblTotal.Visible = False
						oRptExp.lblExpense.Visible = True
						oRptExp.mbShowExpRate = DBBool(miEstShowExpRate)
						oRptExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
						oRptExp.miHeaderBorderStyle = miHeaderBorderStyle
						SubReport2.Report = oRptExp
						'   Move the second report below the one line description
						SubReport2.Top = txtOneLineDescription.Top + txtOneLineDescription.Height + 0.1
					Else
						'   Multiple expense levels selected
						oRptMultExp.DataSource = dvExp
						oRptMultExp.miHeaderBorderStyle = miHeaderBorderStyle
						oRptMultExp.miNumExpenses = miNumExpenses
						oRptMultExp.miExpenseOption = miExpenseOption
						oRptMultExp.msExpenseLabel = msExpenseLabel
						SubReport2.Report = oRptMultExp
						'   Move the second report below the one line description
						SubReport2.Top = txtOneLineDescription.Top + txtOneLineDescription.Height + 0.1
					End If
				End If
			Case 6  '  Projects
				Dim dv As DataView
				Dim dvExp As DataView
				Dim oRpt As New rptEstimateProjects
				Dim oRptExp As New rptEstimateExpenses
				oRpt.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				dv = GetProjects()

				'  Filter Entity so only the expense details show once.
				If Not dv Is Nothing Then
					' Applied before the null and count checks, so Count reflects only tProject
					' rows.
					dv.RowFilter = "Entity='tProject'"
				End If

				If dv Is Nothing Then
					SubReport1.Visible = False
				Else
					If dv.Count = 0 Then
						SubReport1.Visible = False
					Else
						SubReport1.Visible = True
						oRpt.DataSource = dv
						oRpt.mbBreakoutExpenses = DBBool(miEstBreakoutExpenses)
						SubReport1.Report = oRpt
					End If
				End If
				' Projects use the single-column expense report and the ApprovedBillableCost
				' filter, whatever miNumExpenses is.
				If miEstBreakoutExpenses = 1 Then
					dvExp = GetExpenses()
					If dvExp Is Nothing Then
						SubReport2.Visible = False
					Else
						If miEstShowZeroAmounts = 0 Then
							dvExp.RowFilter = " ApprovedBillableCost <> 0 "
						End If
						If dvExp.Count = 0 Then
							SubReport2.Visible = False
						Else
							SubReport2.Visible = True
							oRptExp.DataSource = dvExp
							oRptExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
							oRptExp.mbShowExpRate = DBBool(miEstShowExpRate)
							oRptExp.miHeaderBorderStyle = miHeaderBorderStyle
							SubReport2.Report = oRptExp
						End If
					End If
				Else
					SubReport2.Visible = False
				End If
			Case 7  '  Segments
				Dim dv As DataView
				Dim dvExp As DataView
				dv = GetSegments()
				' The LaborGross filter applies only when zero amounts are hidden and expenses are
				' broken out; without breakout every segment row is kept.
				If miEstShowZeroAmounts = 0 Then
					If miEstBreakoutExpenses = 1 And Not dv Is Nothing Then
						dv.RowFilter = " LaborGross <> 0 "
					End If
				End If
				Dim oRpt As New rptEstimateSegments
				Dim oRptExp As New rptEstimateExpenses
				oRpt.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oRptExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				If dv Is Nothing Then
					SubReport1.Visible = False
				Else
					If dv.Count = 0 Then
						SubReport1.Visible = False
					Else
						SubReport1.Visible = True
						oRpt.DataSource = dv
						oRpt.mbBreakoutExpenses = DBBool(miEstBreakoutExpenses)
						SubReport1.Report = oRpt
					End If
				End If

				If miEstBreakoutExpenses = 1 Then
					dvExp = GetExpenses
					If dvExp Is Nothing Then
						SubReport2.Visible = False
					Else
						If miEstShowZeroAmounts = 0 Then
							dvExp.RowFilter = " ApprovedBillableCost <> 0 "
						End If
						If dvExp.Count = 0 Then
							SubReport2.Visible = False
						Else
							SubReport2.Visible = True
							oRptExp.DataSource = dvExp
							oRptExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
							oRptExp.mbShowExpRate = DBBool(miEstShowExpRate)
							oRptExp.miHeaderBorderStyle = miHeaderBorderStyle
							SubReport2.Report = oRptExp
						End If
					End If
				Else
					SubReport2.Visible = False
				End If
			' Billing Items mode has no expense subreport, and it is the only mode that passes
			' miCompareToOriginal to its child report.
			Case 8  '  Billing Items
				Dim dv As DataView
				dv = GetBillingItemItems()
				Dim oRpt As New rptEstimateBillingItemItems
				oRpt.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				If dv Is Nothing Then
					SubReport1.Visible = False
				Else
					If dv.Count = 0 Then
						SubReport1.Visible = False
					Else
						SubReport1.Visible = True
						oRpt.DataSource = dv
						oRpt.mbShowQuantity = DBBool(miEstShowQuantity)
						oRpt.mbShowRate = DBBool(miEstShowRate)
						oRpt.mbCompareToOriginal = DBBool(miCompareToOriginal)
						oRpt.miHeaderBorderStyle = miHeaderBorderStyle
						SubReport1.Report = oRpt
					End If
				End If
				' Hidden unconditionally because this mode never attaches an expense report.
				SubReport2.Visible = False
		End Select
	End Sub
End Class


End Namespace
