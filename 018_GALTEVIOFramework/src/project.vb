' Defines Win32TimeZone, a serializable SimpleTimeZone that also carries an index and a display
' name, together with shared enumerations used as type codes and filters for accounts, GL
' accounts, tasks, projects, rollup transactions, users, items and signature methods. Many of
' these enums give several names to one value, so comparisons work by number, and converting an
' aliased value to text may return any of its names.
Imports log4net
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup
Imports System.Security.Cryptography


<Serializable>
Public Class Win32TimeZone
    Inherits SimpleTimeZone
    ''' <summary>
    ''' Standard-time-only form: passes the offset and names to the base and stores the index and
    ''' display name.
    ''' </summary>
    Public Sub New(index As Integer, displayName As String, standardOffset As TimeSpan, standardName As String, standardAbbreviation As String)
        MyBase.New(standardOffset, standardName, standardAbbreviation)
        _index = index
        _displayName = displayName
    End Sub

    ''' <summary>
    ''' Daylight-saving form: the delta, daylight names and the start and end change points go
    ''' unchanged to the base constructor.
    ''' </summary>
    Public Sub New(index As Integer, displayName As String, standardOffset As TimeSpan, standardName As String, standardAbbreviation As String, daylightDelta As TimeSpan, daylightName As String, daylightAbbreviation As String, daylightTimeChangeStart As DaylightTimeChange, daylightTimeChangeEnd As DaylightTimeChange)
        MyBase.New(standardOffset, standardName, standardAbbreviation, daylightDelta, daylightName, daylightAbbreviation, daylightTimeChangeStart, daylightTimeChangeEnd)
        _index = index
        _displayName = displayName
    End Sub

    Public ReadOnly Property Index() As Integer
        Get
            Return _index
        End Get
    End Property
    Dim _index As Integer

    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property
    Dim _displayName As String

    ''' <summary>
    ''' Returns the display name instead of the base text, or Nothing if Nothing was passed to the
    ''' constructor.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _displayName
    End Function
End Class


Public Enum DefaultAccountType
    AR = 1
    AP = 2
    Sales = 3
    Expense = 4
    Cash = 5
    UnappliedCash = 6
    WriteOff = 7
    AdvanceBilling = 8
    PurchaseDiscounts = 9
    WIPExpense = 10
    ''' <summary>
    ''' From here the aliases reuse earlier codes; for example, AR_Trade and AccountsReceivable both
    ''' equal 1, so they cannot be told apart at run time.
    ''' </summary>
    AccountsReceivable = AR
    AR_Trade = AR
    AccountPayable = AP
    Advance_Billing = AdvanceBilling
    Checking = Cash
    ExpenseAccount = Expense
    Billing = Sales
End Enum

Public Enum GLAccountType
    ''' <summary>
    ''' The tens digit groups the categories: 1x assets, 2x liabilities, 3x equity, 4x income, 5x
    ''' costs and expenses; 0 is shared by All, None and both.
    ''' </summary>
    All = 0
    Bank = 10
    AR = 11
    CurrentAsset = 12
    FixedAsset = 13
    OtherAsset = 14
    AP = 20
    CurrentLiability = 21
    LongTermLiability = 22
    CreditCard = 23
    EquityNoClose = 30
    EquityClose = 31
    RetainedEarnings = 32
    Income = 40
    IncomeOther = 41
    COGS = 50
    Expenses = 51
    ExpensesOther = 52
    None = All
    AccountsReceivable = AR
    ''' <summary>
    ''' BalanceSheet (60) lies outside the category bands, and undefined is -1.
    ''' </summary>
    BalanceSheet = 60
    Balance = BalanceSheet
    BankAccount = Bank
    OptCashBank = Bank
    undefined = -1
    BankTypes = Bank
    CreditCardAccount = CreditCard
    ExpenseType = Expenses
    CostOfGoodsSold = COGS
    Expense = Expenses
    both = All
    Credit_Card = CreditCard
End Enum


Public Enum TaskRestriction
    NoRestrictions
    ''' <summary>
    ''' Starting at 2 leaves 1 unnamed. The implicit members that follow count up from there, ending
    ''' at ActiveAndFuture = 15, and TimeSheet, ProForma and WBS_And_LastLevelTasks continue at
    ''' 16–18.
    ''' </summary>
    BudgetOnly = 2
    VisibleToClient
    UserCanEnter
    Billable
    PurchaseOrder
    Media
    Expense
    OpenTasks
    Active
    AssignedOnly
    ActiveBillableTransactionLevel
    MoneyJobOnly
    NoCostOrExpense
    ActiveAndFuture
    None = NoRestrictions
    NotRestricted = NoRestrictions
    Open = OpenTasks
    TimeSheet = 16
    ProForma = 17
    All = NoRestrictions
    User = UserCanEnter
    restrictTask = BudgetOnly
    LookupOnly = NoRestrictions
    Any = NoRestrictions
    AssignedTasksOnly = AssignedOnly
    WBS_And_LastLevelTasks = 18
    taskList = NoRestrictions
End Enum

Public Enum RecurringTasks
    AllOccurrences
    ActiveOnly
    ParentOnly
    OnlyActiveRecurring = ActiveOnly
    OnlyRecurTasksParent = ParentOnly
End Enum

Public Enum DisplayStatus
    ''' <summary>
    ''' Counting starts at 1, so Minimized is 2 and Maximized is 3; no member has the value 0, which
    ''' is the default of an unset field.
    ''' </summary>
    Hidden = 1
    Minimized
    Maximized
    closed = Hidden
    Icon = Hidden
    Maximize = Maximized
    Minimize = Minimized
End Enum
Public Enum ProjectActiveStatus
    All
    ActiveOnly
    NotClosed
    Time
    Expense
    Template
    TimeAndExpense
    ExcludeTemplate
    PlanningProject
    NotClosedIncludePlanProj
    ActiveOnlyIncludePlanProj
    IfOrder
    Active = ActiveOnly
    ActiveProjects = ActiveOnly
    Always = All
    Anyone = All
    kOpen = NotClosed
    NonClosed = NotClosed
    Expenses = Expense
    None = All
    Any = All
    both = All
    AllProjects = All
    ''' <summary>
    ''' 12 is the next value after IfOrder (11), so this continues the implicit sequence.
    ''' </summary>
    Active_OR_Pending = 12
End Enum
Public Enum ProjectRollupTranType
    All = -1
    ''' <summary>
    ''' Labor starts at 1, giving MiscCost 2 through BroadcastOrder 8 and leaving 9 for FlatFees; 0
    ''' has no name.
    ''' </summary>
    Labor = 1
    MiscCost
    ExpenseReceipt
    Voucher
    PurchaseOrder
    Billing
    Other
    BroadcastOrder
    Invoice = Billing
    ExpenseEntry = ExpenseReceipt
    kAllAccrualTransactions = All
    Time = Labor
    SaveTime = Labor
    Fees = Billing
    syncAll = All
    rollupFromTask = All
    FlatFees = 9
    Line = Voucher
    Approved = Labor
End Enum
Public Enum UserType
    All = -1
    ''' <summary>
    ''' Follows All = -1, so Employee is 0 and Contact is 1; an uninitialised UserType therefore
    ''' reads as Employee.
    ''' </summary>
    Employee
    Contact
    None = All
    AnyUser = All
    OurCompany = Employee
    User = 2
    username = 3
    Billing = Contact
    Client = 4
    Admin = 5
    WebUser_CRM = 6
    unspecified = All
    Staff = Employee
End Enum
Public Enum ItemType
    ''' <summary>
    ''' Purchase through ExpenseReport take the values 0 to 3, so an unset ItemType is Purchase, and
    ''' Billing continues at 4.
    ''' </summary>
    Purchase
    Print
    Broadcast
    ExpenseReport
    All = -1
    Billing = 4
    Component = 5
    Service = 6
    Media = 7
    Media_Spot = 8
    None = All
    Inventory = 9
    ExpenseType = 10
    Undefined = All
    Expense = ExpenseReport
    ' Item types WJAPP's import lookups (EDI.FindMatchingEntityRecord) pass.
    Label = 11
    JobPart = 12
End Enum
Friend Enum SignatureTypes
    ''' <summary>
    ''' Implicit values run from 0 to 2, so HMACSHA1 is the value of an unset field.
    ''' </summary>
    HMACSHA1
    PLAINTEXT
    RSASHA1
End Enum
