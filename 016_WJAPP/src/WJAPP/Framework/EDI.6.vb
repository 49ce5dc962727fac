' Defines the integer codes for the EDI import kinds, some of them under several names, plus
' private enums for validation and entity usage, and a helper that turns a DataTable into a list
' of ASObject rows for Fluorine. The helper walks rows and then columns, sorting each column into
' a branch by its name or by the cell's value and adding the chosen value to the row's object
' under the column name. It keeps no state between calls.
Imports System.Web
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Framework

    Partial Public Class EDI

#Region "Enums"

    ''' <summary>
    ''' Values are set explicitly and leave gaps, for example no member is 71 or 78, so converting
    ''' an arbitrary integer here can give a value that matches no member.
    ''' </summary>
    Enum ImportType
        Contacts = 1
        ContactHistory = 2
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
        ProjectTasks = 14
        ProjectCreativeBriefs = 15
        ProjectEstimates = 16
        ProjectChangeOrders = 17
        PurchaseOrders = 18
        ReportTitles = 19
        VendorPayments = 20
        TimeSheets = 21
        ExpenseReports = 22
        MiscProjectCosts = 23
        JournalEntries = 24
        ProjectTypes = 25
        Classes = 26
        ProjectStatus = 27
        Departments = 28
        ProjectBillingStatus = 29
        Calendar = 30
        BroadcastItems = 31
        PrintItems = 32
        GLCompanies = 33
        InsertionOrders = 34
        ProjectTaskAssignments = 35
        Leads = 36
        Companies = 37
        Opportunities = 38
        Activities = 39
        ReportGroups = 40
        OpportunityStages = 41
        OpportunityStatus = 42
        OpportunityOutcome = 43
        CompanyTypes = 44
        CalendarTypes = 45
        CalendarResources = 46
        UserRoles = 47
        Sources = 48
        ActivityTypes = 49
        PaymentMethods = 50
        WriteOffReasons = 51
        StandardText = 52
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
        TitleServices = 66
        RequestRejectReasons = 67
        Calendar454 = 68
        AddMultiple = 69
        MarketingGroups = 70
        Time = 72
        ProjectSpecSheets = 73
        RequestSpecSheets = 74
        LaborBudgets = 75
        Request = 76
        BroadcastOrder = 77
        Conversations = 116
        Address = 79
        MediaPlans = 80
        MediaPlanVouchers = 81
        Deliverables = 82
        MediaPlanRelease = 83
        Todos = 84
        Receipts = 115
        Retainer = 118
        Publication = 120
        Station = 122
        Campaign = 124
        ProjectUpdate = 125
        ProjectStaffRates = 127
        BillingSchedules = 135
        ' The same imports under the names the BELVIZA piece (FindMatchingEntityRecord), the
        ' EDI.3 save step use.
        Users = Employees
        GLAccount = GLAccounts
        Terms = PaymentTerms
        BillingItem = Services
        Application = BillingItems
        WorkTypes = BillingItems
        VendorInvoice = Invoices
        Voucher = Vouchers
        task = ProjectTasks
        Payment = VendorPayments
        MiscCost = MiscProjectCosts
        ProjectType = ProjectTypes
        Department = Departments
        Company = Companies
        Opportunity = Opportunities
        OpportunityStage = OpportunityStages
        Activity = Activities
        CrmAdvance = Todos
        ActivityItem = Conversations
        subscriptionModule = ServiceRateSheets
        Subscriptions = ItemRateSheets
        ReportGroup = ReportGroups
        [Class] = Classes
        Office = Offices
        GLBudget = FinancialBudgets
        BillingGroup = BillingGroups
        PPDViewerSubscription = CreditCardTransactions
        CrmCampaign = Deliverables
        SpecSheet = ProjectSpecSheets
        Quote = RequestSpecSheets
        Assignments = ProjectTaskAssignments
        Checks = Receipts
        ProjectRequest = Request
        Timesheet = TimeSheets
        WorkOrder = Projects
        AccountBalance = ProjectUpdate
        StationList = Station
        PubsList = Publication
        MediaPlan = MediaPlans
        MediaPlanVoucher = MediaPlanVouchers
        WriteOffReason = WriteOffReasons
        ' Item lookups FindMatchingEntityRecord (BELVIZA piece) names that no import here creates.
        Item = 136
        WorkType = 137
        Product = 138
    End Enum

    ''' <summary>
    ''' Starts at 1, so a default-initialised variable of this type (0) matches no member.
    ''' </summary>
    Private Enum ValidateType
        Numeric = 1
        DateTime = 2
        YesNo = 3
    End Enum

    ''' <summary>
    ''' Only the first member has a value. The rest count on from it: CustomFields is 1, GetData 2,
    ''' Update 3 and so on to CustomFields3 at 7.
    ''' </summary>
    Private Enum EntityUsage
        Unspecified = 0
        CustomFields
        GetData
        Update
        CustomFieldsHeader
        CustomFieldsDetail
        CustomFields2
        CustomFields3
    End Enum

    ''' <summary>
    ''' AllFields is 0, so an unset ValidationScope means all fields.
    ''' </summary>
    Private Enum ValidationScope
        AllFields = 0
        HeaderOnly = 1
        DetailOnly = 2
    End Enum

#End Region

        ''' <summary>
        ''' Gives one ASObject per row, in row order, keyed by the column's own name. An empty table
        ''' gives an empty list. Names in ignoreFieldList are matched against the lowercased column
        ''' name, so its entries must be lowercase to take effect.
        ''' </summary>
        Protected Function getArrayListFromDataTable(dt As DataTable, Optional ByVal ignoreFieldList As ArrayList = Nothing) As ArrayList
            Dim al As New ArrayList
            Dim o As ASObject
            For Each dr As DataRow In dt.Rows
                o = New ASObject
                For Each dc As DataColumn In dt.Columns
                    ' The name test comes first, so any column ending in "key", in any case, takes
                    ' this branch whatever its cell holds, for example "ClientKey" or "time_key".
                    If dc.ColumnName.ToLower.EndsWith("key") Then
                        If Not ignoreFieldList Is Nothing Then
                            If Not ignoreFieldList.Contains(dc.ColumnName.ToLower()) Then
                                o.Add(dc.ColumnName, u.OverrideBlank(dr(dc.ColumnName), 0))
                            End If
                        Else
                            ' Only when no ignore list is given are these two time key columns
                            ' passed as text with no 0 fallback. With a list they take the numeric
                            ' form above.
                            If dc.ColumnName.ToLower = "time_key" Or dc.ColumnName.ToLower = "timekey" Then
                                o.Add(dc.ColumnName, u.OverrideBlank(dr(dc.ColumnName).ToString))
                            Else
                                o.Add(dc.ColumnName, u.OverrideBlank(dr(dc.ColumnName), 0))
                            End If
                        End If
                    Else
                        ' The test is on the cell's value, not the column type. A string column
                        ' holding "12" lands here, while a DBNull cell fails both this test and
                        ' IsDate and falls to the last branch.
                        If IsNumeric(dr(dc.ColumnName)) Then
                            If Not ignoreFieldList Is Nothing Then
                                If Not ignoreFieldList.Contains(dc.ColumnName.ToLower()) Then
                                    o.Add(dc.ColumnName, u.OverrideBlank(dr(dc.ColumnName), 0, "", CShort(2)))
                                End If
                            Else
                                ' Without an ignore list, numeric-looking text in a string column
                                ' goes through the one-argument form. A decimal column such as an
                                ' amount of 12.5 gets the 0, "" and 2 arguments.
                                If dc.DataType.Name.ToLower = "string" Then
                                    o.Add(dc.ColumnName, u.OverrideBlank(dr(dc.ColumnName)))
                                Else
                                    o.Add(dc.ColumnName, u.OverrideBlank(dr(dc.ColumnName), 0, "", CShort(2)))
                                End If
                            End If
                        Else
                            ' Date-like values are added as the raw cell value, with no fallback
                            ' applied.
                            If IsDate(dr(dc.ColumnName)) Then
                                If Not ignoreFieldList Is Nothing Then
                                    If Not ignoreFieldList.Contains(dc.ColumnName.ToLower()) Then
                                        o.Add(dc.ColumnName, dr(dc.ColumnName))
                                    End If
                                Else
                                    o.Add(dc.ColumnName, dr(dc.ColumnName))
                                End If
                            Else
                                ' Everything not caught above ends here, including nulls, and is
                                ' given String.Empty as the fallback argument.
                                If Not ignoreFieldList Is Nothing Then
                                    If Not ignoreFieldList.Contains(dc.ColumnName.ToLower()) Then
                                        o.Add(dc.ColumnName, u.OverrideBlank(dr(dc.ColumnName), String.Empty))
                                    End If
                                Else
                                    o.Add(dc.ColumnName, u.OverrideBlank(dr(dc.ColumnName), String.Empty))
                                End If
                            End If
                        End If
                    End If

                Next
                ' The object is added only after all columns are processed, so each row appears
                ' once even when every column was skipped by the ignore list.
                al.Add(o)
            Next
            Return al
        End Function

    End Class

End Namespace
