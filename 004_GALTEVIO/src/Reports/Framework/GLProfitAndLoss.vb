' Builds and fills the row tree for a general-ledger financial report. The tree is held as an
' array of root GLAccountNode objects and takes one of four shapes: a corporate profit and loss, a
' client or project profitability layout, or a balance sheet skeleton. The parameterised
' constructor runs one builder and stores the roots in _glAccounts. The corporate builder also
' reads the company's account list and records each EBITDA account's copy node in ebitdaKeyHash.
' SetColumnData then posts transaction amounts for one column and recomputes totals and
' percentages, and CalculateDifference, ClearParentAmounts and HideGLAccountNodes adjust or prune
' the tree. HideGLAccountNodes can remove roots, while SetColumnData's roll-up reads fixed root
' positions of the corporate tree, so amounts are posted before pruning.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine.ClassCode
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework.Math
Imports GALTEVIO.Reports.Framework.WJSpreadSheet.Framework
Imports GALTEVIO.Reports.Framework.WJSpreadSheet
Imports System.Text.RegularExpressions
Imports GrapeCity.ActiveReports
Imports System.Linq
Imports GALTEVIO.Reports.Framework.Reports.WJReports

Namespace Reports.Framework
''' <summary>
''' Each instance owns one report tree in _glAccounts; apart from _nextKey, all state here is per
''' instance.
''' </summary>
Public Class GLProfitAndLoss
    Inherits ASObject
    Private u As New Utilities
    ''' <summary>
    ''' Data access object whose parameter list getGLAccountsList clears before every query.
    ''' </summary>
    Private d As New DAL
    ''' <summary>
    ''' Keeps the last table returned by getGLAccountsList; the same table is also handed back to
    ''' the caller.
    ''' </summary>
    Private dt As DataTable
    ''' <summary>
    ''' Copied in by the parameterised constructor and read by getCorporatePandL while it builds the
    ''' tree: the company key and cash-basis flag select the account list, showGLAccountNumber
    ''' prefixes labels and useMultiCurrency adds two revaluation rows.
    ''' </summary>
    Private companyKey As Long
    Private useCashBasisAccountType As Boolean
    Private showGLAccountNumber As Boolean
    Private useMultiCurrency As Boolean
    ''' <summary>
    ''' Root nodes of the current tree; HideGLAccountNodes replaces this array with a shorter one
    ''' when it removes roots.
    ''' </summary>
    Private _glAccounts As GLAccountNode()
    ''' <summary>
    ''' False only after the parameterless constructor, until GLAccounts is first read.
    ''' </summary>
    Private _glAccountsLoaded As Boolean = False
    ''' <summary>
    ''' Stays CORPORATE, the enum's zero value, when the parameterless constructor is used.
    ''' </summary>
    Private _type As ProfitAndLossType

    ''' <summary>
    ''' Selects which builder the constructor runs; only CORPORATE reads account rows from the
    ''' database.
    ''' </summary>
    Enum ProfitAndLossType
        CORPORATE
        CLIENT
        PROJECT
        BALANCE_SHEET
    End Enum

    Public ReadOnly Property GLAccounts As GLAccountNode()
        Get
            ' The parameterised constructor sets the loaded flag. Otherwise the first read builds
            ' and stores a corporate tree from the current field values and sets the flag.
            If _glAccountsLoaded = False Then
                _glAccounts = getCorporatePandL()
                _glAccountsLoaded = True
            End If
            Return _glAccounts
        End Get
    End Property

    ''' <summary>
    ''' Shared by every instance in the process and counts downward, so every value handed out stays
    ''' below -1000, clear of the -1 and -2 keys given to synthetic rows in this class.
    ''' </summary>
    Private Shared _nextKey As Long = -1000

    Public Shared ReadOnly Property NextKey As Long
        Get
            ' The decrement comes before the return, so the first read yields -1001 and no caller
            ' ever sees -1000 itself.
            _nextKey -= 1
            Return _nextKey
        End Get
    End Property

    Public ReadOnly Property Type As ProfitAndLossType
        Get
            Return _type
        End Get
    End Property

    ''' <summary>
    ''' Leaves the tree unbuilt; the first read of GLAccounts builds a corporate tree from default
    ''' field values, with company key 0 and every flag False.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(
        Type As ProfitAndLossType,
        companyKey As Long,
        useCashBasisAccountType As Boolean,
        showGLAccountNumber As Boolean,
        useMultiCurrency As Boolean
    )
        ' The fields are set before the builder runs because getCorporatePandL reads them while
        ' building.
        Me.companyKey = companyKey
        Me.useCashBasisAccountType = useCashBasisAccountType
        Me.showGLAccountNumber = showGLAccountNumber
        Me.useMultiCurrency = useMultiCurrency
        _type = Type

        ' BALANCE_SHEET, CLIENT and PROJECT produce fixed trees with no account rows; only
        ' CORPORATE queries the account list.
        Select Case _type
            Case ProfitAndLossType.CORPORATE
                _glAccounts = getCorporatePandL()
            Case ProfitAndLossType.PROJECT
                _glAccounts = getProjectPandL()
            Case ProfitAndLossType.CLIENT
                _glAccounts = getClientPandL()
            Case ProfitAndLossType.BALANCE_SHEET
                _glAccounts = getBalanceSheet()
        End Select
        ' Set for every layout, so the GLAccounts property never replaces a non-corporate tree
        ' with a corporate one.
        _glAccountsLoaded = True
    End Sub

    ''' <summary>
    ''' column is the 1-based report column being filled. With useCustomLayout, each transaction row
    ''' carries Col1 to ColN and every column from 1 up to column is written from that one row.
    ''' sumSubtotals marks parent rows, and useAGIforCalc switches the percentage base from revenue
    ''' to gross income.
    ''' </summary>
    Public Sub SetColumnData(
        column As Integer,
        transactions As DataTable,
        Optional useCustomLayout As Boolean = False,
        Optional sumSubtotals As Boolean = False,
        Optional useAGIforCalc As Boolean = False
    )
        Dim glAccount As GLAccountNode
        Dim ebitdaNode As GLAccountNode
        Dim glAccountKey As Long
        Dim vallelorRevenue As Double
        Dim vallelorCostOfSales As Double
        Dim vallelorNet As Double
        Dim netOrdNetIncome As Double
        Dim netOrdNetIncomeTotal As Double
        Dim ExpensesTotal As Double
        Dim netOtherIncome1 As Double
        Dim netOtherIncome2 As Double
        Dim netOtherIncome As Double
        Dim netIncome As Double
        Dim EBITDATotal As Double
        ' Factor of 1 or -1 applied when copying an amount into an EBITDA row; reassigned for each
        ' EBITDA account.
        Dim ebitdaMultiplier As Short = 1

        Dim functions As New Functions
        Dim accountRow As DataRow
        ' Rows whose GLAccountKey matches no node are skipped. The search walks roots in order, so
        ' an account that also sits in a minor group resolves to its group row rather than to its
        ' copy under EBITDAHeader.
        For Each row As DataRow In transactions.Rows
            glAccountKey = CLng(row("GLAccountKey"))
            glAccount = getGLAccountNode("glAccountKey", glAccountKey)
            If glAccount Is Nothing = False Then
                If useCustomLayout Then
                    ' Custom layouts overwrite every column up to column from this row's Col
                    ' fields. The standard layout writes only amount<column> from Amount, so other
                    ' columns keep what earlier calls wrote. Nulls become 0.0.
                    For col As Integer = 1 To column
                        glAccount("amount" & col.ToString) = u.OverrideNull(row("Col" & col.ToString), 0.0, 2)
                    Next
                Else
                    glAccount("amount" & column.ToString) = u.OverrideNull(row("Amount"), 0.0, 2)
                End If

                ' Negative keys, such as the -1 and -2 revaluation rows added by
                ' getCorporatePandL, get the currency drill-down. Real accounts get the P&L
                ' drill-down only when Rollup is blank or 0; otherwise their DrillDownAID is left
                ' as it was.
                If glAccount.GLAccountKey < 0 Then
                    glAccount.DrillDownAID = "reports.scrFinancialCurrencyDD"
                Else
                    If u.OverrideBlank(row("Rollup"), 0L) = 0 Then
                        glAccount.DrillDownAID = "reports.scrFinancialPLDD"
                    End If
                End If

                ' Only parent rows receive the sumSubTotals flag, and only when the caller asks
                ' for it; this method never clears it.
                If u.OverrideBlank(glAccount("parent"), False) And sumSubtotals Then
                    glAccount("sumSubTotals") = sumSubtotals
                End If

                ' ebitdaKeyHash, filled by getCorporatePandL, maps the account key to the NodeKey
                ' of its copy under EBITDAHeader. The AccountType of the copy's account row
                ' decides the sign: an Expenses account posting 120 shows -120 on the copy, and
                ' any other type keeps 120.
                If u.OverrideBlank(row("EBITDAAccount"), 0L) = 1 Then
                    Dim ebitdaKey As Long = CLng(ebitdaKeyHash(glAccountKey))
                    ebitdaNode = getGLAccountNode("nodeKey", ebitdaKey)
                    accountRow = functions.GetAccountRow(CLng(ebitdaNode("glAccountKey")))
                    ebitdaMultiplier = getEbitdaMultiplier(u.OverrideBlank(accountRow("AccountType"), 0L))
                    If useCustomLayout Then
                        For col As Integer = 1 To column
                            ebitdaNode("amount" & col.ToString) = glAccount("amount" & col.ToString) * ebitdaMultiplier
                        Next
                    Else
                        ebitdaNode("amount" & column.ToString) = glAccount("amount" & column.ToString) * ebitdaMultiplier
                    End If
                    ' The copy takes the source row's drill-down and sumSubTotals values as they
                    ' stand after the steps above.
                    ebitdaNode.DrillDownAID = glAccount.DrillDownAID
                    ebitdaNode("sumSubTotals") = glAccount("sumSubTotals")
                End If

            End If
        Next

        ' The roll-up reruns for every column from 1 to column, not just the one posted, so
        ' earlier columns are recomputed too. The indices address the corporate tree: root 0 child
        ' 0 child 0 is Revenues (group 1) and its sibling is Cost of Sales (group 2). Root 0 child
        ' 1 is Expenses, root 1 children 0 and 1 are Other Income and Other Expenses, and root 3
        ' is EBITDA Details.
        For col As Integer = 1 To column
            vallelorRevenue = setGLAccountNodeTotals(GLAccounts(0).children(0).children(0), col)
            vallelorCostOfSales = setGLAccountNodeTotals(GLAccounts(0).children(0).children(1), col)
            ' Both inputs are rounded to 4 decimals before subtracting. Example: revenue 1000 and
            ' cost of sales 400 give a gross income of 600.
            vallelorNet = (Math.Round(vallelorRevenue, 4)) - (Math.Round(vallelorCostOfSales, 4))
            netOrdNetIncome = setGLAccountNodeTotals(GLAccounts(0).children(1), col)
            ' Continuing the example, expenses of 250 leave net ordinary income of 350.
            netOrdNetIncomeTotal = vallelorNet - netOrdNetIncome

            netOtherIncome1 = setGLAccountNodeTotals(GLAccounts(1).children(0), col)
            netOtherIncome2 = setGLAccountNodeTotals(GLAccounts(1).children(1), col)
            ' Other income 50 less other expenses 20 gives 30, so net income below is 350 + 30 =
            ' 380.
            netOtherIncome = netOtherIncome1 - netOtherIncome2

            netIncome = netOrdNetIncomeTotal + netOtherIncome

            ' The EBITDA detail total, say 70, is added to net income, giving 450 for the EBITDA
            ' row; despite its name, ExpensesTotal holds that sum.
            EBITDATotal = setGLAccountNodeTotals(GLAccounts(3), col)
            ExpensesTotal = netIncome + EBITDATotal

            ' Result rows receive amount<col> and header rows categoryTotal<col>. Each write is
            ' skipped when no node has the given id, so a tree lacking one of these rows still
            ' gets the others.
            setGLAccountNodeValue("id", "GrossProfit", "amount" & col.ToString, vallelorNet)
            setGLAccountNodeValue("id", "GrossProfitHeader", "categoryTotal" & col.ToString, vallelorNet)
            setGLAccountNodeValue("id", "NetOrdinaryIncome", "amount" & col.ToString, netOrdNetIncomeTotal)
            setGLAccountNodeValue("id", "NetOrdinaryIncomeHeader", "categoryTotal" & col.ToString, netOrdNetIncomeTotal)
            setGLAccountNodeValue("id", "NetOtherIncome", "amount" & col.ToString, netOtherIncome)
            setGLAccountNodeValue("id", "NetOtherIncomeHeader", "categoryTotal" & col.ToString, netOtherIncome)
            setGLAccountNodeValue("id", "NetIncome", "amount" & col.ToString, netIncome)
            setGLAccountNodeValue("id", "EBITDA", "amount" & col.ToString, ExpensesTotal)
            setGLAccountNodeValue("id", "EBITDAHeader", "categoryTotal" & col.ToString, EBITDATotal)
            ' With useAGIforCalc, percentages use gross income as the base; otherwise they use
            ' total revenue. Example: expenses of 250 show 25 against revenue 1000, or about 41.67
            ' against gross income 600.
            If useAGIforCalc Then
                setGLAccountPercentages(vallelorNet, col, sumSubtotals)
            Else
                setGLAccountPercentages(vallelorRevenue, col, sumSubtotals)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs each root's CalcDiff. With budgetYTD, a second pass follows with reverse forced to
    ''' False and a fourth argument of True. It reads _glAccounts directly, not through GLAccounts,
    ''' so it does not trigger the lazy build.
    ''' </summary>
    Public Sub CalculateDifference(reverseTransactions As Boolean, hideSubtotals As Boolean, sumSubtotals As Boolean, budgetYTD As Boolean)

        For Each Node As GLAccountNode In _glAccounts
            Node.CalcDiff(reverseTransactions, hideSubtotals, sumSubtotals)
            If budgetYTD Then
                Node.CalcDiff(False, hideSubtotals, sumSubtotals, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a two-root skeleton: Assets with groups 1 to 3, and Liabilities and Capital with
    ''' groups 4 to 6, each section ending in a total row. No account rows are added here; the group
    ''' numbers let getGLAccountNode find a section by "group".
    ''' </summary>
    Public Function getBalanceSheet() As GLAccountNode()
        Dim Return_ As New List(Of GLAccountNode)
        Dim GLAccount, GLAccountGroup, child As GLAccountNode

        'Assets
        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Assets"
            .ID = "Assets"
            .Bold = True
            .Category = True
        End With
        ' AddChild with no argument returns the newly attached child, so the With block below
        ' edits a node already in the tree.
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Current Assets"
            .ID = "CurrentAssets"
            .Bold = True
            .Category = True
            .Group = 1
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Current Assets"
            .ID = "TotalCurrentAssets"
            .Bold = True
            .Total = True
        End With
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Fixed Assets"
            .ID = "FixedAssets"
            .Bold = True
            .Category = True
            .Group = 2
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Fixed Assets"
            .ID = "TotalFixedAssets"
            .Bold = True
            .Total = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Other Assets"
            .ID = "OtherAssets"
            .Bold = True
            .Category = True
            .Group = 3
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Other Assets"
            .ID = "TotalOtherAssets"
            .Bold = True
            .Total = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Total Assets"
            .ID = "TotalAssets"
            .Bold = True
            .Total = True
        End With
        Return_.Add(GLAccount)

        'LiabilitiesAndCapital
        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Liabilities and Capital"
            .ID = "LiabilitiesAndCapitalHeader"
            .Bold = True
            .Category = True
        End With

        'Liabilities
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Liabilities"
            .ID = "LiabilitiesHeader"
            .Bold = True
            .Category = True
        End With
        ' Here the group numbers sit on the Current and Long Term Liabilities rows, which are
        ' flagged Total rather than Category, each with its own total child.
        child = GLAccountGroup.AddChild
        With child
            .Label = "Current Liabilities"
            .ID = "CurrentLiabilities"
            .Bold = True
            .Total = True
            .Group = 4
        End With
        Dim childs = child.AddChild
        With childs
            .Label = "Total Current Liabilities"
            .ID = "TotalCurrentLiabilities"
            .Bold = True
            .Total = True
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Long Term Liabilities"
            .ID = "LongTermLiabilities"
            .Bold = True
            .Total = True
            .Group = 5
        End With
        childs = child.AddChild
        With childs
            .Label = "Long Term Liabilities"
            .ID = "TotalLongTermLiabilities"
            .Bold = True
            .Total = True
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Liabilities"
            .ID = "TotalLiabilities"
            .Bold = True
            .Total = True
        End With


        'Capital
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Capital"
            .ID = "Capital"
            .Bold = True
            .Category = True
            .Group = 6
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Capital"
            .ID = "TotalCapital"
            .Bold = True
            .Total = True
        End With

        'Total
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Total Liabilities and Capital"
            .ID = "TotalLiabilitiesAndCapital"
            .Bold = True
            .Total = True
        End With
        Return_.Add(GLAccount)

        Return Return_.ToArray
    End Function

    ''' <summary>
    ''' Builds a fixed client profitability tree of eight roots, ending with Net Profit and Labor
    ''' Hours. No node carries a group number, so nothing here can be found by "group", and no
    ''' account rows are added. Some rows carry a DataField entry and a drill-down screen.
    ''' </summary>
    Private Function getClientPandL() As GLAccountNode()
        Dim Return_ As New List(Of GLAccountNode)
        Dim GLAccount, GLAccountGroup, child As GLAccountNode


        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Revenue"
            .ID = "Revenue"
            .Bold = True
            .Category = True
            .Parent = True
        End With
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Total Revenue"
            .ID = "TotalRevenue"
            .Total = True
            .Bold = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Cost of Goods Sold"
            .ID = "COGS"
            .Bold = True
            .Category = True
            .Parent = True
        End With
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Direct"
            .ID = "DirectCOGS"
            .Category = True
            .Bold = True
            .Parent = True
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Direct"
            .ID = "TotalDirectCOGS"
            .Bold = True
            .Total = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Allocated"
            .ID = "AllocatedCOGS"
            .Bold = True
            .DrillDownAID = "common.scrFinancialProfitabilityDDAlloc"
            .Add("DataField", "OutsideCostsAllocated")
        End With
        GLAccountGroup = GLAccount.AddChild
        ' This total row has no ID, unlike most rows in this tree.
        With GLAccountGroup
            .Label = "Total Cost of Goods Sold"
            .Bold = True
            .Total = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Agency Gross Income"
            .ID = "VALLELOR"
            .Bold = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Inside Costs"
            .ID = "InsideCosts"
            .Bold = True
            .Category = True
            .Parent = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Outside Other Expenses"
            .ID = "DirectInsideCosts"
            .Category = True
            .Bold = True
            .Parent = True
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Outside Other Expenses"
            .Bold = True
            .Total = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Allocated Inside Costs"
            .ID = "AllocatedInsideCosts"
            .Bold = True
            .Category = True
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Inside Labor Cost"
            .ID = "AllocatedInsideLabor"
            .Bold = True
            .Category = True
        End With
        Dim childs As GLAccountNode = child.AddChild
        With childs
            .Label = "Total Inside Labor Cost"
            .Bold = True
            .Total = True
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Inside Misc Cost"
            .ID = "AllocatedInsideExpense"
            .Category = True
            .Bold = True
        End With
        childs = child.AddChild
        With childs
            .Label = "Total Inside Expense"
            .Bold = True
            .Total = True
        End With


        child = GLAccountGroup.AddChild
        With child
            .Label = "Overhead Allocation"
            .ID = "InsideCostAllocation"
            .GLAccountKey = -1
            .DrillDownAID = "common.scrFinancialProfitabilityDD"
            .Bold = True
        End With
        ' partOf names the ID of the enclosing Allocated Inside Costs group.
        child("partOf") = "AllocatedInsideCosts"

        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Allocated Inside Costs"
            .ID = "TotalAllocatedInsideCosts"
            .Bold = True
            .Total = True
        End With

        GLAccountGroup = GLAccount.AddChild()
        With GLAccountGroup
            .Label = "Total Inside Costs"
            .ID = "TotalInsideCosts"
            .Bold = True
            .Total = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Ordinary Income"
            .ID = "OrdinaryIncome"
            .Bold = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Other Income & Expense"
            .ID = "OtherIncomeExpense"
            .Bold = True
            .Category = True
            .Parent = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Other Income"
            .ID = "OtherIncome"
            .Bold = True
            .Total = True
            .Category = True
            .DrillDownAID = "common.scrFinancialProfitabilityDD"
            .Add("DataField", "OtherIncomeDirect")
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Other Expense"
            .ID = "OtherExpense"
            .Bold = True
            .Total = True
            .Category = True
            .DrillDownAID = "common.scrFinancialProfitabilityDD"
            .Add("DataField", "OtherExpenseDirect")
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Direct"
            .ID = "OtherExpenseDirect"
            .DrillDownAID = "common.scrFinancialProfitabilityDD"
            .Add("DataField", "OtherCostsDirect")
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Allocated"
            .ID = "OtherExpenseAllocated"
            .DrillDownAID = "common.scrFinancialProfitabilityDD"
            .Add("DataField", "TotalOverhead52")
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Other Expense"
            .Bold = True
            .Total = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Net Other Income"
            .ID = "NetOtherIncome"
            .Bold = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Net Profit"
            .ID = "ProfitOrLoss"
            .Bold = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Labor Hours"
            .ID = "TotalHours"
            .Bold = True
            ' The only root in the client tree flagged RemoveIfZero.
            .RemoveIfZero = True
        End With
        Return_.Add(GLAccount)

        Return Return_.ToArray
    End Function

    ''' <summary>
    ''' Returns -1 for Expenses and ExpensesOther accounts and 1 for every other type.
    ''' </summary>
    Private Function getEbitdaMultiplier(glAcctType As GLAccountType) As Integer
        Dim NetIncome As Integer = 1
        Select Case glAcctType
            Case GLAccountType.Expenses, GLAccountType.ExpensesOther
                NetIncome = -1
            Case Else
        End Select
        Return NetIncome
    End Function

    ''' <summary>
    ''' Builds five roots in the fixed order that SetColumnData's indices depend on: ordinary
    ''' income/expense, other income/expense, Net Income, EBITDA Details, then EBITDA. Groups 1 to 6
    ''' mark Revenues, Cost of Sales, Expenses, Other Income, Other Expenses and EBITDA Details.
    ''' Each account row from getGLAccountsList is then placed into the group named by its
    ''' MinorGroup.
    ''' </summary>
    Private Function getCorporatePandL() As GLAccountNode()
        Dim Return_ As New List(Of GLAccountNode)
        Dim glAccount, glAccountGroup, child As GLAccountNode
        Dim groupNumber As Integer
        Dim parentKey As Long
        glAccount = New GLAccountNode
        With glAccount
            .Label = "Ordinary Income/Expense"
            .ID = "NetOrdinaryIncomeHeader"
            .Bold = True
            .Category = True
        End With
        glAccountGroup = glAccount.AddChild
        With glAccountGroup
            .Label = "Agency Gross Income"
            .ID = "GrossProfitHeader"
            .Bold = True
            .Category = True
        End With

        child = glAccountGroup.AddChild
        With child
            .Label = "Revenues"
            .Bold = True
            .Category = True
            .Group = 1
        End With
        Dim childs As GLAccountNode = child.AddChild
        With childs
            .Label = "Total Revenues"
            .Bold = True
            .Total = True
        End With

        child = glAccountGroup.AddChild
        With child
            .Label = "Cost of Sales"
            .Bold = True
            .Category = True
            .Group = 2
        End With
        childs = child.AddChild
        With childs
            .Label = "Total Cost of Sales"
            .Bold = True
            .Total = True
        End With

        child = glAccountGroup.AddChild
        With child
            .Label = "Total Agency Gross Income"
            .ID = "GrossProfit"
            .Bold = True
            .Total = True
        End With

        glAccountGroup = glAccount.AddChild()
        With glAccountGroup
            .Label = "Expenses"
            .Bold = True
            .Category = True
            .Group = 3
        End With
        child = glAccountGroup.AddChild
        With child
            .Label = "Total Expenses"
            .Bold = True
            .Total = True
        End With

        glAccountGroup = glAccount.AddChild
        With glAccountGroup
            .Label = "Net Ordinary Income"
            .ID = "NetOrdinaryIncome"
            .Bold = True
            .Total = True
        End With

        Return_.Add(glAccount)
        glAccount = New GLAccountNode
        With glAccount
            .Label = "Other Income/Expense"
            .ID = "NetOtherIncomeHeader"
            .Bold = True
            .Category = True
        End With
        glAccountGroup = glAccount.AddChild
        With glAccountGroup
            .Label = "Other Income"
            .Bold = True
            .Category = True
            .Group = 4
        End With
        child = glAccountGroup.AddChild
        With child
            .Label = "Total Other Income"
            .Bold = True
            .Total = True
        End With

        glAccountGroup = glAccount.AddChild
        With glAccountGroup
            .Label = "Other Expenses"
            .Bold = True
            .Category = True
            .Group = 5
        End With
        child = glAccountGroup.AddChild
        With child
            .Label = "Total Other Expenses"
            .Bold = True
            .Total = True
        End With

        glAccountGroup = glAccount.AddChild
        With glAccountGroup
            .Label = "Net Other Income"
            .ID = "NetOtherIncome"
            .Total = True
            .Bold = True
        End With

        Return_.Add(glAccount)
        glAccount = New GLAccountNode
        With glAccount
            .Label = "Net Income"
            .ID = "NetIncome"
            .Bold = True
        End With

        Return_.Add(glAccount)
        glAccount = New GLAccountNode
        With glAccount
            .Label = "EBITDA Details"
            .ID = "EBITDAHeader"
            .Bold = True
            .Category = True
            .Group = 6
        End With

        glAccountGroup = glAccount.AddChild()
        With glAccountGroup
            .Label = "Total EBITDA Details"
            .Bold = True
            .Total = True
        End With
        Return_.Add(glAccount)

        ' Final EBITDA result row, filled by id in SetColumnData.
        Return_.Add(New GLAccountNode With {
                    .Label = "EBITDA",
                    .ID = "EBITDA",
                    .Bold = True
                    })

        ' Row order matters: a sub-account joins its parent only if that parent was already placed
        ' in the same group. If the parent is not found, the row is not added to any group.
        For Each row As DataRow In getGLAccountsList(companyKey, useCashBasisAccountType).Rows
            glAccountGroup = New GLAccountNode
            groupNumber = u.OverrideNull(row("MinorGroup"), 0L)
            parentKey = u.OverrideNull(row("ParentAccountKey"), 0L)

            ' A MinorGroup of 0 or null puts the account in no group, though it can still get an
            ' EBITDA copy below. A MinorGroup with no matching group outside 1 to 6 also leaves it
            ' out.
            If groupNumber <> 0 Then
                glAccountGroup = getGLAccountNode(Return_.ToArray(), "group", groupNumber)
            Else
                glAccountGroup = Nothing
            End If
            ' Only a value of exactly 1 creates an EBITDA copy.
            Dim ebitda As Integer = u.OverrideNull(row("EBITDAAccount"), 0L)
            If glAccountGroup Is Nothing = False Then
                child = New GLAccountNode
                child.GLAccountKey = u.OverrideNull(row("GLAccountKey"), 0L)
                If showGLAccountNumber = True Then
                    child.Label = u.OverrideNull(row("AccountNumber")) & " - " &
                        u.OverrideNull(row("AccountName"))
                Else
                    child.Label = u.OverrideNull(row("AccountName"))
                End If

                child.Active = u.OverrideNull(row("Active"), False)
                ' The parent lookup is confined to this group's subtree. A match turns the parent
                ' into a bold Parent row, whose shown amount HideGLAccountNodes later replaces
                ' with the parentTotal of its children.
                If parentKey > 0 Then
                    Dim pNode As GLAccountNode = getGLAccountNode(glAccountGroup, "glAccountKey", parentKey)
                    If pNode Is Nothing = False Then
                        pNode.Parent = True
                        pNode.Bold = True
                        pNode.AddChild(child)
                    End If
                Else
                    glAccountGroup.AddChild(child)
                End If
            End If

            ' The copy is a separate node under EBITDA Details carrying the same GLAccountKey; a
            ' blank key falls back to the node's own NodeKey. Hashtable.Add throws if the same key
            ' reaches it twice.
            If ebitda = 1 Then
                glAccountGroup = getGLAccountNode(Return_.ToArray(), "id", "EBITDAHeader")
                child = New GLAccountNode
                If showGLAccountNumber = True Then
                    child.Label = u.OverrideNull(row("AccountNumber")) & " - " &
                        u.OverrideNull(row("AccountName"))
                Else
                    child.Label = u.OverrideNull(row("AccountName"))
                End If

                child.Active = u.OverrideNull(row("Active"), False)
                child.GLAccountKey = u.OverrideBlank(row("GLAccountKey"), child.NodeKey)
                ebitdaKeyHash.Add(child.GLAccountKey, child.NodeKey)
                glAccountGroup.AddChild(child)
            End If
        Next

        ' Two synthetic rows with keys -1 and -2 go into Other Income (group 4), where
        ' SetColumnData gives them the currency drill-down. Both are skipped when group 4 cannot
        ' be found.
        If useMultiCurrency Then
            glAccountGroup = getGLAccountNode(Return_.ToArray(), "group", 4)
            If glAccountGroup Is Nothing = False Then
                child = New GLAccountNode
                child.GLAccountKey = -1
                child.Label = "Gains/Losses from Bank Revaluations"
                child.Active = True
                glAccountGroup.AddChild(child)
                child = New GLAccountNode
                child.GLAccountKey = -2
                child.Label = "Unrealized Gains/Losses"
                child.Active = True
                glAccountGroup.AddChild(child)
            End If
        End If

        Return Return_.ToArray
    End Function
    ''' <summary>
    ''' Maps an account key to the NodeKey of its EBITDA copy; filled by getCorporatePandL and read
    ''' by SetColumnData. As a field initializer, it is created before any constructor body runs, so
    ''' it exists when the constructor calls the builder.
    ''' </summary>
    Private ebitdaKeyHash As New Hashtable()

    ''' <summary>
    ''' Builds a fixed project profitability tree of eight roots, like the client layout but with
    ''' Direct as group 1, more total rows given IDs, no Ordinary Income root and a final Average
    ''' Hourly Cost root. No account rows are added.
    ''' </summary>
    Private Function getProjectPandL() As GLAccountNode()
        Dim Return_ As New List(Of GLAccountNode)
        Dim GLAccount, GLAccountGroup, child As GLAccountNode
        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Revenue"
            .ID = "Revenue"
            .Bold = True
            .Category = True
            .Parent = True
        End With
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Total Revenue"
            .ID = "TotalRevenue"
            .Bold = True
            .Total = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Cost Of Goods Sold"
            .ID = "COGS"
            .Bold = True
            .Category = True
            .Parent = True
        End With
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Direct"
            .ID = "DirectCOGS"
            .Bold = True
            .Category = True
            .Group = 1
            .Parent = True
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Direct"
            .ID = "TotalDirectCOGS"
            .Bold = True
            .Total = True

        End With
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Allocated"
            .ID = "AllocatedCOGS"
            .DrillDownAID = "common.scrFinancialProfitabilityDD"
            .Add("DataField", "AllocatedCOGS")
            .Bold = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Total Costs of Goods Sold"
            .ID = "TotalCOGS"
            .Bold = True
            .Total = True
            .Parent = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Agency Gross Income"
            .ID = "VALLELOR"
            .Bold = True
            .Parent = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Inside Costs"
            .ID = "InsideCosts"
            .Bold = True
            .Category = True
            .Parent = True
        End With
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Outside Other Expenses"
            .ID = "DirectInsideCosts"
            .Bold = True
            .Category = True
            .Parent = True
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Outside Other Expenses"
            .ID = "TotalOutsideOtherExpenses"
            .Bold = True
            .Total = True
        End With
        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Allocated Inside Costs"
            .ID = "AllocatedInsideCosts"
            .Bold = True
            .Category = True
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Inside Labor Cost"
            .ID = "AllocatedInsideLabor"
            .Bold = True
            .Category = True
        End With
        Dim childs As GLAccountNode = child.AddChild
        With childs
            .Label = "Total Inside Labor Cost"
            .ID = "TotalInsideLaborCost"
            .Bold = True
            .Total = True
            .Parent = True
        End With
        child = GLAccountGroup.AddChild
        With child
            .Label = "Inside Misc Cost"
            .ID = "AllocatedInsideExpense"
            .Bold = True
            .Category = True
        End With
        childs = child.AddChild
        With childs
            .Label = "Total Inside Expense"
            .ID = "TotalInsideExpense"
            .Bold = True
            .Total = True

        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Overhead Allocation"
            .ID = "InsideCostAllocation"
            .GLAccountKey = -1
            .DrillDownAID = "common.scrFinancialProfitabilityDD"
            .Bold = True
        End With
        child("partOf") = "AllocatedInsideCosts"

        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Allocated Inside Costs"
            .ID = "TotalAllocatedInsideCosts"
            .Bold = True
            .Total = True
        End With

        GLAccountGroup = GLAccount.AddChild()
        With GLAccountGroup
            .Label = "Total Inside Costs"
            .ID = "TotalInsideCosts"
            .Bold = True
            .Total = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Other Income & Expense"
            .ID = "OtherIncomeExpense"
            .Bold = True
            .Category = True
            .Parent = True
        End With
        GLAccountGroup = GLAccount.AddChild

        With GLAccountGroup

            .Label = "Other Income"
            .ID = "OtherIncome"
            .Parent = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Other Expense"
            .ID = "OtherExpense"
            .Bold = True
            .Total = True
            .Category = True
            .Parent = True
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Direct"
            .ID = "OtherExpenseDirect"
            .Parent = True
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Allocated"
            .ID = "OtherExpenseAllocated"
            .Add("DataField", "TotalOverhead52")
        End With

        child = GLAccountGroup.AddChild
        With child
            .Label = "Total Other Expense"
            .ID = "TotalOtherExpense"
            .Bold = True
            .Total = True
        End With

        GLAccountGroup = GLAccount.AddChild
        With GLAccountGroup
            .Label = "Net Other Income"
            .ID = "NetOtherIncome"
            .Bold = True
            .Total = True
            .Parent = True
        End With

        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Net Profit"
            .ID = "ProfitOrLoss"
            .Bold = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Labor Hours"
            .ID = "TotalHours"
            .Bold = True
        End With
        Return_.Add(GLAccount)

        GLAccount = New GLAccountNode
        With GLAccount
            .Label = "Average Hourly Cost"
            .ID = "AverageHourlyRate"
            .Bold = True
        End With
        Return_.Add(GLAccount)

        Return Return_.ToArray
    End Function

    ''' <summary>
    ''' Runs sptGLAccountGetPLList for the company. getCorporatePandL reads MinorGroup,
    ''' ParentAccountKey, EBITDAAccount, GLAccountKey, AccountNumber, AccountName and Active from
    ''' the result. Parameters are cleared first so values from an earlier call on the same DAL do
    ''' not carry over.
    ''' </summary>
    Public Function getGLAccountsList(companyKey As Long, useCashBasisAccountType As Boolean) As DataTable

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UseCashBasisAccountType", useCashBasisAccountType)
        dt = d.ExecuteDataTable(
            "sptGLAccountGetPLList")
        Return dt
    End Function

    ''' <summary>
    ''' Searches the current roots; it reads _glAccounts directly, so it does not trigger the lazy
    ''' build.
    ''' </summary>
    Public Function getGLAccountNode(
        ByVal Entity As String,
        ByVal Value As Object
    ) As GLAccountNode
        Return getGLAccountNode(_glAccounts, Entity, Value)
    End Function
    ''' <summary>
    ''' Depth-first and pre-order: each node is tested before its children, and siblings are tried
    ''' left to right, so the first match in display order wins. Entity is a key into the node's
    ''' indexer, such as "id", "group" or "glAccountKey". Example: searching "group" for 4 in the
    ''' corporate tree returns the Other Income row.
    ''' </summary>
    Private Function getGLAccountNode(
        ByRef GLAccounts As GLAccountNode(),
        ByVal Entity As String,
        ByVal Value As Object
    ) As GLAccountNode
        Dim childFind As GLAccountNode
        For Each Node As GLAccountNode In GLAccounts
            If Node(Entity) = Value Then
                Return Node
            Else
                If Node.children.Length > 0 Then
                    childFind = getGLAccountNode(Node.children, Entity, Value)
                    If childFind Is Nothing = False Then
                        Return childFind
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Tests the node itself, then its descendants through the array overload; getCorporatePandL
    ''' uses it to keep a parent lookup inside one group.
    ''' </summary>
    Private Function getGLAccountNode(
        ByVal node As GLAccountNode,
        ByVal Entity As String,
        ByVal Value As Object
    ) As GLAccountNode
        If node(Entity) = Value Then
            Return node
        Else
            If node.children.Length > 0 Then
                Dim childFind As GLAccountNode
                childFind = getGLAccountNode(node.children, Entity, Value)
                If childFind Is Nothing = False Then
                    Return childFind
                End If
            End If
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Prunes every root's subtree, then marks roots for removal: empty category roots other than
    ''' NetIncome, and both EBITDA roots when ShowEBITDA is False. The surviving roots replace
    ''' _glAccounts, so later index-based reads see fewer roots.
    ''' </summary>
    Public Sub HideGLAccountNodes(ColumnCount As Integer, HideSub As Boolean, HideZero As Boolean, ShowEBITDA As Boolean)
        Dim GLAccount As GLAccountNode
        Dim GLAccounts As New ArrayList(_glAccounts)
        Dim index As Integer = 0
        For Each GLAccount In Me.GLAccounts
            HideGLAccountNodes(GLAccount, ColumnCount, HideSub, HideZero)
            ' isEmptyNode also strips empty descendants from category roots as a side effect.
            If isEmptyNode(GLAccount) And GLAccount.ID <> "NetIncome" Then
                GLAccount("remove") = True
            End If
            If Not ShowEBITDA Then
                If GLAccount.ID = "EBITDAHeader" Or GLAccount.ID = "EBITDA" Then
                    GLAccount("remove") = True
                End If
            End If
        Next

        ' The scan restarts at the first root after each removal and ends only after a full pass
        ' finds nothing flagged, so every flagged root is removed.
        Do While (index < GLAccounts.Count)
            GLAccount = DirectCast(GLAccounts(index), GLAccountNode)
            If CBool(GLAccount("remove")) Then
                GLAccounts.Remove(GLAccount)
                index = 0
            Else
                index += 1
            End If
        Loop
        _glAccounts = DirectCast(GLAccounts.ToArray(GetType(GLAccountNode)), GLAccountNode())
    End Sub
    ''' <summary>
    ''' Walks one node's children, keeping category and total rows and pruning account rows. Parent
    ''' rows first have their rolled-up parentTotal, parentPct and parentDiff copied into amount,
    ''' pct and diff for each column.
    ''' </summary>
    Private Sub HideGLAccountNodes(ByRef GLAccount As GLAccountNode, ColumnCount As Integer, HideSub As Boolean, HideZero As Boolean)
        Dim GLAccountChild As GLAccountNode
        Dim mustDelete As Boolean
        Dim removedNode As Boolean
        Dim index As Integer = 0
        Do While index < GLAccount.children.Length
            GLAccountChild = GLAccount.children(index)
            removedNode = False
            If Not GLAccountChild.Category Then
                If Not GLAccountChild.Total Then
                    If GLAccountChild.Parent Then
                        For col As Integer = 1 To ColumnCount
                            ' diff has no column suffix, so the same value is copied on every pass
                            ' of the loop.
                            GLAccountChild("diff") = u.OverrideBlank(GLAccountChild("parentDiff"))
                            GLAccountChild("amount" & col.ToString) = u.OverrideBlank(GLAccountChild("parentTotal" & col.ToString))
                            GLAccountChild("pct" & col.ToString) = u.OverrideBlank(GLAccountChild("parentPct" & col.ToString))
                        Next
                        ' HideSub collapses the parent to a single non-bold row showing its
                        ' rolled-up totals.
                        If HideSub Then
                            GLAccountChild.RemoveAllChildren()
                            GLAccountChild.Bold = False
                        End If
                        ' With HideZero, a parent row is dropped unless setGLAccountNodeTotals
                        ' flagged hasAmounts or some column's parentTotal is nonzero; comparing a
                        ' Double with Nothing tests it against 0.
                        If HideZero Then
                            mustDelete = True
                            For col As Integer = 1 To ColumnCount
                                If CBool(GLAccountChild("hasAmounts")) = True Then
                                    mustDelete = False
                                    Exit For
                                Else
                                    If CDbl(u.OverrideBlank(GLAccountChild("parentTotal" & col.ToString))) <> Nothing Then
                                        mustDelete = False
                                        Exit For
                                    End If
                                End If
                            Next
                            If mustDelete Then
                                GLAccount.RemoveChild(GLAccountChild)
                                removedNode = True
                            End If
                        Else
                            ' Without HideZero, only inactive parents whose every parentTotal is
                            ' zero are dropped; active parents stay even when all zero.
                            If Not GLAccountChild.Active Then
                                mustDelete = True
                                For col As Integer = 1 To ColumnCount
                                    If u.OverrideBlank(GLAccountChild("parentTotal" & col.ToString), 0.0, "", 2) <> 0 Then
                                        mustDelete = False
                                        Exit For
                                    End If
                                Next
                                If mustDelete Then
                                    GLAccount.RemoveChild(GLAccountChild)
                                    removedNode = True
                                End If
                            End If
                        End If
                    Else
                        ' Plain account rows: with HideZero every all-zero row goes, otherwise
                        ' only inactive all-zero rows go. Example with two columns: amounts 0 and
                        ' 0 remove the row, while 0 and 12.5 keep it.
                        If HideZero Then
                            mustDelete = True
                            For col As Integer = 1 To ColumnCount
                                If u.OverrideBlank(GLAccountChild("amount" & col.ToString), 0.0, "", 2) <> Nothing Then
                                    mustDelete = False
                                    Exit For
                                End If
                            Next
                            If mustDelete Then
                                GLAccount.RemoveChild(GLAccountChild)
                                removedNode = True
                            End If
                        Else
                            If Not GLAccountChild.Active Then
                                mustDelete = True
                                For col As Integer = 1 To ColumnCount
                                    If u.OverrideBlank(GLAccountChild("amount" & col.ToString), 0.0, "", 2) <> Nothing Then
                                        mustDelete = False
                                        Exit For
                                    End If
                                Next
                                If mustDelete Then
                                    GLAccount.RemoveChild(GLAccountChild)
                                    removedNode = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' After a removal the scan restarts at the first child, so earlier siblings are
            ' revisited, their copy steps run again and kept ones may be recursed into more than
            ' once. Removed children are never recursed into.
            If removedNode Then
                index = 0
            Else
                HideGLAccountNodes(GLAccountChild, ColumnCount, HideSub, HideZero)
                index += 1
            End If
        Loop

        ' A node left with only its total row is collapsed: it takes the unsuffixed categoryTotal
        ' and categoryPct entries as its own amount and pct, and drops its children.
        If GLAccount.children.Length = 1 Then
            If CBool(GLAccount.children(0)("total")) = True Then
                GLAccount("amount") = u.OverrideBlank(GLAccount("categoryTotal"), 0.0, "", 2)
                GLAccount("pct") = u.OverrideBlank(GLAccount("categoryPct"), 0.0, "", 2)
                GLAccount.RemoveAllChildren()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the given column's amount to Nothing on every Parent row at any depth; other columns
    ''' and non-parent rows are untouched.
    ''' </summary>
    Public Sub ClearParentAmounts(Column As Integer)
        For Each GLAccount As GLAccountNode In _glAccounts
            If GLAccount.Parent Then
                GLAccount("amount" & Column.ToString) = Nothing
            End If
            If GLAccount.children.Length > 0 Then
                ClearParentAmounts(GLAccount.children, Column)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same walk over a children array; the public overload handles the roots and hands each
    ''' children array here.
    ''' </summary>
    Private Sub ClearParentAmounts(ByRef GLAccounts As GLAccountNode(), Column As Integer)
        For Each GLAccount As GLAccountNode In GLAccounts
            If GLAccount.Parent Then
                GLAccount("amount" & Column.ToString) = Nothing
            End If
            If GLAccount.children.Length > 0 Then
                ClearParentAmounts(GLAccount.children, Column)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only category nodes can be empty. A category first loses any empty descendants, then counts
    ''' as empty when nothing is left or only its total row remains. Example: Other Expenses with no
    ''' accounts keeps just Total Other Expenses, so it is empty.
    ''' </summary>
    Private Function isEmptyNode(ByRef GLAccount As GLAccountNode) As Boolean
        Dim GLAccountChild As GLAccountNode
        Dim index As Integer = 0
        If GLAccount.Category Then
            Do While index < GLAccount.children.Length
                GLAccountChild = GLAccount.children(index)
                If isEmptyNode(GLAccountChild) Then
                    GLAccount.RemoveChild(GLAccountChild)
                    ' RemoveChild shortens children, so the scan restarts from the first child.
                    index = 0
                Else
                    index += 1
                End If
            Loop
            If GLAccount.children.Length = 0 Then
                Return True
            Else
                If GLAccount.children.Length = 1 Then
                    GLAccountChild = GLAccount.children(0)
                    If GLAccountChild.Total Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    Private Sub setGLAccountPercentages(revenue As Double, column As Integer, sumSubtotals As Boolean)
        setGLAccountPercentages(_glAccounts, revenue, column, sumSubtotals)
    End Sub

    ''' <summary>
    ''' Each node gets one kind of percentage: categories get categoryPct, Parent rows get parentPct
    ''' (also copied to pct when sumSubtotals is set) and other rows get pct. Example: a
    ''' categoryTotal of 400 against a base of 1000 gives 40.
    ''' </summary>
    Private Sub setGLAccountPercentages(accountNodes As GLAccountNode(), revenue As Double, column As Integer, sumSubtotals As Boolean)
        For Each GLAccount As GLAccountNode In accountNodes
            If GLAccount.Category Then
                GLAccount("categoryPct" & column.ToString) = u.SafeDiv(u.OverrideBlank(GLAccount("categoryTotal" & column.ToString), 0.0, "", 2), revenue) * 100
            Else
                If GLAccount.Parent Then
                    GLAccount("parentPct" & column.ToString) = u.SafeDiv(u.OverrideBlank(GLAccount("parentTotal" & column.ToString), 0.0, "", 2), revenue) * 100
                    If sumSubtotals Then
                        GLAccount("pct" & column.ToString) = GLAccount("parentPct" & column.ToString)
                    End If
                Else
                    GLAccount("pct" & column.ToString) = u.SafeDiv(u.OverrideBlank(GLAccount("amount" & column.ToString), 0.0, "", 2), revenue) * 100
                End If
            End If
            If GLAccount.children.Length > 0 Then
                setGLAccountPercentages(GLAccount.children, revenue, column, sumSubtotals)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes Value under ValueKey on the first node whose Entity entry equals EntityKey, and does
    ''' nothing when none matches.
    ''' </summary>
    Private Sub setGLAccountNodeValue(Entity As String, EntityKey As Object, ValueKey As String, Value As Object)
        Dim GLAccountNode As GLAccountNode = getGLAccountNode(Entity, EntityKey)
        If GLAccountNode Is Nothing = False Then
            GLAccountNode(ValueKey) = Value
        End If
    End Sub

    Private Function setGLAccountNodeTotals(
        ByRef GLAccountNode As GLAccountNode,
        ByVal Column As Integer
    ) As Double
        Dim total As Double = 0.0
        Dim childTotal As Double = 0.0
        Dim categoryChildTotal As Boolean = False
        If GLAccountNode.children.Length > 0 Then
            For Each GLAccountChildNode As GLAccountNode In GLAccountNode.children
                ' A total row receives the running sum of the siblings visited before it, and that
                ' same sum becomes this node's categoryTotal, so it covers all accounts only when
                ' the total row comes last among the children.
                If GLAccountChildNode.Total Then
                    categoryChildTotal = True
                    GLAccountChildNode("amount" & Column.ToString) = total
                    GLAccountNode("categoryTotal" & Column.ToString) = total
                Else
                    ' Non-total children are summed recursively; any nonzero child marks this node
                    ' hasAmounts, which HideGLAccountNodes checks before dropping a zero parent.
                    childTotal = setGLAccountNodeTotals(GLAccountChildNode, Column)
                    If childTotal <> 0 Then
                        GLAccountNode("hasAmounts") = True
                    End If
                    total += childTotal
                End If
            Next
        End If
        ' A Parent row stores and returns the sum of its children, ignoring its own amount. A node
        ' with a total row returns the summed total, and a plain leaf returns its own amount, with
        ' blank read as 0. Example: a group holding accounts of 100 and 50 followed by its total
        ' row gives the total row and categoryTotal 150, and returns 150.
        If GLAccountNode.Parent Then
            GLAccountNode("parentTotal" & Column.ToString) = total
        Else
            If Not categoryChildTotal Then
                Return u.OverrideBlank(GLAccountNode("amount" & Column.ToString), 0.0, "", 2)
            End If
        End If
        Return total
    End Function

End Class
End Namespace
