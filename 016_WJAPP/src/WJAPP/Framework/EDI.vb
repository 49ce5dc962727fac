' Holds the settings and state for one import run. The constructor stores the company and user
' keys, calls LoadUser on the session field and builds two request objects. It then creates one
' entity module chosen by the ImportType and keeps it in the late-bound entityModule field. The
' write-only properties set how text is split (qualifier, field delimiter and line delimiter),
' plus the file name and time zone index, each kept in a private field. Any exception raised
' during construction is passed to appendError instead of being thrown, so construction does not
' fail on it and entityModule may be left as Nothing.
Imports GALTEVIO.Framework.Web
Imports System.Diagnostics
Namespace WJAPP.Framework
Partial Public Class EDI
    Inherits GALTEVIO.Framework.Utilities
#Region "Properties / Memeber Variables"
    Public s As New GALTEVIO.Framework.DBSession
    Public remoteObjectHandler As GALTEVIO.Framework.RemoteObjectHandler
    Public inclFieldNames As String
    Public importColumnMap As Hashtable
    Public importColumnCount As Integer
    Public importDataArray As Array
    Public parentChildMode As Boolean
    Public linkField As String
    Public headerFields As Array
    Public DetailObjectName As String = ""


    Private u As New GALTEVIO.Framework.Utilities
    Private v As GALTEVIO.Framework.Validation

    ''' <summary>
    ''' These two maps are created up front, unlike columnTranslation and validateRowMap below, so
    ''' they start empty rather than as Nothing.
    ''' </summary>
    Public columnMapValidationHeader As New Hashtable
    Public columnMapValidationDetail As New Hashtable
    Private columnTranslation As Hashtable
    Private columnMapCnt As Integer
    Private validateRowMap As Hashtable
    Private entityKeys As New Hashtable
    Private entityKey As Long
    Private resp As com.TheSilentGroup.Fluorine.ASObject
    Private req As GALTEVIO.Framework.RemoteObjectRequest
    Private reqExisting As GALTEVIO.Framework.RemoteObjectRequest
    ''' <summary>
    ''' The array is declared with upper bound 100, so it has 101 slots, with indexes 0 through 100.
    ''' </summary>
    Private itemAddress(100) As Object
    ''' <summary>
    ''' Starts False, and nothing in the constructor changes it.
    ''' </summary>
    Private hasErrors As Boolean = False
    Private contactModule As Modules.CM.Contact
    Private companyModule As Modules.CM.Company
    Private opportunityModule As Modules.CM.Opportunity
    Private activityModule As Modules.CM.Activity
    Private d As New GALTEVIO.Framework.DAL
    Private ds As System.Data.DataSet
    Private dr As DataRow
    Private f As New GALTEVIO.Framework.Functions
    Private companyKey As Long
    Private userKey As Long
    ''' <summary>
    ''' The qualifier starts as a double quote with useTextQualifier True, and the StringQualifier
    ''' property changes both together.
    ''' </summary>
    Private ksStringQualifier As String = Chr(34)
    Private ksDelimiter As String = ","
    ''' <summary>
    ''' Rows are separated by CR+LF by default, and LineDelimiter can replace this with any string.
    ''' </summary>
    Private ksLineDelimiter As String = vbCrLf
    ''' <summary>
    ''' HTML line break markup, kept apart from ksLineDelimiter; none of the setters here change it.
    ''' </summary>
    Private ksCrLf As String = "<BR>"
    Private kiLineNumber As Integer = 0
    Private data As DataTable
    Private dtHeader As DataTable
    Private dtDetail As DataTable
    Private numTitles As Integer
    Private fileName As String = ""
    Private conn As String
    Private useTextQualifier As Boolean = True
    Private timeZoneIndex As Integer = 35
    Private CFH As GALTEVIO.Framework.CustomFields
    Private CFD As GALTEVIO.Framework.CustomFields
    Private newCustomFieldKey As Long
    Private CFchangedValuesList As List(Of String)
    Private entityModule As Object
    ''' <summary>
    ''' Set in the constructor to the requested import type, so the chosen kind is still known after
    ''' entityModule has been created.
    ''' </summary>
    Private impType As ImportType

    ''' <summary>
    ''' These write-only setters change the stored key after construction, but req and reqExisting
    ''' were already built from the constructor's keys and are not rebuilt here.
    ''' </summary>
    Public WriteOnly Property ImportCompanyKey() As Long
        Set(ByVal value As Long)
            companyKey = value
        End Set
    End Property
    Public WriteOnly Property ImportUserKey() As Long
        Set(ByVal value As Long)
            userKey = value
        End Set
    End Property
    Public WriteOnly Property ImportFileName() As String
        Set(ByVal value As String)
            fileName = value
        End Set
    End Property
    Public WriteOnly Property ImportTimeZoneIndex() As Integer
        Set(ByVal value As Integer)
            timeZoneIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Only 1 and 2 are handled: 1 turns qualifying off and empties the qualifier, and 2 restores
    ''' the double quote. Any other value, such as 0, leaves both fields as they were.
    ''' </summary>
    Public WriteOnly Property StringQualifier() As Short
        Set(ByVal value As Short)
            Select Case value
                Case 1
                    useTextQualifier = False
                    ksStringQualifier = ""
                Case 2
                    useTextQualifier = True
                    ksStringQualifier = Chr(34)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Sets only the flag, not the qualifier character. Assigning True after StringQualifier = 1
    ''' gives useTextQualifier True with an empty ksStringQualifier, and whichever setter runs last
    ''' decides the flag.
    ''' </summary>
    Public WriteOnly Property ImportUseTextQualifier() As Boolean
        Set(ByVal value As Boolean)
            useTextQualifier = value
        End Set
    End Property
    ''' <summary>
    ''' Maps codes to separators: 1 is a comma, 2 an asterisk and 3 a tab. Any other value, for
    ''' example 0 or 7, falls back to a comma.
    ''' </summary>
    Public WriteOnly Property Delimiter() As Short
        Set(ByVal value As Short)
            Select Case value
                Case 1
                    ksDelimiter = ","
                Case 2
                    ksDelimiter = "*"
                Case 3
                    ksDelimiter = vbTab
                Case Else
                    ksDelimiter = ","
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Stored without checks, so an empty string or Nothing is kept as given.
    ''' </summary>
    Public WriteOnly Property LineDelimiter() As String
        Set(ByVal value As String)
            ksLineDelimiter = value
        End Set
    End Property
#End Region
    Public Sub New(ByVal importFunction As ImportType, ByVal companyKey As Long, ByVal userKey As Long)
        Try
            ' Me. is needed because the parameters share the fields' names; without it the
            ' assignments would only change the parameters and leave the fields at zero.
            Me.companyKey = companyKey
            Me.userKey = userKey
            s.LoadUser(userKey, False)
            ' Two separate instances are created from the same keys, so changing one does not
            ' affect the other.
            req = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            reqExisting = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            impType = importFunction
            ' There is no Case Else, so an ImportType not listed here leaves entityModule as
            ' Nothing while impType still records the requested type.
            Select Case importFunction
                Case ImportType.Activities
                    entityModule = New Modules.CM.Activity()
                Case ImportType.AddMultiple
                    entityModule = New Modules.CM.AddMultiple()
                Case ImportType.BillingSchedules
                    entityModule = New Modules.Projects.BillingSchedule()
                Case ImportType.BroadcastOrder
                    entityModule = New Modules.Media.BroadcastOrder(True)
                Case ImportType.Campaign
                    entityModule = New Modules.Campaigns.Setup(True)
                Case ImportType.Companies
                    entityModule = New Modules.CM.Company()
                    ' Set through late binding because entityModule is typed Object. Only the
                    ' Companies branch sets sendNotifications.
                    entityModule.sendNotifications = False
                Case ImportType.Contacts
                    entityModule = New Modules.CM.Contact()
                Case ImportType.Conversations
                    entityModule = New Modules.Projects.Diary()
                Case ImportType.CreditCardCharges
                    entityModule = New Modules.Purchasing.CreditCard()
                Case ImportType.CreditCardTransactions
                    entityModule = New Modules.Purchasing.CreditCardEntry(True)
                Case ImportType.Deliverables
                    entityModule = New Modules.Projects.Deliverables()
                Case ImportType.Employees
                    entityModule = New Modules.Admin.Employee(True)
                Case ImportType.ExpenseReports
                    entityModule = New Modules.User.ExpenseReport(True)
                Case ImportType.FinancialBudgets
                    entityModule = New Modules.GL.FinancialBudgets
                Case ImportType.GLAccounts
                    entityModule = New Modules.Admin.GL()
                Case ImportType.GLCompanies
                    entityModule = New MELVOTRO.Modules.Admin.GL.GLCompany()
                Case ImportType.InsertionOrders
                    entityModule = New Modules.Media.InsertionOrder(True)
                Case ImportType.Invoices
                    entityModule = New Modules.Billing.ClientInvoice()
                Case ImportType.JournalEntries
                    ' CInt narrows the Long keys. A key above 2,147,483,647 throws an
                    ' OverflowException, which the Catch below reports, leaving entityModule as
                    ' Nothing; the same applies to every branch that calls CInt.
                    entityModule = New Modules.GL.JournalEntry(CInt(companyKey), CInt(userKey))
                Case ImportType.LaborBudgets
                    entityModule = New Modules.GL.LaborBudgets(CInt(companyKey), CInt(userKey))
                Case ImportType.Leads
                    entityModule = New Modules.CM.Leads()
                Case ImportType.MarketingGroups
                    entityModule = New Modules.CM.Groups()
                Case ImportType.MiscProjectCosts
                    entityModule = New Modules.Projects.MiscCosts(True)
                Case ImportType.MediaPlans
                    entityModule = New Modules.Media.Plan(CInt(companyKey), CInt(userKey))
                Case ImportType.MediaPlanVouchers
                    entityModule = New Modules.Media.Voucher(CInt(companyKey), CInt(userKey))
                Case ImportType.MediaPlanRelease
                    entityModule = New MELVOTRO.Modules.Media.Release(CInt(companyKey), CInt(userKey))
                Case ImportType.Offices
                    entityModule = New Modules.Admin.Office()
                Case ImportType.Opportunities
                    entityModule = New Modules.CM.Opportunity()
                Case ImportType.ProjectStaffRates
                    entityModule = New MELVOTRO.Modules.Projects.ProjectStaffRates()
                Case ImportType.ProjectTasks
                    entityModule = New Modules.Projects.Schedule(True)
                Case ImportType.ProjectTypes
                    entityModule = New MELVOTRO.Modules.Admin.Project.ProjectTypes()
                Case ImportType.ProjectEstimates
                    entityModule = New Modules.Projects.Estimate()
                Case ImportType.Projects
                    ' Projects and ProjectUpdate build the same class and differ only in the
                    ' second argument, an empty string versus "PUT".
                    entityModule = New Modules.Projects.Setup(True, "")
                Case ImportType.ProjectUpdate
                    entityModule = New Modules.Projects.Setup(True, "PUT")
                Case ImportType.Publication
                    entityModule = New Modules.Media.Publication()
                Case ImportType.PurchaseOrders
                    entityModule = New Modules.Purchasing.PurchaseOrder()
                Case ImportType.Receipts
                    entityModule = New Modules.Billing.Receipts()
                Case ImportType.Request
                    entityModule = New Modules.Projects.Request()
                Case ImportType.RequestSpecSheets
                    entityModule = New Modules.Projects.RequestSpecSheet()
                Case ImportType.Retainer
                    entityModule = New Modules.Billing.Retainer()
                Case ImportType.Station
                    entityModule = New Modules.Media.Station()
                Case ImportType.ProjectSpecSheets
                    entityModule = New Modules.Projects.Specs()
                Case ImportType.Time
                    entityModule = New WJAPP.Framework.CommonObjects.Time()
                Case ImportType.Todos
                    entityModule = New WJAPP.Modules.Project.ToDo()
                Case ImportType.VendorPayments
                    entityModule = New Modules.Purchasing.Payment()
                Case ImportType.Vouchers
                    entityModule = New Modules.Purchasing.Voucher(CInt(companyKey), CInt(userKey))
            End Select
        Catch ex As Exception
            ' The error is logged, not rethrown, and fields assigned before the failing step keep
            ' their values. For example, if the LoadUser call throws, req, reqExisting, impType
            ' and entityModule stay unset while companyKey and userKey are already stored.
            appendError("importFile: " & ex.Message, "", 0, "")
        End Try
    End Sub


End Class

End Namespace
