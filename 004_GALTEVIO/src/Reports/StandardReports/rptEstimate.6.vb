' Fills the estimate's detail section each time it is formatted, choosing what to show from
' miEstDisplayMode. Each mode calls a Get* helper for its rows, filters and sorts the returned
' DataView using the option fields, copies display flags onto a newly created sub-report, and
' places that sub-report in SubReport1. Expense rows go to SubReport2, using rptEstimateExpenses
' when miNumExpenses is 1 and rptEstimateExpensesMult otherwise. A sub-report is hidden whenever
' its view is Nothing or has no rows left after filtering. The option fields, totals and labels
' are member state set before formatting begins, and this handler only reads them.
#Region "Imports"

Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework

#End Region

Namespace Reports.StandardReports
Partial Public Class rptEstimate
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " Member Variables "

#End Region

#Region " Events "

	''' <summary>
	''' Handles Detail.Format, so it runs whenever the Detail section is laid out. Control
	''' visibility and the sub-report assignments made here decide what that pass prints.
	''' </summary>
	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

		' Set before the mode switch so every mode gets the estimate total. Summary mode 4 then
		' hides this box and shows the total in txtOneLineAmount instead.
		txtEstimateTotal.Value = mdEstimateTotal

		' Only modes 1 through 8 are handled. Any other value leaves SubReport1, SubReport2 and
		' the labels in their designed state.
		Select Case miEstDisplayMode

			Case 1 'Tasks
				Dim ar As System.Data.DataView
				Dim oSubrpt As rptEstimateTasks
				Dim oSubExp As rptEstimateExpenses
				Dim oSubExpMult As rptEstimateExpensesMult

				ar = GetTasks()
				oSubrpt = New rptEstimateTasks
				oSubExp = New rptEstimateExpenses
				oSubExpMult = New rptEstimateExpensesMult
				' The currency-format flag is copied to all three sub-reports up front. Whichever
				' one is assigned below then already carries it.
				oSubrpt.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubExpMult.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats

				' With no task view, both sub-reports are hidden. The expense block further down
				' can still make SubReport2 visible again when expenses are broken out.
				If ar Is Nothing Then
					Me.SubReport1.Visible = False
					Me.SubReport2.Visible = False
				Else
					Me.SubReport1.Visible = True
					' SubReport2 starts hidden in task mode. Only the breakout block below turns
					' it back on, and only when there are expense rows.
					Me.SubReport2.Visible = False

					' The summary columns must exist before RollupValues writes into them. They
					' must also exist before the row filter below refers to SummaryLabor and
					' SummaryExpense, because a filter naming a missing column fails.
					ar.Table.Columns.Add("SummaryHours", Type.GetType("System.Decimal"))
					ar.Table.Columns.Add("SummaryLabor", Type.GetType("System.Decimal"))
					ar.Table.Columns.Add("SummaryExpense", Type.GetType("System.Decimal"))

					' Account For Budget Rollup
					RollupValues(ar, "TaskKey", "SummaryTaskKey", "EstHours", "SummaryHours")
					' Each call uses the same parent/child key pair but a different source and
					' target column. Hours, labor and expenses therefore roll up independently.
					RollupValues(ar, "TaskKey", "SummaryTaskKey", "EstLabor", "SummaryLabor")
					RollupValues(ar, "TaskKey", "SummaryTaskKey", "EstExpenses", "SummaryExpense")
					' An empty filter means every row stays. The settings below only ever add
					' conditions to it.
					Dim strTaskFilter As String = ""
					Select Case miEstShowSubTasks
						' Mode 0 keeps only rows whose SummaryTaskKey is 0. Mode 1 keeps rows with
						' BudgetTaskType 1. Any other value adds no task-level condition but still
						' turns sub-tasks on.
						Case 0
							strTaskFilter = "SummaryTaskKey = 0"
							oSubrpt.mbShowSubtasks = False
						Case 1
							strTaskFilter = "BudgetTaskType = 1"
							oSubrpt.mbShowSubtasks = True
						Case Else
							oSubrpt.mbShowSubtasks = True
					End Select

					' When zero amounts are hidden, a labor/expense test is ANDed onto any
					' existing condition. For example, sub-task mode 0 with breakout on gives
					' "SummaryTaskKey = 0 and (EstLabor <> 0 OR SummaryLabor <> 0)".
					If miEstShowZeroAmounts = 0 Then
						If strTaskFilter.Length > 0 Then
							strTaskFilter = strTaskFilter & " and "
						End If
						' With expenses broken out, only labor decides whether a task row stays. A
						' task with expenses but no labor is then dropped from the task list, and
						' its expenses appear only in SubReport2.
						If DBBool(miEstBreakoutExpenses) Then
							strTaskFilter = strTaskFilter & "(EstLabor <> 0 OR SummaryLabor <> 0)"
						Else
							strTaskFilter = strTaskFilter & "(EstLabor <> 0 OR EstExpenses <> 0 OR SummaryLabor <> 0 OR SummaryExpense <> 0)"
						End If
					End If

					oSubrpt.miEstShowSubTasks = miEstShowSubTasks
					oSubrpt.mbShowQuantity = DBBool(miEstShowQuantity)
					oSubrpt.mbShowRate = DBBool(miEstShowRate)
					oSubrpt.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
					oSubrpt.mbShowExpRate = DBBool(miEstShowExpRate)
					oSubrpt.mbShowQuantityText = DBBool(miEstShowQuantityText)
					oSubrpt.mbBreakoutExpenses = DBBool(miEstBreakoutExpenses)
					oSubrpt.miEstType = miEstType
					oSubrpt.mbShowAmountOnSummary = DBBool(miShowAmountOnSummary)

					'Added to remove all zero amount tasks from the report
					oSubrpt.miEstShowZeroAmounts = miEstShowZeroAmounts
					' Applied after the rollup so the Summary columns already hold values when the
					' filter tests them.
					ar.RowFilter = strTaskFilter

					If miEstShowDetail = 1 Then
						oSubrpt.mbShowDetail = True
						' EstType comes from the current record, and a null is treated as 1. Type
						' 1 matches neither branch, so dvLabor is left unset.
						If OverrideNull(Fields("EstType").Value, 1) = 2 Then
							oSubrpt.dvLabor = GetDetailServices()
						ElseIf OverrideNull(Fields("EstType").Value, 1) = 3 Then
							oSubrpt.dvLabor = GetDetailPeople()
						End If

						' Expense detail is attached to the task sub-report only when expenses are
						' not broken out. Otherwise they are listed separately in SubReport2.
						If miEstBreakoutExpenses = 0 Then
							oSubrpt.dvExpense = GetExpenses()
						End If
					End If

					ar.Sort = "ProjectOrder"

					' The count reflects the row filter. A view whose rows were all filtered out
					' hides the section just as a missing view does.
					If ar.Count > 0 Then
						oSubrpt.DataSource = ar
						oSubrpt.miHeaderBorderStyle = miHeaderBorderStyle

						oSubrpt.culture = Me.culture

						Me.SubReport1.Report = oSubrpt
						Me.SubReport1.Visible = True
					Else
						Me.SubReport1.Visible = False
						Me.SubReport2.Visible = False
					End If

				End If

				' This block runs whether or not the task view existed, so expenses can print even
				' when there are no tasks.
				If miEstBreakoutExpenses = 1 Then

					Dim oExpAr As System.Data.DataView
					oExpAr = GetExpenses()
					If oExpAr Is Nothing Then
						Me.SubReport2.Visible = False
					Else
						If miEstShowZeroAmounts = 0 Then
							' A single expense set is tested on ApprovedBillableCost alone. With
							' several sets, a row stays if any of the six BillableCost columns is
							' nonzero, and ISNULL counts a missing value as 0.
							If miNumExpenses = 1 Then
								oExpAr.RowFilter = " ApprovedBillableCost <> 0 "
							Else
								oExpAr.RowFilter = " ISNULL(BillableCost,0) <> 0 Or " &
												"ISNULL(BillableCost2,0) <> 0 Or " &
												"ISNULL(BillableCost3,0) <> 0 Or " &
												"ISNULL(BillableCost4,0) <> 0 Or " &
												"ISNULL(BillableCost5,0) <> 0 Or " &
												"ISNULL(BillableCost6,0) <> 0 "
							End If
						End If
						If oExpAr.Count = 0 Then
							Me.SubReport2.Visible = False
						Else
							Me.SubReport2.Visible = True
							' The single-set expense report is used only when exactly one expense
							' set is configured. Any other count goes to the multi-set report
							' along with the count, option and label.
							If miNumExpenses = 1 Then
								oSubExp.DataSource = oExpAr
								' In the single-set layout the group header and expense label are
								' shown, and the hours, rate and total column labels are hidden.
								oSubExp.GroupHeader1.Visible = True
								oSubExp.lblHours.Visible = False
								oSubExp.lblRate.Visible = False
								oSubExp.lblTotal.Visible = False
								oSubExp.lblExpense.Visible = True

								oSubExp.mbShowExpRate = DBBool(miEstShowExpRate)
								oSubExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
								oSubExp.miHeaderBorderStyle = miHeaderBorderStyle
								Me.SubReport2.Report = oSubExp
							Else
								oSubExpMult.DataSource = oExpAr
								oSubExpMult.miHeaderBorderStyle = miHeaderBorderStyle
								oSubExpMult.miNumExpenses = miNumExpenses
								oSubExpMult.miExpenseOption = miExpenseOption
								oSubExpMult.msExpenseLabel = msExpenseLabel
								Me.SubReport2.Report = oSubExpMult
							End If
						End If
					End If
				End If
				' Only the local references are cleared. A sub-report already assigned to a
				' SubReport control is still held by that control.
				oSubrpt = Nothing
				oSubExp = Nothing

			' Unlike task mode, there is no breakout check here. Expenses are always fetched and
			' shown in SubReport2 whenever rows remain.
			Case 2 'Services
				Dim ar1 As System.Data.DataView
				Dim arE As System.Data.DataView
				Dim oSubrptS As rptEstimateService
				Dim oSubrptSE As rptEstimateExpenses
				Dim oSubrptSEM As rptEstimateExpensesMult

				ar1 = GetServices()
				arE = GetExpenses()
				oSubrptS = New rptEstimateService
				oSubrptSE = New rptEstimateExpenses
				oSubrptSEM = New rptEstimateExpensesMult
				oSubrptS.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubrptSE.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubrptSEM.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats

				If ar1 Is Nothing Then
					Me.SubReport1.Visible = False
				Else
					If miEstShowZeroAmounts = 0 Then
						' The TotalAmt filter is applied only when zero amounts are hidden.
						' Otherwise every service row is kept.
						ar1.RowFilter = " TotalAmt <> 0 "
					End If
					If ar1.Count = 0 Then
						Me.SubReport1.Visible = False
					Else
						Me.SubReport1.Visible = True
						' Sort the data by BillingItemID, ServiceCode
						If miSubtotalByBillingItem = 1 Then
							ar1.Sort = "BillingItemID, ServiceCode"
							oSubrptS.mbGroupByBillingItem = True
							oSubrptS.GroupFooter2.Visible = True
						End If
						oSubrptS.DataSource = ar1
						oSubrptS.mbShowQuantity = DBBool(miEstShowQuantity)
						oSubrptS.mbShowRate = DBBool(miEstShowRate)
						oSubrptS.miHeaderBorderStyle = miHeaderBorderStyle

						Me.SubReport1.Report = oSubrptS
					End If
				End If

				' The expense handling here matches task mode: zero filtering by expense-set
				' count, then the single-set or multi-set sub-report.
				If arE Is Nothing Then
					Me.SubReport2.Visible = False
				Else
					If miEstShowZeroAmounts = 0 Then
						If miNumExpenses = 1 Then
							arE.RowFilter = " ApprovedBillableCost <> 0 "
						Else
							arE.RowFilter = " ISNULL(BillableCost,0) <> 0 Or " &
															"ISNULL(BillableCost2,0) <> 0 Or " &
															"ISNULL(BillableCost3,0) <> 0 Or " &
															"ISNULL(BillableCost4,0) <> 0 Or " &
															"ISNULL(BillableCost5,0) <> 0 Or " &
															"ISNULL(BillableCost6,0) <> 0 "
						End If
					End If

					If arE.Count = 0 Then
						Me.SubReport2.Visible = False
					Else
						Me.SubReport2.Visible = True
						If miNumExpenses = 1 Then
							oSubrptSE.DataSource = arE
							oSubrptSE.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
							oSubrptSE.mbShowExpRate = DBBool(miEstShowExpRate)
							oSubrptSE.miHeaderBorderStyle = miHeaderBorderStyle
							Me.SubReport2.Report = oSubrptSE
						Else
							oSubrptSEM.DataSource = arE
							oSubrptSEM.miHeaderBorderStyle = miHeaderBorderStyle
							oSubrptSEM.miNumExpenses = miNumExpenses
							oSubrptSEM.miExpenseOption = miExpenseOption
							oSubrptSEM.msExpenseLabel = msExpenseLabel
							Me.SubReport2.Report = oSubrptSEM
						End If
					End If
				End If
				oSubrptSE = Nothing
				oSubrptS = Nothing

			' People mode follows the services flow: the TotalAmt zero filter, then expenses shown
			' unconditionally. It has no billing-item grouping.
			Case 3 'People
				Dim ar2 As System.Data.DataView
				Dim arE As System.Data.DataView
				Dim oSubrptP As rptEstimatePeople
				Dim oSubrptPE As rptEstimateExpenses
				Dim oSubrptPEM As rptEstimateExpensesMult

				ar2 = GetPeople()
				arE = GetExpenses()
				oSubrptP = New rptEstimatePeople
				oSubrptPE = New rptEstimateExpenses
				oSubrptPEM = New rptEstimateExpensesMult
				oSubrptP.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubrptPE.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubrptPEM.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats

				If ar2 Is Nothing Then
					Me.SubReport1.Visible = False
				Else
					If miEstShowZeroAmounts = 0 Then
						ar2.RowFilter = " TotalAmt <> 0 "
					End If
					If ar2.Count = 0 Then
						Me.SubReport1.Visible = False
					Else
						Me.SubReport1.Visible = True
						oSubrptP.DataSource = ar2
						oSubrptP.mbShowQuantity = DBBool(miEstShowQuantity)
						oSubrptP.mbShowRate = DBBool(miEstShowRate)
						oSubrptP.miHeaderBorderStyle = miHeaderBorderStyle

						Me.SubReport1.Report = oSubrptP
					End If
				End If

				If arE Is Nothing Then
					Me.SubReport2.Visible = False
				Else
					If miEstShowZeroAmounts = 0 Then
						If miNumExpenses = 1 Then
							arE.RowFilter = " ApprovedBillableCost <> 0 "
						Else
							arE.RowFilter = " ISNULL(BillableCost,0) <> 0 Or " &
												"ISNULL(BillableCost2,0) <> 0 Or " &
												"ISNULL(BillableCost3,0) <> 0 Or " &
												"ISNULL(BillableCost4,0) <> 0 Or " &
												"ISNULL(BillableCost5,0) <> 0 Or " &
												"ISNULL(BillableCost6,0) <> 0 "
						End If
					End If
					If arE.Count = 0 Then
						Me.SubReport2.Visible = False
					Else
						Me.SubReport2.Visible = True
						If miNumExpenses = 1 Then
							oSubrptPE.DataSource = arE
							oSubrptPE.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
							oSubrptPE.mbShowExpRate = DBBool(miEstShowExpRate)
							oSubrptPE.miHeaderBorderStyle = miHeaderBorderStyle
							Me.SubReport2.Report = oSubrptPE
						Else
							oSubrptPEM.DataSource = arE
							oSubrptPEM.miHeaderBorderStyle = miHeaderBorderStyle
							oSubrptPEM.miNumExpenses = miNumExpenses
							oSubrptPEM.miExpenseOption = miExpenseOption
							oSubrptPEM.msExpenseLabel = msExpenseLabel
							Me.SubReport2.Report = oSubrptPEM

						End If
					End If
				End If
				oSubrptP = Nothing
				oSubrptPE = Nothing
			Case 5 'BillingItem
				Dim arBI As System.Data.DataView
				Dim oSubrptBI As rptEstimateBillingItems
				Dim oSubrptBIE As rptEstimateExpenses
				Dim oSubrptBIEM As rptEstimateExpensesMult

				arBI = GetBillingItems()
				oSubrptBI = New rptEstimateBillingItems
				oSubrptBIE = New rptEstimateExpenses
				oSubrptBIEM = New rptEstimateExpensesMult
				oSubrptBI.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubrptBIE.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubrptBIEM.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats

				If arBI Is Nothing Then
					Me.SubReport1.Visible = False
				Else
					' This filter applies regardless of miEstShowZeroAmounts, so zero billing
					' items are always dropped. With breakout off, expenses also keep a row. With
					' breakout on, only labor does.
					If miEstBreakoutExpenses = 0 Then
						arBI.RowFilter = " EstLabor <> 0 or EstExpenses <> 0 "
					Else
						arBI.RowFilter = " EstLabor <> 0 "
					End If
					' DisplayOrder
					arBI.Sort = "DisplayOrder, WorkTypeName "
					' The count is taken after both the filter and the sort, so an all-zero
					' estimate hides SubReport1.
					If arBI.Count = 0 Then
						Me.SubReport1.Visible = False
					Else
						Me.SubReport1.Visible = True
						oSubrptBI.DataSource = arBI
						oSubrptBI.mbShowQuantity = DBBool(miEstShowQuantity)
						oSubrptBI.mbShowRate = DBBool(miEstShowRate)
						oSubrptBI.mbShowDetail = DBBool(miEstShowDetail)
						oSubrptBI.miHeaderBorderStyle = miHeaderBorderStyle
						oSubrptBI.mbBreakoutExpenses = DBBool(miEstBreakoutExpenses)
						' only tie to costs if costs should not be broken out
						Me.SubReport1.Report = oSubrptBI
					End If
				End If

				' Expenses get their own section here only when broken out. Otherwise SubReport2
				' is explicitly hidden below.
				If miEstBreakoutExpenses = 1 Then
					' Only add expenses if inoject
					Dim arE As System.Data.DataView
					arE = GetExpenses()

					If arE Is Nothing Then
						Me.SubReport2.Visible = False
					Else
						If miEstShowZeroAmounts = 0 Then
							If miNumExpenses = 1 Then
								arE.RowFilter = " ApprovedBillableCost <> 0 "
							Else
								arE.RowFilter = " ISNULL(BillableCost,0) <> 0 Or " &
												"ISNULL(BillableCost2,0) <> 0 Or " &
												"ISNULL(BillableCost3,0) <> 0 Or " &
												"ISNULL(BillableCost4,0) <> 0 Or " &
												"ISNULL(BillableCost5,0) <> 0 Or " &
												"ISNULL(BillableCost6,0) <> 0 "
							End If
						End If
						If arE.Count = 0 Then
							Me.SubReport2.Visible = False
						Else
							Me.SubReport2.Visible = True
							If miNumExpenses = 1 Then
								oSubrptBIE.DataSource = arE
								oSubrptBIE.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
								oSubrptBIE.mbShowExpRate = DBBool(miEstShowExpRate)
								oSubrptBIE.miHeaderBorderStyle = miHeaderBorderStyle
								Me.SubReport2.Report = oSubrptBIE
							Else
								oSubrptBIEM.DataSource = arE
								oSubrptBIEM.miHeaderBorderStyle = miHeaderBorderStyle
								oSubrptBIEM.miNumExpenses = miNumExpenses
								oSubrptBIEM.miExpenseOption = miExpenseOption
								oSubrptBIEM.msExpenseLabel = msExpenseLabel
								Me.SubReport2.Report = oSubrptBIEM
							End If
						End If
					End If
				Else
					Me.SubReport2.Visible = False
				End If
				oSubrptBI = Nothing
				oSubrptBIE = Nothing

			' Summary mode replaces both detail sub-reports with a single line holding the
			' description and the estimate total.
			Case 4 ' Estimate Summary
				Me.SubReport1.Visible = False
				Me.SubReport2.Visible = False

				Me.lblEstimateTotal.Visible = False
				Me.txtEstimateTotal.Visible = False
				Me.txtOneLineDescription.Visible = True
				Me.txtOneLineAmount.Visible = True
				Me.txtOneLineDescription.Text = msEstimateDescription
				Me.txtOneLineAmount.Value = mdEstimateTotal
				Dim arE As System.Data.DataView
				' lExpCount stays 0 when GetExpenses returns Nothing. The conditions below then
				' treat that estimate as having no expenses.
				Dim lExpCount As Long = 0
				arE = GetExpenses()
				If arE IsNot Nothing Then
					lExpCount = arE.Count
				End If

				' Only add expenses if breaking out expense
				Dim oSubrptSE As rptEstimateExpenses
				Dim oSubrptSEM As rptEstimateExpensesMult

				oSubrptSE = New rptEstimateExpenses
				oSubrptSEM = New rptEstimateExpensesMult
				oSubrptSE.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubrptSEM.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats

				'TT# 2364 - Check the Expense Dataset for Option#1- 'Include Expenses (do not break out)-Display the 'Expenses' label only
				'Also Sometimes, when protyping, the estimate has no expenses, display the expense label which should break out and the user specified
				' mumber of expense groups
				If ((miEstBreakoutExpenses = 0 And miNumExpenses > 1) Or (miEstBreakoutExpenses = 1 And lExpCount = 0 And miNumExpenses > 1)) Then
					' For example, breakout 1 with no expense rows and miNumExpenses 3 takes this
					' branch. It sets no DataSource: miShowExpenseLabelsOnly = 1 asks the
					' multi-set report for labels only, and the one-line amount is hidden in its
					' place.
					oSubrptSEM.miHeaderBorderStyle = miHeaderBorderStyle
					oSubrptSEM.miNumExpenses = miNumExpenses
					oSubrptSEM.miExpenseOption = miExpenseOption
					oSubrptSEM.msExpenseLabel = msExpenseLabel
					oSubrptSEM.miShowExpenseLabelsOnly = 1
					Me.SubReport2.Visible = True
					Me.SubReport2.Report = oSubrptSEM
					' SubReport2 is placed 0.1 report units below the description line so the
					' expense section starts just under it.
					Me.SubReport2.Top = Me.txtOneLineDescription.Top + Me.txtOneLineDescription.Height + 0.1
					' The top borders on the six total boxes are removed in the label-only layout.
					Me.txtEstimateTotal1.Border.TopStyle = BorderLineStyle.None
					Me.txtEstimateTotal2.Border.TopStyle = BorderLineStyle.None
					Me.txtEstimateTotal3.Border.TopStyle = BorderLineStyle.None
					Me.txtEstimateTotal4.Border.TopStyle = BorderLineStyle.None
					Me.txtEstimateTotal5.Border.TopStyle = BorderLineStyle.None
					Me.txtEstimateTotal6.Border.TopStyle = BorderLineStyle.None
					Me.txtOneLineAmount.Visible = False
				End If

				' This condition excludes both arms of the previous If. At most one of the two
				' expense layouts is set up per pass.
				If miEstBreakoutExpenses = 1 And lExpCount > 0 Then
					Me.SubReport2.Visible = True
					' The one-line amount switches to the labor total, because expenses are
					' itemised below and the overall total label becomes visible.
					Me.txtOneLineAmount.Value = mdEstimateTotalLabor
					Me.lblEstimateTotal.Visible = True
					If miNumExpenses = 1 Then
						' Only the single-set layout shows txtEstimateTotal. In the multi-set
						' branch it stays hidden from the start of this case.
						Me.txtEstimateTotal.Visible = True

						oSubrptSE.DataSource = arE
						oSubrptSE.GroupHeader1.Visible = True
						oSubrptSE.lblHours.Visible = False
						oSubrptSE.lblRate.Visible = False
						oSubrptSE.lblTotal.Visible = False
						oSubrptSE.lblExpense.Visible = True

						oSubrptSE.mbShowExpRate = DBBool(miEstShowExpRate)
						oSubrptSE.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
						oSubrptSE.miHeaderBorderStyle = miHeaderBorderStyle
						Me.SubReport2.Report = oSubrptSE
						Me.SubReport2.Top = Me.txtOneLineDescription.Top + Me.txtOneLineDescription.Height + 0.1
					Else
						oSubrptSEM.DataSource = arE
						oSubrptSEM.miHeaderBorderStyle = miHeaderBorderStyle
						oSubrptSEM.miNumExpenses = miNumExpenses
						oSubrptSEM.miExpenseOption = miExpenseOption
						oSubrptSEM.msExpenseLabel = msExpenseLabel
						Me.SubReport2.Report = oSubrptSEM
						Me.SubReport2.Top = Me.txtOneLineDescription.Top + Me.txtOneLineDescription.Height + 0.1
					End If
				End If

			Case 6 'Projects
				Dim ar1 As System.Data.DataView
				Dim oSubrptProjects As rptEstimateProjects
				Dim oSubExp As rptEstimateExpenses

				' Once the view has been fetched, the entity and key filter is applied before the
				' null check below. When the view is Nothing, no filter is applied.
				ar1 = GetProjects()
				'DAE-171 do not include instances where the project is attached to a matter or another estimate and belongs to a different project template
				If ar1 IsNot Nothing Then ar1.RowFilter = "(Entity='tProject' OR Entity='tEstimate') AND ISNULL(ProjectEstimateKey, 0) <> 0"
				oSubrptProjects = New rptEstimateProjects
				oSubExp = New rptEstimateExpenses
				oSubrptProjects.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats

				If ar1 Is Nothing Then
					Me.SubReport1.Visible = False
				Else
					If ar1.Count = 0 Then
						Me.SubReport1.Visible = False
					Else
						Me.SubReport1.Visible = True
						oSubrptProjects.DataSource = ar1
						oSubrptProjects.mbBreakoutExpenses = DBBool(miEstBreakoutExpenses)
						Me.SubReport1.Report = oSubrptProjects
					End If
				End If

				' Projects mode only ever uses the single-set expense report. Its zero filter
				' tests ApprovedBillableCost whatever miNumExpenses is.
				If miEstBreakoutExpenses = 1 Then

					Dim oExpAr As System.Data.DataView
					oExpAr = GetExpenses()
					If oExpAr Is Nothing Then
						Me.SubReport2.Visible = False
					Else
						If miEstShowZeroAmounts = 0 Then
							oExpAr.RowFilter = " ApprovedBillableCost <> 0 "
						End If
						If oExpAr.Count = 0 Then
							Me.SubReport2.Visible = False
						Else
							Me.SubReport2.Visible = True
							oSubExp.DataSource = oExpAr
							oSubExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
							oSubExp.mbShowExpRate = DBBool(miEstShowExpRate)
							oSubExp.miHeaderBorderStyle = miHeaderBorderStyle
							Me.SubReport2.Report = oSubExp
						End If
					End If

				Else
					Me.SubReport2.Visible = False
				End If


			Case 7 'Segments
				Dim ar1 As System.Data.DataView
				Dim oSubrptSegments As rptEstimateSegments
				Dim oSubExp As rptEstimateExpenses

				ar1 = GetSegments()
				' The LaborGross filter applies only when zero amounts are hidden and expenses are
				' broken out. In every other combination all segment rows are kept.
				If miEstShowZeroAmounts = 0 Then
					If miEstBreakoutExpenses = 1 Then
						If ar1 IsNot Nothing Then ar1.RowFilter = " LaborGross <> 0 "
					End If
				End If

				oSubrptSegments = New rptEstimateSegments
				oSubExp = New rptEstimateExpenses
				oSubrptSegments.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				oSubExp.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats

				If ar1 Is Nothing Then
					Me.SubReport1.Visible = False
				Else
					If ar1.Count = 0 Then
						Me.SubReport1.Visible = False
					Else
						Me.SubReport1.Visible = True
						oSubrptSegments.DataSource = ar1
						oSubrptSegments.mbBreakoutExpenses = DBBool(miEstBreakoutExpenses)
						Me.SubReport1.Report = oSubrptSegments
					End If
				End If

				' Same single-set expense handling as projects mode. Without breakout, SubReport2
				' is hidden.
				If miEstBreakoutExpenses = 1 Then

					Dim oExpAr As System.Data.DataView
					oExpAr = GetExpenses()
					If oExpAr Is Nothing Then
						Me.SubReport2.Visible = False
					Else
						If miEstShowZeroAmounts = 0 Then
							oExpAr.RowFilter = " ApprovedBillableCost <> 0 "
						End If
						If oExpAr.Count = 0 Then
							Me.SubReport2.Visible = False
						Else
							Me.SubReport2.Visible = True
							oSubExp.DataSource = oExpAr
							oSubExp.mbShowExpQuantity = DBBool(miEstShowExpQuantity)
							oSubExp.mbShowExpRate = DBBool(miEstShowExpRate)
							oSubExp.miHeaderBorderStyle = miHeaderBorderStyle
							Me.SubReport2.Report = oSubExp
						End If
					End If

				Else
					Me.SubReport2.Visible = False
				End If

			' Billing-item-items mode has no zero filter and no expense section. SubReport2 is
			' always hidden at the end.
			Case 8 'billingItemItems

				Dim ar1BII As System.Data.DataView
				Dim oSubrptBII As rptEstimateBillingItemItems

				ar1BII = GetBillingItemItems()
				oSubrptBII = New rptEstimateBillingItemItems
				oSubrptBII.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
				If ar1BII Is Nothing Then
					Me.SubReport1.Visible = False
				Else
					If ar1BII.Count = 0 Then
						Me.SubReport1.Visible = False
					Else
						Me.SubReport1.Visible = True
						oSubrptBII.DataSource = ar1BII
						oSubrptBII.mbShowQuantity = DBBool(miEstShowQuantity)
						oSubrptBII.mbShowRate = DBBool(miEstShowRate)
						' The compare-to-original option is passed on only in this mode.
						oSubrptBII.mbCompareToOriginal = DBBool(miCompareToOriginal)
						oSubrptBII.miHeaderBorderStyle = miHeaderBorderStyle
						Me.SubReport1.Report = oSubrptBII
					End If
				End If

				Me.SubReport2.Visible = False

		End Select

	End Sub

#End Region

End Class
End Namespace
