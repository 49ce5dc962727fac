Namespace Global.GALTEVIO.Framework
''' <summary>
''' What a queued file import loads (import_standard stores it as @ImportType; Import_Process hands
''' it to FileImport.importFile). The numbers are those of the sibling WJAPP import types, so a stored
''' type means the same thing in both; ClientPayments, which WJAPP lacks, takes the free number 19.
''' </summary>
Public Enum ImportType
    Contacts = 1
    Employees = 3
    ExpenseReportItems = 4
    PurchaseItems = 5
    GLAccounts = 6
    PaymentTerms = 7
    SalesTax = 8
    Services = 9
    BillingItems = 10
    Invoices = 11
    Vouchers = 12
    Projects = 13
    ProjectEstimates = 16
    PurchaseOrders = 18
    ClientPayments = 19
    VendorPayments = 20
    TimeSheets = 21
    ExpenseReports = 22
    MiscProjectCosts = 23
    JournalEntries = 24
    ProjectTypes = 25
    ProjectStatus = 27
    Departments = 28
    ProjectBillingStatus = 29
    BroadcastItems = 31
    PrintItems = 32
    GLCompanies = 33
    InsertionOrders = 34
    Leads = 36
    Companies = 37
    Opportunities = 38
    Activities = 39
    CompanyTypes = 44
    MediaMarkets = 53
    GLClasses = 54
    Offices = 55
    Teams = 56
    CreditCardCharges = 57
    ServiceRateSheets = 58
    ItemRateSheets = 59
    FinancialBudgets = 60
    BillingGroups = 61
    CreditCardTransactions = 62
    CurrencyRates = 63
    Titles = 64
    TitleRateSheets = 65
    Calendar454 = 68
End Enum
End Namespace
