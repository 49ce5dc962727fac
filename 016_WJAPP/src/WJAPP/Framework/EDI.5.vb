' Prepares import rows for remote save calls and supports their validation. A row's prefixed
' address columns are gathered into an address object and attached to a RemoteObjectRequest along
' with an update flag. Validation column maps are split by section into the shared header and
' detail label maps. Row errors collect in each row's "errors" list and set the shared hasErrors
' flag, while log messages go to remoteObjectHandler and u. Lookup functions turn an ImportType
' into entity names, key field names, ID field names and display labels, and the row-error helpers
' stamp each error with the entity for impType.
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports WJAPI.WebAPIWrapper
Imports WJAPI.DataTransform
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework
Partial Public Class EDI

    ' Used to store the mapping of field label to column name/alias.

    ' The combined imported data and the parsed & validated data.  We are merging
    ' them as much as possible in a design change.  This is the preferred data
    ' variable when it exists and contains values.

    ' Specifies the import type (billing items, contacts, vouchers, etc).  Parsing,
    ' validating, and sql generation use this value in many places.

    Private Sub updateAddress(ByRef req As GALTEVIO.Framework.RemoteObjectRequest, ByRef addr As ASObject, ByRef row As ASObject, ByVal addrType As String)
        ' ok, so in order for any of the address fields to be mapped to an import, at least one of the following columns must be populated
        ' (otherwise we presume the address is not included in the import) :
        '     Address1, Address2, Address3, City, State, PostalCode, Country,
        ' Note that we are NOT including [County] in this group!
        If row.ContainsKey(addrType + "Address1") Or _
        row.ContainsKey(addrType + "Address2") Or _
        row.ContainsKey(addrType + "Address3") Or _
        row.ContainsKey(addrType + "City") Or _
        row.ContainsKey(addrType + "State") Or _
        row.ContainsKey(addrType + "PostalCode") Or _
        row.ContainsKey(addrType + "Country") Then

            ' based on the address type, send a flag to the addend leg of SaveEmployeesImport
            Select Case addrType

                ' Each recognised prefix sends exactly one update flag, and PersonalWork and
                ' Business share "updateBusiness". Any other prefix still passes the column check
                ' above and has its fields copied into addr below. It gets no flag, though, and no
                ' address parameter is added to req.
                Case "PersonalWork", "Business"

                    req.addParam("updateBusiness", True)

                Case "Company"

                    req.addParam("updateCompany", True)

                Case "Home"

                    req.addParam("updateHome", True)

                Case "Other"

                    req.addParam("updateOther", True)
            End Select

            ' add a key & name pair to the address
            If Not addr.ContainsKey("AddressKey") Then
                ' The key 0 and the name are written only when addr has no AddressKey yet, so an
                ' addr reused across calls keeps its first name. For every prefix, not only
                ' Company, the name is built from the row's CompanyAddressName column, passed to
                ' u.OverrideBlank together with addrType.
                addr.Add("AddressKey", 0)
                addr.Add("AddressName", u.OverrideBlank(row("CompanyAddressName"), addrType))
            End If

            ' Each call reads the prefixed row column into the unprefixed address field. For
            ' example, with addrType "Home" the column "HomeCity" feeds addr "City". County is not
            ' copied here, which matches the rule above that it does not trigger the mapping.
            updateSingleField(row, addr, addrType + "Address1", "Address1")
            updateSingleField(row, addr, addrType + "Address2", "Address2")
            updateSingleField(row, addr, addrType + "Address3", "Address3")
            updateSingleField(row, addr, addrType + "City", "City")
            updateSingleField(row, addr, addrType + "State", "State")
            updateSingleField(row, addr, addrType + "PostalCode", "PostalCode")
            updateSingleField(row, addr, addrType + "Country", "Country")

            Select Case addrType

                ' PersonalWork is sent under the same "businessAddress" parameter as Business.
                ' Only its AddressName changes: "Personal Work" replaces whatever name was set
                ' above.
                Case "PersonalWork"
                    ' re-label the address
                    addr("AddressName") = "Personal Work"
                    req.addParam("businessAddress", addr)

                Case "Business"

                    req.addParam("businessAddress", addr)

                Case "Company"
                    ' check to see if we're updating
                    If Not row("_updateMode") Then
                        addr.Add("MainAddress", True)
                    End If
                    req.addParam("companyAddress", addr)

                Case "Home"

                    req.addParam("homeAddress", addr)

                Case "Other"

                    req.addParam("otherAddress", addr)
            End Select


        End If

    End Sub


    ' Fills columnMapValidationHeader and columnMapValidationDetail from the validation
    ' column map: each key is mapped to its label, in the detail map when its section is
    ' "detail" and in the header map otherwise.
    Private Sub createColumnMaps(ByVal validationColumnMap As Hashtable)

        ' Every value in validationColumnMap is assigned to a Hashtable and read for "label", so
        ' each value must be a Hashtable holding that entry.
        Dim dict As Hashtable
        Dim de As DictionaryEntry

        For Each de In validationColumnMap
            dict = de.Value
            If dict.ContainsKey("section") Then
                ' For example, an entry "Amount" with section "detail" goes to the detail map,
                ' while "Name" with section "header" and "Date" with no section go to the header
                ' map. Entries that have a section use Hashtable.Add without a check, so the
                ' target map must not already hold that key. Only section-less keys are guarded by
                ' the Contains test.
                If dict("section") = "detail" Then
                    columnMapValidationDetail.Add(de.Key, dict("label"))
                Else
                    columnMapValidationHeader.Add(de.Key, dict("label"))
                End If
            Else
                If Not columnMapValidationHeader.Contains(de.Key) Then
                    columnMapValidationHeader.Add(de.Key, dict("label"))
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds only entries whose section is "detail" and whose key is not yet in the detail map, so a
    ''' further column map can be merged after createColumnMaps without duplicate-key failures.
    ''' Header entries and entries with no section are ignored, and the header map is left
    ''' unchanged.
    ''' </summary>
    Private Sub appendDetailColumnMaps(ByVal validationColumnMap As Hashtable)

        Dim dict As Hashtable
        Dim de As DictionaryEntry

        For Each de In validationColumnMap
            dict = de.Value
            If dict.ContainsKey("section") Then
                If dict("section") = "detail" Then
                    If Not columnMapValidationDetail.Contains(de.Key) Then
                        columnMapValidationDetail.Add(de.Key, dict("label"))
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds entry to the errors array in the given row
    ''' </summary>
    ''' <param name="row">Reference to the changeset row</param>
    ''' <param name="errorText">Error message to add</param>
    Private Sub addRowError(ByRef row As ASObject, ByVal errorText As String, Optional ByVal rowindexOrKey As Long = 0)

        ' The errors list is created on the first error, so rows without errors carry no "errors"
        ' key. An existing "errors" value must be an ArrayList for the assignment to list to work.
        If Not row.ContainsKey("errors") Then
            row("errors") = New ArrayList
        End If

        Dim errorObj As New ASObject

        Dim list As ArrayList = row("errors")
        ' Each error holds the message, the entity for impType with the default usage, and
        ' rowIndex as passed by the caller. The entity is "" for types such as Departments that
        ' have no Unspecified name. rowIndex is 0 when omitted and is not read from the row.
        errorObj.Add("message", errorText)

        ' this is probably redundant information stored in the row... but lets include it anyhow
        errorObj.Add("entity", Me.GetEntity(impType))

        ' yuck - we need to learn to put entities in their own error files
        errorObj.Add("rowIndex", rowindexOrKey)

        ' ChildGridKey is copied only when the row has one; otherwise the error object has no such
        ' key.
        If row.ContainsKey("ChildGridKey") Then
            errorObj.Add("ChildGridKey", row("ChildGridKey"))
        End If

        list.Add(errorObj)

        ' hasErrors is set to True and not cleared by this method, so it stays True for every
        ' later row once any error is recorded.
        hasErrors = True

    End Sub

    ''' <summary>
    ''' Same structure as addRowError, but the message and field are taken from errorObject. Any
    ''' other keys in errorObject are not copied.
    ''' </summary>
    Private Sub addRowErrorObject(ByRef row As ASObject, ByVal errorObject As ASObject, Optional ByVal rowindexOrKey As Long = 0)

        If Not row.ContainsKey("errors") Then
            row("errors") = New ArrayList
        End If

        Dim errorObj As New ASObject

        Dim list As ArrayList = row("errors")

        errorObj.Add("message", errorObject("message"))
        errorObj.Add("field", errorObject("field"))

        ' this is probably redundant information stored in the row... but lets include it anyhow
        errorObj.Add("entity", Me.GetEntity(impType))

        ' yuck - we need to learn to put entities in their own error files
        errorObj.Add("rowIndex", rowindexOrKey)

        If row.ContainsKey("ChildGridKey") Then
            errorObj.Add("ChildGridKey", row("ChildGridKey"))
        End If

        list.Add(errorObj)

        hasErrors = True

    End Sub


    ''' <summary>
    ''' Writes error messages to the imports log
    ''' </summary>
    Private Sub appendError(ByVal message As String, Optional ByVal entity As String = "", Optional ByVal rowindex As Long = 0, Optional ByVal errorType As String = "")

        ' With no remoteObjectHandler the method returns before u.ErrorAdd as well, so the message
        ' reaches neither target.
        If remoteObjectHandler Is Nothing Then
            Exit Sub
        End If

        ' The handler receives the entity, row index and error type, while u.ErrorAdd receives
        ' only the message.
        remoteObjectHandler.appendError(message, entity, rowindex, errorType)
        u.ErrorAdd(message)

    End Sub

    ''' <summary>
    ''' Gets the entity name for a given import type
    ''' </summary>
    Private Function GetEntity(ByVal ImportType As ImportType, Optional EntityUseage As EntityUsage = EntityUsage.Unspecified) As String

        ' The result depends on both the type and EntityUseage, and case matters: Contacts yield
        ' "Contact", "contactData" or "ContactData" depending on usage. Types not listed, and
        ' usages with no matching branch, fall through to the final empty string.
        Select Case ImportType

            Case EDI.ImportType.Address
                Return "address"

            Case EDI.ImportType.BillingItems
                ' Both branches return "table", so BillingItems gives "table" for every usage.
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "table"
                End Select
            Case EDI.ImportType.BillingSchedules
                Return "billingSchedule"

            Case EDI.ImportType.Campaign
                Select Case EntityUseage
                    ' CustomFieldsDetail returns the marker "NotSupported", not an empty string.
                    Case EntityUsage.CustomFieldsDetail
                        Return "NotSupported"
                    Case Else
                        Return "campaign"
                End Select

            Case EDI.ImportType.Conversations
                Return "data"

            Case EDI.ImportType.Receipts
                Return "receipt"

            Case EDI.ImportType.Contacts
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        ' Import custom fields use "Contact"
                        Return "Contact"
                    Case EntityUsage.Update
                        Return "contactData"
                    Case Else
                        ' Not sure if both contactData & data are used...
                        Return "ContactData"
                End Select

            Case EDI.ImportType.Deliverables
                Return "deliverable"

            Case EDI.ImportType.Departments
                ' Lookup tables such as Departments, Teams, Offices and SalesTax follow one
                ' pattern. GetData gives "table", Update gives the entity name, and every other
                ' usage, including the default Unspecified, gives "".
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "Department"
                    Case Else
                        Return ""
                End Select

            Case EDI.ImportType.FinancialBudgets
                Return "item"

            Case EDI.ImportType.LaborBudgets
                Return "item"

            Case EDI.ImportType.Opportunities
                Select Case EntityUseage
                    Case EntityUsage.Update
                        Return "opportunity"
                    Case EntityUsage.CustomFields
                        Return "Lead"
                    Case Else
                        Return "Opportunity"
                End Select

            ' The four item types share one mapping: "table" for GetData and "Item" otherwise.
            Case EDI.ImportType.ExpenseReportItems, EDI.ImportType.PurchaseItems, EDI.ImportType.BroadcastItems, EDI.ImportType.PrintItems
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "Item"
                End Select

            Case EDI.ImportType.Projects, EDI.ImportType.ProjectUpdate
                Select Case EntityUseage
                    ' CustomFields and CustomFieldsHeader both give "Project", GetData gives
                    ' "tProject", and the default is lowercase "project". ProjectUpdate maps
                    ' exactly as Projects.
                    Case EntityUsage.CustomFields, EntityUsage.CustomFieldsHeader
                        ' Import custom fields use "Project"
                        Return "Project"
                    Case EntityUsage.CustomFieldsDetail
                        Return "NotSupported"
                    Case EntityUsage.GetData
                        Return "tProject"
                    Case Else
                        ' Not sure if we use both "project" & "Project"
                        Return "project"
                End Select

            Case EDI.ImportType.Request
                Return "request"

            Case EDI.ImportType.GLAccounts
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "GLAccount"
                End Select

            Case EDI.ImportType.GLCompanies
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "glCompany"
                End Select

            Case EDI.ImportType.TimeSheets
                Return "timeEntry"

            Case EDI.ImportType.GLClasses
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "GLClass"
                    Case Else
                        Return ""
                End Select

            Case EDI.ImportType.Teams
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "Team"
                    Case Else
                        Return ""
                End Select

            Case EDI.ImportType.Offices
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "Office"
                    Case Else
                        Return ""
                End Select


            Case EDI.ImportType.SalesTax
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "SalesTax"
                    Case Else
                        Return ""
                End Select


            Case EDI.ImportType.ProjectStatus
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "ProjectStatus"
                    Case Else
                        Return ""
                End Select


            Case EDI.ImportType.ProjectBillingStatus
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "ProjectBillingStatus"
                    Case Else
                        Return ""
                End Select

            Case EDI.ImportType.ProjectTasks

                Return "task"

            Case EDI.ImportType.PaymentTerms
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "TermsDescription"
                    Case Else
                        Return ""
                End Select

            Case EDI.ImportType.ProjectEstimates
                Return "header"

            Case EDI.ImportType.ExpenseReports
                Return "header"

            Case EDI.ImportType.ProjectTypes
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "ProjectType"
                    Case Else
                        Return ""
                End Select

            Case EDI.ImportType.Publication
                Return "publication"


            Case EDI.ImportType.MiscProjectCosts
                Return "misccost"

            Case EDI.ImportType.Employees
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Employees"
                    Case Else
                        Return "employee"
                End Select

            Case EDI.ImportType.JournalEntries
                Return "JournalEntry"

            Case EDI.ImportType.Vouchers
                ' This inner Select has no Case Else, so any other usage, including Unspecified,
                ' leaves it and reaches the final Return "". The same holds for the purchase order
                ' group and MediaMarkets below. For example, addRowError on a Vouchers import
                ' stamps entity "".
                Select Case EntityUseage
                    Case EntityUsage.Update
                        Return "Voucher"
                    Case EntityUsage.CustomFieldsHeader
                        Return "PO_Header"
                    Case EntityUsage.CustomFieldsDetail
                        Return "PO_Detail"
                End Select

            Case EDI.ImportType.MediaPlans
                Return "MediaPlan"

            Case EDI.ImportType.MediaPlanVouchers
                Return "MediaPlanVoucher"

            Case EDI.ImportType.MediaPlanRelease
                Return "MediaPlanRelease"

            Case EDI.ImportType.Invoices
                Return "Invoice"

            Case EDI.ImportType.Companies
                ' Companies give "Company" for custom fields and "companyData" for updates.
                ' Otherwise they give "data", the same name that Conversations return.
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Company"
                    Case EntityUsage.Update
                        Return "companyData"
                    Case Else
                        Return "data"
                End Select

            Case EDI.ImportType.Activities
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Activity"
                    Case Else
                        Return "activity"
                End Select

            Case EDI.ImportType.Todos
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Activity"
                    Case Else
                        Return "todo"
                End Select

            Case EDI.ImportType.Services
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "services"
                End Select

            Case EDI.ImportType.PurchaseOrders, EDI.ImportType.InsertionOrders, EDI.ImportType.BroadcastOrder
                Select Case EntityUseage
                    Case EntityUsage.Update
                        Return "PurchaseOrder"
                    Case EntityUsage.CustomFieldsHeader
                        Return "PO_Header"
                    Case EntityUsage.CustomFieldsDetail
                        Return "PO_Detail"
                End Select

            Case EDI.ImportType.ItemRateSheets
                Return "rateSheet"

            Case EDI.ImportType.ServiceRateSheets
                Return "rateSheet"

            Case EDI.ImportType.TitleRateSheets
                Return "rateSheet"

            Case EDI.ImportType.StandardText
                Return "standardText"

            Case EDI.ImportType.VendorPayments
                Return "payment"

            Case EDI.ImportType.ProjectSpecSheets
                Return "specSheet"

            Case EDI.ImportType.RequestSpecSheets
                Return "specSheet"

            Case EDI.ImportType.Retainer
                Return "retainer"

            Case EDI.ImportType.Station
                Return "station"

            Case EDI.ImportType.Leads
                ' Leads use three custom-field usages: CustomFields, CustomFields2 and
                ' CustomFields3 return "Lead", "Company" and "Contact" respectively.
                Select Case EntityUseage
                    Case EntityUsage.CustomFields
                        Return "Lead"
                    Case EntityUsage.CustomFields2
                        Return "Company"
                    Case EntityUsage.CustomFields3
                        Return "Contact"
                    Case Else
                        Return "lead"
                End Select

            Case EDI.ImportType.CreditCardCharges
                Return "header"

            Case EDI.ImportType.CreditCardTransactions
                Return "CreditCardTrans"

            Case EDI.ImportType.MediaMarkets
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "MediaMarket"
                End Select

            Case EDI.ImportType.CompanyTypes
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "CompanyType"
                    Case Else
                        Return ""
                End Select


            Case EDI.ImportType.BillingGroups
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case EntityUsage.Update
                        Return "billingGroup"
                    Case Else
                        Return ""
                End Select

            Case EDI.ImportType.Titles
                Select Case EntityUseage
                    Case EntityUsage.GetData
                        Return "table"
                    Case Else
                        Return "TitleName"
                End Select

            Case EDI.ImportType.Time

                Return "time"

        End Select

        ' Reached for unlisted types and for inner Selects with no matching case, so callers get
        ' "" rather than Nothing.
        Return ""

    End Function

    ''' <summary>
    ''' Gets the entity's primary key field for a given import type
    ''' </summary>
    Private Function GetEntityKeyField(ByVal ImportType As ImportType, Optional ByVal Scope As ValidationScope = ValidationScope.AllFields) As String

        ' Scope changes the result only for JournalEntries, Vouchers, MediaPlans,
        ' MediaPlanVouchers, MediaPlanRelease and Invoices; every other type ignores it.
        Select Case ImportType

            Case EDI.ImportType.ActivityTypes
                Return "ActivityTypeKey"

            Case EDI.ImportType.Address
                Return "AddressKey"

            Case EDI.ImportType.Leads
                Return "LeadKey"

            Case EDI.ImportType.BillingItems
                Return "WorkTypeKey"

            Case EDI.ImportType.Campaign
                Return "CampaignKey"

            Case EDI.ImportType.Receipts
                Return "CheckKey"

            Case EDI.ImportType.Companies
                Return "CompanyKey"

            Case EDI.ImportType.Conversations
                Return "ActivityKey"

            Case EDI.ImportType.CreditCardCharges
                Return "VoucherKey"

            Case EDI.ImportType.Departments
                Return "DepartmentKey"

            Case EDI.ImportType.Deliverables
                Return "DeliverableKey"

            Case EDI.ImportType.Projects, EDI.ImportType.ProjectUpdate
                Return "ProjectKey"

            Case EDI.ImportType.ExpenseReportItems, EDI.ImportType.PurchaseItems, EDI.ImportType.BroadcastItems, EDI.ImportType.PrintItems
                Return "ItemKey"

            Case EDI.ImportType.GLAccounts
                Return "GLAccountKey"

            Case EDI.ImportType.GLCompanies
                Return "GLCompanyKey"

            Case EDI.ImportType.GLClasses
                Return "ClassKey"

            Case EDI.ImportType.InsertionOrders
                Return "PurchaseOrderKey"

            Case EDI.ImportType.ItemRateSheets
                ' Several returned names start lowercase, such as "itemRateSheetKey",
                ' "specSheetKey", "requestKey", "stationKey", "contactKey" and
                ' "serviceRateSheetKey". They are returned with exactly this casing.
                Return "itemRateSheetKey"

            Case EDI.ImportType.FinancialBudgets
                Return "GLBudgetKey"

            Case EDI.ImportType.LaborBudgets
                Return "LaborBudgetKey"

            Case EDI.ImportType.Offices
                Return "OfficeKey"

            Case EDI.ImportType.Opportunities
                ' Opportunities share "LeadKey" with Leads.
                Return "LeadKey"

            Case EDI.ImportType.PaymentTerms
                Return "PaymentTermsKey"

            Case EDI.ImportType.ProjectSpecSheets
                Return "specSheetKey"

            Case EDI.ImportType.ProjectStatus
                Return "ProjectStatusKey"

            Case EDI.ImportType.ProjectBillingStatus
                Return "ProjectBillingStatusKey"

            Case EDI.ImportType.ProjectTypes
                Return "ProjectTypeKey"

            Case EDI.ImportType.PurchaseOrders
                Return "PurchaseOrderKey"

            Case EDI.ImportType.Publication
                Return "PublicationKey"

            Case EDI.ImportType.Request
                Return "requestKey"

            Case EDI.ImportType.RequestSpecSheets
                Return "specSheetKey"

            Case EDI.ImportType.Retainer
                Return "RetainerKey"

            Case EDI.ImportType.SalesTax
                Return "SalesTaxKey"

            Case EDI.ImportType.Services
                Return "ServiceKey"

            Case EDI.ImportType.Station
                Return "stationKey"

            Case EDI.ImportType.Teams
                Return "TeamKey"

            Case EDI.ImportType.TimeSheets
                Return "TimeKey"

            Case EDI.ImportType.MiscProjectCosts
                Return "MiscCostKey"

            Case EDI.ImportType.Contacts
                Return "contactKey"

            Case EDI.ImportType.Employees
                Return "UserKey"

            Case EDI.ImportType.JournalEntries
                ' JournalEntries treat the default AllFields as detail, so only HeaderOnly gives
                ' JournalEntryKey. The header/detail types below do the reverse and give the
                ' detail key only for DetailOnly. For example, Vouchers with AllFields gives
                ' "VoucherKey".
                If Scope = ValidationScope.HeaderOnly Then
                    Return "JournalEntryKey"
                Else
                    Return "JournalEntryDetailKey"
                End If

            Case EDI.ImportType.CompanyTypes
                Return "CompanyTypeKey"

            Case EDI.ImportType.BillingGroups
                Return "BillingGroupKey"

            Case EDI.ImportType.Titles
                Return "TitleKey"

            Case EDI.ImportType.Vouchers
                If Scope = ValidationScope.DetailOnly Then
                    Return "VoucherDetailKey"
                Else
                    Return "VoucherKey"
                End If

            Case EDI.ImportType.MediaPlans
                If Scope = ValidationScope.DetailOnly Then
                    Return "MediaPlanDetailKey"
                Else
                    Return "MediaPlanKey"
                End If

            Case EDI.ImportType.MediaPlanVouchers
                If Scope = ValidationScope.DetailOnly Then
                    Return "MediaPlanVoucherDetailKey"
                Else
                    Return "MediaPlanVoucherKey"
                End If

            Case EDI.ImportType.MediaPlanRelease
                ' MediaPlanRelease detail rows use the same "MediaPlanDetailKey" as MediaPlans,
                ' while its header key is its own.
                If Scope = ValidationScope.DetailOnly Then
                    Return "MediaPlanDetailKey"
                Else
                    Return "MediaPlanReleaseKey"
                End If

            Case EDI.ImportType.Invoices
                If Scope = ValidationScope.DetailOnly Then
                    Return "InvoiceDetailKey"
                Else
                    Return "InvoiceKey"
                End If

            Case EDI.ImportType.ServiceRateSheets
                Return "serviceRateSheetKey"

            Case EDI.ImportType.ProjectStaffRates
                Return "AssignmentKey"

            ' All these types use the generic "LineKey", which is also the fallback below, so
            ' listing a type here gives the same result as leaving it out. BroadcastOrder lands
            ' here, although InsertionOrders and PurchaseOrders return "PurchaseOrderKey".
            Case EDI.ImportType.ContactHistory _
                 , EDI.ImportType.ProjectTasks _
                 , EDI.ImportType.ProjectCreativeBriefs _
                 , EDI.ImportType.ProjectEstimates _
                 , EDI.ImportType.ProjectChangeOrders _
                 , EDI.ImportType.ReportTitles _
                 , EDI.ImportType.VendorPayments _
                 , EDI.ImportType.ExpenseReports _
                 , EDI.ImportType.Classes _
                 , EDI.ImportType.Calendar _
                 , EDI.ImportType.ProjectTaskAssignments _
                 , EDI.ImportType.Activities _
                 , EDI.ImportType.ReportGroups _
                 , EDI.ImportType.OpportunityStages _
                 , EDI.ImportType.OpportunityStatus _
                 , EDI.ImportType.OpportunityOutcome _
                 , EDI.ImportType.CalendarTypes _
                 , EDI.ImportType.CalendarResources _
                 , EDI.ImportType.UserRoles _
                 , EDI.ImportType.Sources _
                 , EDI.ImportType.PaymentMethods _
                 , EDI.ImportType.WriteOffReasons _
                 , EDI.ImportType.StandardText _
                 , EDI.ImportType.MediaMarkets _
                 , EDI.ImportType.CreditCardTransactions _
                 , EDI.ImportType.CurrencyRates _
                 , EDI.ImportType.TitleRateSheets _
                 , EDI.ImportType.TitleServices _
                 , EDI.ImportType.RequestRejectReasons _
                 , EDI.ImportType.Calendar454 _
                 , EDI.ImportType.AddMultiple _
                 , EDI.ImportType.MarketingGroups _
                 , EDI.ImportType.Time _
                 , EDI.ImportType.BroadcastOrder

                Return "LineKey"

        End Select

        ' The function never returns an empty string, because any type without its own key field
        ' gets "LineKey".
        Return "LineKey"

    End Function

    ''' <summary>
    ''' Gets the entity's primary ID field for a given import type
    ''' </summary>
    Private Function GetEntityID(ByVal ImportType As ImportType) As String

        ' Returns the ID column for each listed type, or "" for any other. Only Projects is
        ' listed, so ProjectUpdate gets "". Contacts and Employees share "UserID".
        Select Case ImportType

            Case EDI.ImportType.SalesTax
                Return "SalesTaxID"

            Case EDI.ImportType.Services
                Return "ServiceCode"


            Case EDI.ImportType.ExpenseReportItems, EDI.ImportType.PurchaseItems, EDI.ImportType.BroadcastItems, EDI.ImportType.PrintItems
                Return "ItemID"

            Case EDI.ImportType.BillingItems
                Return "WorkTypeID"

            Case EDI.ImportType.Projects
                Return "ProjectNumber"

            Case EDI.ImportType.GLAccounts
                Return "AccountNumber"

            Case EDI.ImportType.GLCompanies
                Return "GLCompanyID"

            Case EDI.ImportType.GLClasses
                Return "ClassID"

            Case EDI.ImportType.Departments
                Return "DepartmentName"

            Case EDI.ImportType.Teams
                Return "TeamName"

            Case EDI.ImportType.Offices
                Return "OfficeID"

            Case EDI.ImportType.PaymentTerms
                Return "TermsDescription"

            Case EDI.ImportType.ProjectStatus
                Return "ProjectStatusID"

            Case EDI.ImportType.ProjectBillingStatus
                Return "ProjectBillingStatusID"

            Case EDI.ImportType.ProjectTypes
                Return "ProjectTypeName"

            Case EDI.ImportType.Contacts, EDI.ImportType.Employees
                Return "UserID"

            Case EDI.ImportType.CompanyTypes
                Return "CompanyTypeName"

            Case EDI.ImportType.BillingGroups
                Return "BillingGroupID"

            Case EDI.ImportType.Titles
                Return "TitleID"

        End Select

        ' Every type not listed above, ProjectUpdate included, reaches this line and gets the
        ' empty string.
        Return ""

    End Function

    ''' <summary>
    ''' Gets the entity's primary "alias" ID field for a given import type
    ''' </summary>
    Private Function GetAliasEntityID(ByVal ImportType As ImportType) As String

        ' Returns the display label that pairs with GetEntityID's column for the same type. For
        ' example, SalesTax gives "SalesTaxID" there and "Sales Tax ID" here. The two lists
        ' differ: CompanyTypes has an ID column there but no label here, so it gets "".
        Select Case ImportType

            Case EDI.ImportType.SalesTax
                Return "Sales Tax ID"

            Case EDI.ImportType.Services
                Return "Service Code"

            Case EDI.ImportType.ExpenseReportItems, EDI.ImportType.PurchaseItems, EDI.ImportType.BroadcastItems, EDI.ImportType.PrintItems
                Return "ItemID"

            Case EDI.ImportType.BillingItems
                ' Some labels are shared: BillingItems and Titles both use "ID", ProjectStatus and
                ' ProjectBillingStatus both use "Status ID", and the item types reuse "ItemID"
                ' unchanged. A label alone therefore does not identify the import type.
                Return "ID"

            Case EDI.ImportType.Projects
                Return "Project Number"

            Case EDI.ImportType.GLAccounts
                Return "Account Number"

            Case EDI.ImportType.GLCompanies
                Return "GL Company ID"

            Case EDI.ImportType.GLClasses
                Return "Class ID"

            Case EDI.ImportType.Departments
                Return "Department Name"

            Case EDI.ImportType.Teams
                Return "Team Name"

            Case EDI.ImportType.Offices
                Return "Office ID"

            Case EDI.ImportType.PaymentTerms
                Return "Payment Term"

            Case EDI.ImportType.ProjectStatus
                Return "Status ID"

            Case EDI.ImportType.ProjectBillingStatus
                Return "Status ID"

            Case EDI.ImportType.ProjectTypes
                Return "Project Type"

            Case EDI.ImportType.Contacts, EDI.ImportType.Employees
                Return "User ID"

            Case EDI.ImportType.BillingGroups
                Return "Billing Group ID"

            Case EDI.ImportType.Titles
                Return "ID"

        End Select

        ' Unlisted types get "", including ProjectUpdate and CompanyTypes.
        Return ""

    End Function

End Class
End Namespace
