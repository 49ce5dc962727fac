' String constants naming the lists the application keys data by, followed by the three operation
' names used for list item changes. Below them come small API enums and one interface. Three
' LoadStatus enums give Allowed, AccessDenied and NotFound the same values 0 to 2, and
' APIEntityDetailStatus keeps that numbering while adding Unsupported and Failed. Keeping those
' numbers aligned matters wherever a status is compared or stored as a number. Most list values
' carry a t prefix, but several constant names do not match their values.
Namespace WJAPP.Framework
''' <summary>
''' Module members are shared and can be used without qualification anywhere WJAPP.Framework is
''' imported.
''' </summary>
Module AppConstants

    '//list names
    Public Const LIST_tUser As String = "tUser"
    ''' <summary>
    ''' Unlike most neighbours this value has no t prefix, so lookups must use the literal exactly
    ''' as written.
    ''' </summary>
    Public Const LIST_currentUser As String = "currentUser"
    Public Const LIST_tItem As String = "tItem"
    Public Const LIST_tService As String = "tService"
    Public Const LIST_tGLAccount As String = "tGLAccount"
    Public Const LIST_tClass As String = "tClass"
    Public Const LIST_tOffice As String = "tOffice"
    Public Const LIST_tDepartment As String = "tDepartment"
    Public Const LIST_tGLCompany As String = "tGLCompany"
    Public Const LIST_tGLCompanyMap As String = "tGLCompanyMap"
    Public Const LIST_tProjectStatus As String = "tProjectStatus"
    Public Const LIST_tProjectBillingStatus As String = "tProjectBillingStatus"
    Public Const LIST_tProjectType As String = "tProjectType"
    Public Const LIST_tClient As String = "tClient"
    Public Const LIST_tVendor As String = "tVendor"
    Public Const LIST_tSecurityGroup As String = "tSecurityGroup"
    Public Const LIST_tRptSecurityGroup As String = "tRptSecurityGroup"
    Public Const LIST_preferences As String = "preferences"
    Public Const LIST_timePreferences As String = "timePreferences"
    Public Const LIST_strings As String = "strings"
    Public Const LIST_tReport As String = "tReport"
    Public Const LIST_tReportGroup As String = "tReportGroup"
    Public Const LIST_dynamicReports As String = "dynamicReports"
    Public Const LIST_widgets As String = "widgets"
    ''' <summary>
    ''' The name and value differ here: LIST_timeZones holds "tTimeZone".
    ''' </summary>
    Public Const LIST_timeZones As String = "tTimeZone"
    Public Const LIST_tClientDivision As String = "tClientDivision"
    Public Const LIST_tClientProduct As String = "tClientProduct"
    Public Const LIST_listings As String = "listings"
    Public Const LIST_tFormTemplate As String = "tFormTemplate"
    Public Const LIST_cfFieldSets As String = "cfFieldSets"
    Public Const LIST_tCampaign As String = "tCampaign"
    Public Const LIST_tLaborBudget As String = "tLaborBudget"
    Public Const LIST_tLayout As String = "tLayout"
    Public Const LIST_tInvoiceTemplate As String = "tInvoiceTemplate"
    Public Const LIST_tEstimateTemplate As String = "tEstimateTemplate"
    ''' <summary>
    ''' From here several constant names drop the t while the value keeps it, for example
    ''' LIST_LeadOutcome is "tLeadOutcome".
    ''' </summary>
    Public Const LIST_LeadOutcome As String = "tLeadOutcome"
    Public Const LIST_LeadStage As String = "tLeadStage"
    Public Const LIST_LeadStatus As String = "tLeadStatus"
    Public Const LIST_CompanyType As String = "tCompanyType"
    Public Const LIST_PaymentTerms As String = "tPaymentTerms"
    Public Const LIST_PaymentTypes As String = "tPaymentType"
    Public Const LIST_CheckMethod As String = "tCheckMethod"
    Public Const LIST_tCheckFormat As String = "tCheckFormat"
    Public Const LIST_RequestDef As String = "tRequestDef"
    Public Const LIST_PurchaseOrderType As String = "tPurchaseOrderType"
    Public Const LIST_StandardText As String = "tStandardText"
    Public Const LIST_ActionLogActions As String = "ActionLogActions"
    Public Const LIST_ActionLogSection As String = "ActionLogSection"
    Public Const LIST_tTimeRateSheet As String = "tTimeRateSheet"
    Public Const LIST_tTimeRateSheetDetail As String = "tTimeRateSheetDetail"
    Public Const LIST_tTitleRateSheet As String = "tTitleRateSheet"
    Public Const LIST_tItemRateSheet As String = "tItemRateSheet"
    Public Const LIST_tItemRateSheetDetail As String = "tItemRateSheetDetail"
    Public Const LIST_tWorkType As String = "tWorkType"
    Public Const LIST_tTaskAssignmentType As String = "tTaskAssignmentType"
    Public Const LIST_tMasterTask As String = "tMasterTask"
    Public Const LIST_tMarketingList As String = "tMarketingList"
    Public Const LIST_tContactDatabase As String = "tContactDatabase"
    Public Const LIST_tSkill As String = "tSkill"
    Public Const LIST_tSkillSpecialty As String = "tSkillSpecialty"
    Public Const LIST_tCalendarType As String = "tCalendarType"
    Public Const LIST_tTeam As String = "tTeam"
    ''' <summary>
    ''' The value's casing differs from the name: "companyBlockoutDays" has a lower-case o.
    ''' </summary>
    Public Const LIST_companyBlockOutDays As String = "companyBlockoutDays"
    Public Const LIST_tUserService As String = "tUserService"
    ''' <summary>
    ''' Despite the t in its name, this holds "timesheets".
    ''' </summary>
    Public Const LIST_tUserTimesheets As String = "timesheets"
    Public Const LIST_tViewSecurityGroup As String = "tViewSecurityGroup"
    Public Const LIST_tDistributionGroup As String = "tDistributionGroup"
    Public Const LIST_tSource As String = "tSource"
    Public Const LIST_tActivityType As String = "tActivityType"
    Public Const LIST_tActivityStatus As String = "tActivityStatus"
    Public Const LIST_tCMFolderCompany As String = "tCMFolderCompany"
    Public Const LIST_tCMFolderContact As String = "tCMFolderContact"
    Public Const LIST_tCMFolderLead As String = "tCMFolderLead"
    Public Const LIST_tCMFolderOpportunity As String = "tCMFolderOpportunity"
    Public Const LIST_tCMFolderActivity As String = "tCMFolderActivity"
    Public Const LIST_tCalendarResource As String = "tCalendarResource"
    Public Const LIST_tLead As String = "tLead"
    Public Const LIST_tUserRole As String = "tUserRole"
    Public Const LIST_tCurrency As String = "tCurrency"
    Public Const LIST_tPublishCalendar As String = "tPublishCalendar"
    Public Const LIST_tColumnSet As String = "tColumnSet"
    Public Const LIST_tNotification As String = "tNotification"
    Public Const LIST_tSalesTax As String = "tSalesTax"
    Public Const LIST_tSyncFolder As String = "tSyncFolder"
    Public Const LIST_tTitle As String = "tTitle"
    Public Const LIST_tGLBudget As String = "tGLBudget"
    Public Const LIST_tAvalaraTaxCode As String = "tAvalaraTaxCode"

    ''' <summary>
    ''' Operation names for list item changes, all lower case. Any comparison against them must
    ''' match these exact strings.
    ''' </summary>
    Public Const LIST_ITEM_INSERT As String = "insert"
    Public Const LIST_ITEM_UPDATE As String = "update"
    Public Const LIST_ITEM_DELETE As String = "delete"
End Module
End Namespace

Namespace WJAPP.API
''' <summary>
''' Allowed is 0, so it is also the value of an unassigned variable of this type.
''' </summary>
Public Enum QuoteReplyLoadStatus
    Allowed = 0
    AccessDenied = 1
    NotFound = 2
End Enum
End Namespace

Namespace WJAPP.API
Public Enum ProjectSettingsLoadStatus
    Allowed = 0
    AccessDenied = 1
    NotFound = 2
End Enum
End Namespace

Namespace WJAPP.API
Public Enum ClientBillingLoadStatus
    Allowed = 0
    AccessDenied = 1
    NotFound = 2
End Enum
End Namespace

Namespace WJAPP.API
''' <summary>
''' Uses the same 0 to 2 meanings as the LoadStatus enums, with 3 and 4 added for unsupported and
''' failed lookups.
''' </summary>
Public Enum APIEntityDetailStatus
    Allowed = 0
    AccessDenied = 1
    NotFound = 2
    Unsupported = 3
    Failed = 4
End Enum
End Namespace

Namespace WJAPP.API
''' <summary>
''' With no explicit values, members number from 0 in declaration order, so reordering them changes
''' any stored numbers.
''' </summary>
Public Enum APIFieldSecuritySurface
    ApprovalDetail
    BillingWorksheetDetail
    ProjectSettings
    ClientBilling
End Enum
End Namespace

Namespace WJAPP.API
''' <summary>
''' Also numbered from 0 in declaration order, so inserting a member shifts the values after it.
''' </summary>
Public Enum APIFieldSecurityConditionKind
    Right
    BooleanPreference
    NonBlankPreference
    Customization
End Enum
End Namespace

Namespace WJAPP.API
''' <summary>
''' Friend limits this to the assembly. Values start at 1, so an unset variable holds 0, which
''' matches neither member.
''' </summary>
Friend Enum GetByType
    id = 1
    email = 2
End Enum
End Namespace

Namespace WJAPP.API
''' <summary>
''' Implementers decide whether one condition holds and record a failure message together with its
''' exception.
''' </summary>
Public Interface IAPIFieldSecurityContext
    Function Evaluate(ByVal condition As APIFieldSecurityCondition) As Boolean
    Sub LogFailure(ByVal message As String, ByVal exception As Exception)
End Interface
End Namespace
