' Builds a profit-and-loss report as a tree of GLAccountNode rows, fills it one column at a time
' with transaction amounts, then rolls up totals and percentages and prunes rows for display. The
' constructor picks one of three fixed layouts, and only the corporate layout is filled with
' general-ledger accounts from the database, each hung under a layout node by its group. Callers
' pass amounts through SetColumnData once per column; for the corporate layout it then recomputes
' section totals, derived lines such as gross profit and net income, and percentages of revenue.
' All figures live on the nodes under string keys such as "amount2", "parentTotal2" or
' "categoryPct2", so the fill, total, percentage and hide steps talk to each other only through
' those keys. HideGLAccountNodes copies rolled-up parent figures onto parent rows, drops zero,
' inactive or empty rows, and collapses sections left holding only a total line.
Imports com.TheSilentGroup.Fluorine

Namespace Reports
	Public Class GLProfitAndLoss
		Inherits ASObject

		Dim u As New Utilities
		''' <summary>
		''' Data-access object kept as a field and reused by every query, which is why
		''' getGLAccountsList resets its parameters before adding new ones.
		''' </summary>
		Dim d As New DAL
		''' <summary>
		''' Holds the account list from the most recent getGLAccountsList call; each call overwrites
		''' it.
		''' </summary>
		Dim dt As DataTable
		Dim companyKey As Long
		Dim useCashBasisAccountType As Boolean
		Dim showGLAccountNumber As Boolean
		Dim useMultiCurrency As Boolean
		''' <summary>
		''' Root rows of the report tree. Lookups, fills, totals and pruning all start from this
		''' array, and HideGLAccountNodes replaces it with a shorter copy.
		''' </summary>
		Dim _glAccounts() As GLAccountNode
		Dim _glAccountsLoaded As Boolean = False
		Dim _type As ProfitAndLossType
		''' <summary>
		''' Selects the layout the constructor builds; only CORPORATE gets database accounts and
		''' derived totals in SetColumnData.
		''' </summary>
		Enum ProfitAndLossType
			CORPORATE = 0
			CLIENT = 1
			PROJECT = 2
		End Enum
		''' <summary>
		''' Builds the corporate layout lazily when the parameterless constructor was used, so the
		''' query then runs with companyKey 0 and every option False, the field defaults.
		''' </summary>
		Public ReadOnly Property GLAccounts As GLAccountNode()
			Get
				If _glAccountsLoaded = False Then
					_glAccounts = getCorporatePandL()
					_glAccountsLoaded = True
				End If
				Return _glAccounts
			End Get
		End Property
		Public ReadOnly Property Type As ProfitAndLossType
			Get
				Return _type
			End Get
		End Property
		''' <summary>
		''' Leaves the tree unbuilt; methods that read _glAccounts directly rather than GLAccounts
		''' find no tree until GLAccounts has been read once.
		''' </summary>
		Public Sub New()
			MyBase.New()
		End Sub
		''' <summary>
		''' Options are copied into fields before the layout is built because getCorporatePandL
		''' reads companyKey, useCashBasisAccountType, showGLAccountNumber and useMultiCurrency from
		''' the fields, not from parameters.
		''' </summary>
		Public Sub New(ByVal Type As ProfitAndLossType, ByVal companyKey As Long, ByVal useCashBasisAccountType As Boolean, ByVal showGLAccountNumber As Boolean, ByVal useMultiCurrency As Boolean)
			Me.companyKey = companyKey
			Me.useCashBasisAccountType = useCashBasisAccountType
			Me.showGLAccountNumber = showGLAccountNumber
			Me.useMultiCurrency = useMultiCurrency
			_type = Type

			Select Case _type
				Case ProfitAndLossType.CORPORATE
					_glAccounts = getCorporatePandL()
				Case ProfitAndLossType.PROJECT
					_glAccounts = getProjectPandL()
				Case ProfitAndLossType.CLIENT
					_glAccounts = getClientPandL()
			End Select
			' Setting the flag stops the GLAccounts getter from replacing a client or project tree
			' with a corporate one.
			_glAccountsLoaded = True
		End Sub
		''' <summary>
		''' Writes one report column into the tree from a table holding GLAccountKey and either
		''' Amount or Col1 to ColN. With useCustomLayout each row supplies every column up to and
		''' including column, so amount1 through amountN are all overwritten. Rows whose key matches
		''' no node are skipped.
		''' </summary>
		Public Sub SetColumnData(ByVal column As Integer, ByVal transactions As DataTable, Optional ByVal useCustomLayout As Boolean = False, Optional ByVal sumSubtotals As Boolean = False)
			Dim node As GLAccountNode
			Dim glAccountKey As Long
			For Each row As DataRow In transactions.Rows
				glAccountKey = row.Item("GLAccountKey")
				' Depth-first search of the whole tree; if two nodes share a key, the first in
				' pre-order gets the amount.
				node = getGLAccountNode("glAccountKey", glAccountKey)
				If Not node Is Nothing Then
					If useCustomLayout Then
						For i = 1 To column
							node("amount" & i.ToString) = u.OverrideNull(row.Item("Col" & i.ToString), 0.0, 2)
						Next
					Else
						node("amount" & column.ToString) = u.OverrideNull(row.Item("Amount"), 0.0, 2)
					End If
					' Keys -1 and -2 belong to the currency revaluation rows that
					' getCorporatePandL adds under multi-currency, so negative keys open the
					' currency drill-down.
					If node.GLAccountKey < 0 Then
						node.DrillDownAID = "reports.scrFinancialCurrencyDD"
					Else
						node.DrillDownAID = "common.scrFinancialGLDD"
					End If
				End If

				'Set Pct's here
				If _type <> ProfitAndLossType.CORPORATE Then Continue For
				' The child indexes follow the corporate layout: root 0 child 0 is the gross
				' income section holding Revenues (group 1) and Cost of Sales (group 2), root 0
				' child 1 is Expenses (group 3), and root 1 holds Other Income (4) and Other
				' Expenses (5). Totals are recomputed after every row, so when the loop ends they
				' cover the whole table.
				Dim incomeRevenueTotal As Double = setGLAccountNodeTotals(GLAccounts(0).children(0).children(0), column)
				Dim incomeCostOfSalesTotal As Double = setGLAccountNodeTotals(GLAccounts(0).children(0).children(1), column)
				Dim grossProfitTotal As Double = incomeRevenueTotal - incomeCostOfSalesTotal
				' Despite its name this is the Expenses section total, which the next line
				' subtracts from gross profit.
				Dim netOrdinaryIncomeTotal As Double = setGLAccountNodeTotals(GLAccounts(0).children(1), column)
				Dim ordinaryNetIncomeTotal As Double = grossProfitTotal - netOrdinaryIncomeTotal
				Dim otherIncomeTotal As Double = setGLAccountNodeTotals(GLAccounts(1).children(0), column)
				Dim otherExpenseTotal As Double = setGLAccountNodeTotals(GLAccounts(1).children(1), column)
				Dim netOtherIncome As Double = otherIncomeTotal - otherExpenseTotal
				' Example: revenue 1000 and cost of sales 400 give gross profit 600; expenses of
				' 250 leave ordinary net income 350; other income 30 less other expense 10 gives
				' 20; net income is 370.
				Dim netIncome As Double = ordinaryNetIncomeTotal + netOtherIncome

				' Derived figures go to nodes found by ID: GrossProfit, NetOrdinaryIncome,
				' NetOtherIncome and NetIncome receive the column amount, while the Header IDs are
				' section categories whose categoryTotal feeds their categoryPct.
				setGLAccountNodeValue("id", "GrossProfit", "amount" & column.ToString, grossProfitTotal)
				setGLAccountNodeValue("id", "GrossProfitHeader", "categoryTotal" & column.ToString, grossProfitTotal)
				setGLAccountNodeValue("id", "NetOrdinaryIncome", "amount" & column.ToString, ordinaryNetIncomeTotal)
				setGLAccountNodeValue("id", "NetOrdinaryIncomeHeader", "categoryTotal" & column.ToString, ordinaryNetIncomeTotal)
				setGLAccountNodeValue("id", "NetOtherIncome", "amount" & column.ToString, netOtherIncome)
				setGLAccountNodeValue("id", "NetOtherIncomeHeader", "categoryTotal" & column.ToString, netOtherIncome)
				setGLAccountNodeValue("id", "NetIncome", "amount" & column.ToString, netIncome)

				' Every percentage in the column is taken against revenue, so with revenue 1000
				' the gross profit row of 600 shows 60.
				setGLAccountPercentages(incomeRevenueTotal, column, sumSubtotals)
			Next
		End Sub
		''' <summary>
		''' The first pass honours reverseTransactions; when budgetYTD is set, a second pass runs
		''' with reversal off and the last flag True. Works on _glAccounts directly, so the tree
		''' must already exist.
		''' </summary>
		Public Sub CalculateDifference(ByVal reverseTransactions As Boolean, ByVal hideSubtotals As Boolean, ByVal sumSubtotals As Boolean, ByVal budgetYTD As Boolean)
			For Each GLAccount As GLAccountNode In _glAccounts
				GLAccount.CalcDiff(reverseTransactions, hideSubtotals, sumSubtotals, False)
				If budgetYTD Then GLAccount.CalcDiff(False, hideSubtotals, sumSubtotals, True)
			Next
		End Sub
		''' <summary>
		''' Builds the fixed seven-root client layout. It reads no accounts and gives no node a
		''' Group, and several total rows have no ID, so setGLAccountNodeValue cannot reach them.
		''' </summary>
		Private Function getClientPandL() As GLAccountNode()
			Dim GLAccounts(6) As GLAccountNode
			Dim GLAccount As New GLAccountNode
			Dim Child As GLAccountNode
			Dim SubChild As GLAccountNode

			With GLAccount
				.Label = "Revenue"
				.ID = "Revenue"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Total Revenue"
				.ID = "TotalRevenue"
				.Total = True
				.Bold = True
			End With
			GLAccounts(0) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Cost fo Goods Sold"
				.ID = "COGS"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Direct"
				.ID = "DirectCOGS"
				.Category = True
				.Bold = True
				SubChild = .AddChild
			End With
			With SubChild
				.Label = "Total Direct"
				.ID = "TotalDirectCOGS"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Allocated"
				.ID = "AllocatedCOGS"
				.Bold = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Total Cost of Goods Sold"
				.Bold = True
				.Total = True
			End With
			GLAccounts(1) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Agency Gross Income"
				.ID = "VALLELOR"
				.Bold = True
			End With
			GLAccounts(2) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Inside Costs"
				.ID = "InsideCosts"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Outside Other Expenses"
				.ID = "DirectInsideCosts"
				.Category = True
				.Bold = True
				SubChild = .AddChild
			End With
			With SubChild
				.Label = "Total Outside Other Expenses"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Allocated Inside Costs"
				.ID = "AllocatedInsideCosts"
				.Bold = True
				.Category = True
				SubChild = .AddChild
			End With
			With SubChild
				.Label = "Inside Labor Cost"
				.ID = "AllocatedInsideLabor"
				.Bold = True
				.Category = True
				Dim subItem As GLAccountNode = SubChild.AddChild
				With subItem
					.Label = "Total Inside Labor Cost"
					.Bold = True
					.Total = True
				End With
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Inside Misc Cost"
				.ID = "AllocatedInsideExpense"
				.Category = True
				.Bold = True
				Dim subItem As GLAccountNode = SubChild.AddChild
				With subItem
					.Label = "Total Inside Expense"
					.Bold = True
					.Total = True
				End With
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Overhead Allocation"
				.ID = "InsideCostAllocation"
				.Bold = True
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Total Allocated Inside Costs"
				.ID = "TotalAllocatedInsideCosts"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Total Inside Costs"
				.Bold = True
				.Total = True
			End With
			GLAccounts(3) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Other Income & Expense"
				.ID = "OtherIncomeExpense"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Other Income"
				.ID = "OtherIncome"
				.Bold = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Other Expense"
				.ID = "OtherExpense"
				.Bold = True
				.Category = True
				SubChild = .AddChild
			End With
			With SubChild
				.Label = "Direct"
				.ID = "OtherExpenseDirect"
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Allocated"
				.ID = "OtherExpenseAllocated"
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Total Other Expense"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Net Other Income"
				.ID = "NetOtherIncome"
				.Bold = True
			End With
			GLAccounts(4) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Net Profit"
				.ID = "ProfitOrLoss"
				.Bold = True
			End With
			GLAccounts(5) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Labor Hours"
				.ID = "TotalHours"
				.Bold = True
				' Among the layouts shown, only this labor hours row sets RemoveIfZero.
				.RemoveIfZero = True
			End With
			GLAccounts(6) = GLAccount

			Return GLAccounts
		End Function
		''' <summary>
		''' Builds the corporate layout and then fills it with the company's accounts. The sections
		''' that take accounts carry Group 1 to 5, and each already has its Total child before any
		''' account is added.
		''' </summary>
		Private Function getCorporatePandL() As GLAccountNode()
			Dim GLAccounts(2) As GLAccountNode
			Dim GLAccount As New GLAccountNode
			Dim Child As GLAccountNode
			Dim newNode As GLAccountNode

			With GLAccount
				.Label = "Ordinary Income/Expense"
				.ID = "NetOrdinaryIncomeHeader"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Agency Gross Income"
				.ID = "GrossProfitHeader"
				.Bold = True
				.Category = True
				Dim subChild As GLAccountNode = .AddChild
				With subChild
					.Label = "Revenues"
					.Bold = True
					.Total = True
					' Revenues and Cost of Sales are flagged Total rather than Category, so
					' HideGLAccountNodes never removes them and isEmptyNode never treats them as
					' empty; SetColumnData totals them by position instead.
					.Group = 1
					Dim subItem As GLAccountNode = .AddChild
					With subItem
						.Label = "Total Revenues"
						.Bold = True
						.Total = True
					End With
				End With
				subChild = Child.AddChild
				With subChild
					.Label = "Cost of Sales"
					.Bold = True
					.Total = True
					.Group = 2
					Dim subItem As GLAccountNode = .AddChild
					With subItem
						.Label = "Total Cost of Sales"
						.Bold = True
						.Total = True
					End With
				End With
				subChild = Child.AddChild
				With subChild
					.Label = "Total Agency Gross Income"
					.ID = "GrossProfit"
					.Bold = True
					.Total = True
				End With
			End With
			With GLAccount
				Child = .AddChild
			End With
			With Child
				.Label = "Expenses"
				.Bold = True
				.Category = True
				.Group = 3
				Dim subChild As GLAccountNode = .AddChild
				With subChild
					.Label = "Total Expenses"
					.Bold = True
					.Total = True
				End With
			End With
			With GLAccount
				Child = .AddChild
			End With
			With Child
				.Label = "Net Ordinary Income"
				.ID = "NetOrdinaryIncome"
				.Bold = True
				.Total = True
			End With

			GLAccounts(0) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Other Income/Expense"
				.ID = "NetOtherIncomeHeader"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Other Income"
				.Bold = True
				.Category = True
				.Group = 4
				Dim subChild As GLAccountNode = .AddChild
				With subChild
					.Label = "Total Other Income"
					.Bold = True
					.Total = True
				End With
			End With
			With GLAccount
				Child = .AddChild
			End With
			With Child
				.Label = "Other Expenses"
				.Bold = True
				.Category = True
				.Group = 5
				Dim subChild As GLAccountNode = .AddChild
				With subChild
					.Label = "Total Other Expenses"
					.Bold = True
					.Total = True
				End With
			End With
			With GLAccount
				Child = .AddChild
			End With
			With Child
				.Label = "Net Other Income"
				.ID = "NetOtherIncome"
				.Total = True
				.Bold = True
			End With

			GLAccounts(1) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Net Income"
				.ID = "NetIncome"
				.Bold = True
			End With

			GLAccounts(2) = GLAccount

			' Rows are attached in the order the procedure returns them. A sub-account goes under
			' its parent only if that parent was added earlier under the same group node;
			' otherwise the row is dropped.
			Dim parentGLAccountNode As GLAccountNode

			For Each ROW As DataRow In getGLAccountsList(companyKey, useCashBasisAccountType).Rows
				Child = New GLAccountNode
				Dim group As Integer = u.OverrideNull(ROW.Item("MinorGroup"), 0L)
				Dim parentAccountKey As Long = u.OverrideNull(ROW.Item("ParentAccountKey"), 0L)
				' Each account hangs under the layout node whose Group matches its MinorGroup.
				' Rows with no matching group, or with none (0), are skipped.
				Child = If(group <> 0, getGLAccountNode(GLAccounts, "group", group), Nothing)
				If Not Child Is Nothing Then
					newNode = New GLAccountNode
					newNode.GLAccountKey = u.OverrideNull(ROW.Item("GLAccountKey"), 0L)
					' With showGLAccountNumber the label is number then name, for example "4000 -
					' Sales"; otherwise it is the name alone.
					If showGLAccountNumber Then
						newNode.Label = u.OverrideNull(ROW.Item("AccountNumber")) & " - " & u.OverrideNull(ROW.Item("AccountName"))
					Else
						newNode.Label = u.OverrideNull(ROW.Item("AccountName"))
					End If
					newNode.Active = u.OverrideNull(ROW.Item("Active"), False)
					If parentAccountKey > 0 Then
						parentGLAccountNode = getGLAccountNode(Child, "glAccountKey", parentAccountKey)
						If Not parentGLAccountNode Is Nothing Then
							' The found account becomes a bold Parent row. From then on
							' setGLAccountNodeTotals stores the sum of its children in
							' parentTotal, and HideGLAccountNodes shows that sum on the row.
							parentGLAccountNode.Parent = True
							parentGLAccountNode.Bold = True
							parentGLAccountNode.AddChild(newNode)
						End If
					Else
						Child.AddChild(newNode)
					End If
				End If
			Next
			' Two extra rows with keys -1 and -2 go under Other Income (group 4). They are marked
			' active, so HideGLAccountNodes removes them only when HideZero is set and all their
			' amounts are zero.
			If useMultiCurrency Then
				Child = getGLAccountNode(GLAccounts, "group", 4)
				If Not Child Is Nothing Then
					newNode = New GLAccountNode
					With newNode
						.GLAccountKey = -1
						.Label = "Gains/Losses from Bank Revaluations"
						.Active = True
					End With
					Child.AddChild(newNode)
					newNode = New GLAccountNode
					With newNode
						.GLAccountKey = -2
						.Label = "Unrealized Gains/Losses"
						.Active = True
					End With
					Child.AddChild(newNode)
				End If
			End If
			Return GLAccounts
		End Function
		''' <summary>
		''' Builds the fixed eight-root project layout. It reads no accounts, and DirectCOGS is the
		''' only node given a Group.
		''' </summary>
		Private Function getProjectPandL() As GLAccountNode()
			Dim GLAccounts(7) As GLAccountNode
			Dim GLAccount As New GLAccountNode
			Dim Child As GLAccountNode
			Dim SubChild As GLAccountNode

			With GLAccount
				.Label = "Revenue"
				.ID = "Revenue"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Total Revenue"
				.ID = "TotalRevenue"
				.Bold = True
				.Total = True
			End With
			GLAccounts(0) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Cost Of Goods Sold"
				.ID = "COGS"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Direct"
				.ID = "DirectCOGS"
				.Bold = True
				.Category = True
				.Group = 1
				SubChild = .AddChild
			End With
			With SubChild
				.Label = "Total Direct"
				.ID = "TotalDirectCOGS"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Allocated"
				.ID = "AllocatedCOGS"
				.Bold = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Total Costs of Goods Sold"
				.ID = "TotalCOGS"
				.Bold = True
				.Total = True
			End With
			GLAccounts(1) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Agency Gross Income"
				.ID = "VALLELOR"
				.Bold = True
			End With
			GLAccounts(2) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Inside Costs"
				.ID = "InsideCosts"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Outside Other Expenses"
				.ID = "DirectInsideCosts"
				.Bold = True
				.Category = True
				SubChild = .AddChild
			End With
			With SubChild
				.Label = "Total Outside Other Expenses"
				.ID = "TotalOutsideOtherExpenses"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Allocated Inside Costs"
				.ID = "AllocatedInsideCosts"
				.Bold = True
				.Category = True
				SubChild = .AddChild
			End With
			With SubChild
				.Label = "Inside Labor Cost"
				.ID = "AllocatedInsideLabor"
				.Bold = True
				.Category = True
				Dim subItem As GLAccountNode = SubChild.AddChild
				With subItem
					.Label = "Total Inside Labor Cost"
					.ID = "TotalInsideLaborCost"
					.Bold = True
					.Total = True
				End With
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Inside Misc Cost"
				.ID = "AllocatedInsideExpense"
				.Bold = True
				.Category = True
				Dim subItem As GLAccountNode = SubChild.AddChild
				With subItem
					.Label = "Total Inside Expense"
					.ID = "TotalInsideExpense"
					.Bold = True
					.Total = True
				End With
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Overhead Allocation"
				.ID = "InsideCostAllocation"
				.Bold = True
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Total Allocated Inside Costs"
				.ID = "TotalAllocatedInsideCosts"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Total Inside Costs"
				.ID = "TotalInsideCosts"
				.Bold = True
				.Total = True
			End With
			GLAccounts(3) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Other Income & Expense"
				.ID = "OtherIncomeExpense"
				.Bold = True
				.Category = True
				Child = .AddChild
			End With
			With Child
				.Label = "Other Income"
				.ID = "OtherIncome"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Other Expense"
				.ID = "OtherExpense"
				.Bold = True
				.Total = True
				SubChild = .AddChild
			End With
			With SubChild
				.Label = "Direct"
				.ID = "OtherExpenseDirect"
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Allocated"
				.ID = "OtherExpenseAllocated"
			End With
			SubChild = Child.AddChild
			With SubChild
				.Label = "Total Other Expense"
				.ID = "TotalOtherExpense"
				.Bold = True
				.Total = True
			End With
			Child = GLAccount.AddChild
			With Child
				.Label = "Net Other Income"
				.ID = "NetOtherIncome"
				.Bold = True
				.Total = True
			End With
			GLAccounts(4) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Net Profit"
				.ID = "ProfitOrLoss"
				.Bold = True
			End With
			GLAccounts(5) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Labor Hours"
				.ID = "TotalHours"
				.Bold = True
			End With

			GLAccounts(6) = GLAccount

			GLAccount = New GLAccountNode
			With GLAccount
				.Label = "Average Hourly Cost"
				.ID = "AverageHourlyRate"
				.Bold = True
			End With

			GLAccounts(7) = GLAccount

			Return GLAccounts
		End Function
		''' <summary>
		''' Runs sptGLAccountGetPLList with the company key and the cash-basis flag. The shared
		''' DAL's parameters are reset first so values from an earlier query are not sent again.
		''' </summary>
		Public Function getGLAccountsList(ByVal companyKey As Long, ByVal useCashBasisAccountType As Boolean) As DataTable
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@UseCashBasisAccountType", useCashBasisAccountType, 0, 0)
			dt = d.ExecuteDataTable("sptGLAccountGetPLList")
			Return dt
		End Function
		''' <summary>
		''' Searches the current root array; returns Nothing when no node's Entity value equals
		''' Value.
		''' </summary>
		Public Function getGLAccountNode(ByVal Entity As String, ByVal Value As Object) As GLAccountNode
			Return getGLAccountNode(_glAccounts, Entity, Value)
		End Function
		''' <summary>
		''' Pre-order, depth-first: each node is tested before its children and the first match
		''' wins. Entity is a key into the node's indexer, so the same search serves IDs, groups and
		''' account keys, and the comparison is late-bound on Object values.
		''' </summary>
		Private Function getGLAccountNode(ByRef GLAccounts() As GLAccountNode, ByVal Entity As String, ByVal Value As Object) As GLAccountNode
			Dim node As GLAccountNode
			For Each GLAccount As GLAccountNode In GLAccounts
				If GLAccount(Entity) = Value Then Return GLAccount
				If GLAccount.children.Length > 0 Then
					node = getGLAccountNode(GLAccount.children, Entity, Value)
					If Not node Is Nothing Then Return node
				End If
			Next
			Return Nothing
		End Function
		''' <summary>
		''' The same search rooted at one node; getCorporatePandL uses it to look for a parent
		''' account only inside its own group section.
		''' </summary>
		Private Function getGLAccountNode(ByVal node As GLAccountNode, ByVal Entity As String, ByVal Value As Object) As GLAccountNode
			If node(Entity) = Value Then
				Return node
			Else
				If node.children.Length > 0 Then
					Dim subNode As GLAccountNode = getGLAccountNode(node.children, Entity, Value)
					If Not subNode Is Nothing Then Return subNode
				End If
			End If
			Return Nothing
		End Function
		''' <summary>
		''' Prunes in two stages: each root's subtree is pruned, then roots whose category section
		''' has emptied are marked "remove" and dropped. A root with ID NetIncome is never marked.
		''' The ArrayList is copied before pruning but holds the same node objects, so the marks set
		''' in the loop are seen when it is scanned.
		''' </summary>
		Public Sub HideGLAccountNodes(ByVal ColumnCount As Integer, ByVal HideSub As Boolean, ByVal HideZero As Boolean)
			Dim List As New ArrayList(_glAccounts)
			Dim i As Integer = 0
			Dim NodeToRemove As GLAccountNode
			For Each GLAccount In GLAccounts
				HideGLAccountNodes(GLAccount, ColumnCount, HideSub, HideZero)
				If isEmptyNode(GLAccount) And GLAccount.ID <> "NetIncome" Then
					GLAccount("remove") = True
				End If
			Next
			' After each removal the scan starts again at 0, and it ends once a full pass finds no
			' marked node.
			Do While i < List.Count
				NodeToRemove = CType(List.Item(i), GLAccountNode)
				If NodeToRemove("remove") Then
					List.Remove(NodeToRemove)
					i = 0
				Else
					i += 1
				End If
			Loop
			_glAccounts = List.ToArray(GetType(GLAccountNode))
		End Sub
		''' <summary>
		''' Prunes one node's children. Category and Total rows are never removed here, only account
		''' rows, and every child that stays is pruned recursively.
		''' </summary>
		Private Sub HideGLAccountNodes(ByRef GLAccount As GLAccountNode, ByVal ColumnCount As Integer, ByVal HideSub As Boolean, ByVal HideZero As Boolean)
			Dim child As GLAccountNode
			Dim Remove As Boolean
			Dim r_val As Boolean
			Dim i As Integer = 0
			Do While i < GLAccount.children.Length
				child = GLAccount.children(i)
				Remove = False
				If child.Category = False Then
					If child.Total = False Then
						' A parent row's diff, amount and pct for each column are replaced by the
						' rolled-up parentDiff, parentTotal and parentPct, so the row shows the
						' sum of its sub-accounts.
						If child.Parent Then
							For ii = 1 To ColumnCount
								child("diff") = u.OverrideBlank(child("parentDiff"))
								child("amount" & ii.ToString) = u.OverrideBlank(child("parentTotal" & ii.ToString))
								child("pct" & ii.ToString) = u.OverrideBlank(child("parentPct" & ii.ToString))
							Next
							' HideSub turns the parent into a single plain row that still shows
							' its rolled-up figures.
							If HideSub Then
								child.RemoveAllChildren()
								child.Bold = False
							End If
							' With HideZero a parent is removed only when none of its children was
							' non-zero (hasAmounts is unset) and every column's parentTotal is
							' zero. Without HideZero only an inactive parent with all-zero totals
							' is removed.
							If HideZero Then
								r_val = True
								For ii = 1 To ColumnCount
									If child("hasAmounts") Then
										r_val = False
										Exit For
									End If
									If u.OverrideBlank(child("parentTotal" & ii.ToString)) <> 0 Then
										r_val = False
										Exit For
									End If
								Next
								If r_val Then
									GLAccount.RemoveChild(child)
									Remove = True
								End If
							Else
								If child.Active = False Then
									r_val = True
									For ii = 1 To ColumnCount
										If u.OverrideBlank(child("parentTotal" & ii.ToString), 0.0, "", 2) <> 0.0 Then
											r_val = False
											Exit For
										End If
									Next
									If r_val Then
										GLAccount.RemoveChild(child)
										Remove = True
									End If
								End If
							End If
						Else
							' Leaf accounts: with HideZero any row that is zero in every column is
							' removed; otherwise only an inactive all-zero row is removed. With
							' two columns, amounts 0 and 0 remove the row, while 0 and 15 keep it.
							If HideZero Then
								r_val = True
								For ii = 1 To ColumnCount
									If u.OverrideBlank(child("amount" & ii.ToString), 0.0, "", 2) <> 0.0 Then
										r_val = False
										Exit For
									End If
								Next
								If r_val Then
									GLAccount.RemoveChild(child)
									Remove = True
								End If
							Else
								If child.Active = False Then
									r_val = True
									For ii = 1 To ColumnCount
										If u.OverrideBlank(child("amount" & ii.ToString), 0.0, "", 2) <> 0.0 Then
											r_val = False
											Exit For
										End If
									Next
									If r_val Then
										GLAccount.RemoveChild(child)
										Remove = True
									End If
								End If
							End If
						End If
					End If
				End If
				' RemoveChild changes the children array, so the index goes back to 0 instead of
				' moving past a shifted sibling.
				If Remove Then
					i = 0
				Else
					HideGLAccountNodes(child, ColumnCount, HideSub, HideZero)
					i += 1
				End If
			Loop
			' A section left with only its total line is collapsed: its unsuffixed categoryTotal
			' and categoryPct become its own amount and pct, and the total line is removed.
			If GLAccount.children.Length = 1 Then
				If GLAccount.children(0)("total") Then
					GLAccount("amount") = u.OverrideBlank(GLAccount("categoryTotal"), 0.0, "", 2)
					GLAccount("pct") = u.OverrideBlank(GLAccount("categoryPct"), 0.0, "", 2)
					GLAccount.RemoveAllChildren()
				End If
			End If
		End Sub
		''' <summary>
		''' Blanks this column's amount on every Parent row at any depth. The private overload below
		''' repeats the same rule for each child array.
		''' </summary>
		Public Sub ClearParentAmounts(ByVal Column As Integer)
			For Each GLAccount In _glAccounts
				If GLAccount.Parent Then
					GLAccount("amount" & Column.ToString) = Nothing
				End If
				If GLAccount.children.Length > 0 Then
					ClearParentAmounts(GLAccount.children, Column)
				End If
			Next
		End Sub
		Private Sub ClearParentAmounts(ByRef GLAccounts() As GLAccountNode, ByVal Column As Integer)
			For Each GLAccount In GLAccounts
				If GLAccount.Parent Then
					GLAccount("amount" & Column.ToString) = Nothing
				End If
				If GLAccount.children.Length > 0 Then
					ClearParentAmounts(GLAccount.children, Column)
				End If
			Next
		End Sub
		''' <summary>
		''' Answers whether a section has anything to show, and prunes empty sub-sections on the
		''' way, so it changes the tree as well. Only Category nodes can be empty: one with no
		''' children left, or with a single child that is a total line. Example: an Other Income
		''' section holding only its total is removed; if Other Expenses goes as well, the header
		''' keeps only its Net Other Income total and is empty in turn.
		''' </summary>
		Private Function isEmptyNode(ByRef GLAccount As GLAccountNode) As Boolean
			Dim i As Integer = 0
			Dim child As GLAccountNode
			If GLAccount.Category Then
				Do While i < GLAccount.children.Length
					child = GLAccount.children(i)
					If isEmptyNode(child) Then
						GLAccount.RemoveChild(child)
						i = 0
					Else
						i += 1
					End If
				Loop
				If GLAccount.children.Length = 0 Then Return True
				If GLAccount.children.Length = 1 Then
					child = GLAccount.children(0)
					If child.Total Then Return True
				End If
			End If
			Return False
		End Function
		''' <summary>
		''' Fills the percentage-of-revenue keys for one column across the whole tree.
		''' </summary>
		Private Sub setGLAccountPercentages(ByVal revenue As Double, ByVal column As Integer, ByVal sumSubtotals As Boolean)
			setGLAccountPercentages(_glAccounts, revenue, column, sumSubtotals)
		End Sub
		''' <summary>
		''' Category rows turn categoryTotal into categoryPct. Parent rows turn parentTotal into
		''' parentPct, and into pct as well when sumSubtotals is set. All other rows turn amount
		''' into pct. Each value is figure / revenue * 100 through u.SafeDiv with 0.0 as its third
		''' argument; a categoryTotal of 250 on revenue 1000 gives 25.
		''' </summary>
		Private Sub setGLAccountPercentages(ByVal glAccounts() As GLAccountNode, ByVal revenue As Double, ByVal column As Integer, ByVal sumSubtotals As Boolean)
			For Each glAccount In glAccounts
				If glAccount.Category Then
					glAccount("categoryPct" & column.ToString) = u.SafeDiv(u.OverrideBlank(glAccount("categoryTotal" & column.ToString), 0.0, "", 2), revenue, 0.0) * 100
				Else
					If glAccount.Parent Then
						glAccount("parentPct" & column.ToString) = u.SafeDiv(u.OverrideBlank(glAccount("parentTotal" & column.ToString), 0.0, "", 2), revenue, 0.0) * 100
						If sumSubtotals Then
							glAccount("pct" & column.ToString) = u.SafeDiv(u.OverrideBlank(glAccount("parentTotal" & column.ToString), 0.0, "", 2), revenue, 0.0) * 100
						End If
					Else
						glAccount("pct" & column.ToString) = u.SafeDiv(u.OverrideBlank(glAccount("amount" & column.ToString), 0.0, "", 2), revenue, 0.0) * 100
					End If
				End If
				If glAccount.children.Length > 0 Then setGLAccountPercentages(glAccount.children, revenue, column, sumSubtotals)
			Next
		End Sub
		''' <summary>
		''' Sets one keyed value on the first node whose Entity matches EntityKey. If nothing
		''' matches, nothing happens, so an ID missing from the current layout is silently skipped.
		''' </summary>
		Private Sub setGLAccountNodeValue(ByVal Entity As String, ByVal EntityKey As Object, ByVal ValueKey As String, ByVal Value As Object)
			Dim glAccountNode As GLAccountNode = getGLAccountNode(Entity, EntityKey)
			If Not glAccountNode Is Nothing Then
				glAccountNode(ValueKey) = Value
			End If
		End Sub
		''' <summary>
		''' Sums a subtree for one column and writes the sums back into it. Non-total children are
		''' summed recursively. A Parent node stores its sum in parentTotal. A node that is neither
		''' a Parent nor has a Total child returns its own amount instead of its children's sum, and
		''' this is how leaf accounts feed the totals above them.
		''' </summary>
		Private Function setGLAccountNodeTotals(ByRef GLAccountNode As GLAccountNode, ByVal Column As Integer) As Double
			Dim total As Double = 0.0
			Dim subTotal As Double = 0.0
			Dim sectionTotal As Boolean = False
			If GLAccountNode.children.Length > 0 Then
				For Each childNode In GLAccountNode.children
					If childNode.Total Then
						sectionTotal = True
						' A Total child receives the running sum of the non-total siblings before
						' it, and this node's categoryTotal gets the same value. Children 100 and
						' 50 followed by the total line give 150; a total line placed ahead of
						' them gets 0.
						childNode("amount" & Column.ToString) = total
						GLAccountNode("categoryTotal" & Column.ToString) = total
					Else
						subTotal = setGLAccountNodeTotals(childNode, Column)
						' hasAmounts records that some child was non-zero, so HideGLAccountNodes
						' keeps a parent whose children of +50 and -50 cancel to a zero total.
						If subTotal <> 0 Then
							GLAccountNode("hasAmounts") = True
						End If
						total += subTotal
					End If
				Next
			End If
			If GLAccountNode.Parent Then
				GLAccountNode("parentTotal" & Column.ToString) = total
			Else
				' Leaf case: the node's own amount is read through u.OverrideBlank with 0.0 and
				' returned unchanged.
				If sectionTotal = False Then Return u.OverrideBlank(GLAccountNode("amount" & Column.ToString), 0.0, "", 2)
			End If
			Return total
		End Function
	End Class
End Namespace
