' Answers requests from the voucher entry screen. Each public request method calls initRequest and
' returns the inherited response unchanged if that fails; otherwise it fills the shared data
' object and returns setResponse. getAddData builds the default header for a new voucher, along
' with lookup lists, recently opened vouchers and PO types. getOrder, getVendor and getOpenOrders
' load a purchase order, a vendor's company row or open purchase order lines. Every query goes
' through the inherited d, which is reused: RemoveParameters comes before each new parameter set,
' and the shared dt field holds the latest table.
Imports System.Collections.Generic
Imports System.Data
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Purchasing
Partial Public Class Voucher
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    Private htProjectKeys As New Hashtable
    Private msSession As String = ""
    Private msRights As String = "adminUserSettings"
    Private msPrefs As String = ""
    Private bImport As Boolean = False

    Public Sub New()
        MyBase.New()
    End Sub 'New

    Public Sub New(ByVal companyKey As Int32, ByVal userKey As Int32)
        MyBase.New(companyKey, userKey)
    End Sub 'New

    Public Const POBILLAT_GROSS As Int32 = 0
    Public Const POBILLAT_NET As Int32 = 1
    Public Const POBILLAT_COMM As Int32 = 2

    Public Const LABOR_LINE_DESC As String = "**Labor Line**"

    ' A new voucher's InvoiceStatus: 1 (in progress; 2 submitted, 3 rejected, 4 approved).
    Private Enum eInvoiceStatus
        Pending = 1
    End Enum

    Private Const ACTION_INSERTED As String = "Inserted"
    Private Const ACTION_UPDATED As String = "Updated"
    Private Const ACTION_DELETED As String = "Deleted"
    Private Const ACTION_APPROVED As String = "Approved"
    Private Const ACTION_REJECTED As String = "Rejected"
    Private Const ACTION_SUBMITTED As String = "Submitted"
    Private Const ACTION_UNAPPROVED As String = "Unapproved"
    Private Const ACTION_POSTED As String = "Posted"
    Private Const ACTION_UNPOSTED As String = "Unposted"
    Private Const ACTION_VOIDED As String = "Voided"

    ''' <summary>
    ''' Without the purch_editvoucher right the caller gets only an access-denied response; nothing
    ''' is loaded.
    ''' </summary>
    Public Function getAddData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' check rights
        If Not hasRight("purch_editvoucher") Then
            Return setResponseAccessDenied()
        Else

            Dim lists As String = ""
            ' These comma-separated right and preference names reach packageSetup only when
            ' loaded("loaded") is false, so requests that already set that flag skip them.
            Dim rights As String = "purch_editvoucher,adminUserSettings,accteditanytime,gl_currencyrates,addCompanies,cm_editacctinfo"
            Dim prefs As String = "MultiCurrency,CurrencyID,RestrictToGLCompany,RequireGLAccounts,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireOfficeOnHeaders,RequireDepartment"
            prefs += ",UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment"
            prefs += ",DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName,DefaultGLCCurrencyID"
            prefs += ",DefaultExpenseAccountNumber,DefaultExpenseAccountName,DefaultExpenseAccountKey"
            prefs += ",DefaultAPAccountNumber,DefaultAPAccountName,DefaultAPAccountKey"
            prefs += ",DefaultClassKey,DefaultClassID,DefaultClassName"
            prefs += ",APInvoiceToPostingDate,UseApprovalComments,RequireApprovalComments,UseRejectComments,RequireRejectComments,HideExpenseReportItems"

            If Not loaded("loaded") Then
                packageSetup(data, lists, rights, prefs, "", "")
            End If
            'this is used to stuff "Recently Opened Vouchers" into the Open Voucher combo
            Dim recentVoucherKeys As String = u.OverrideBlank(parms("recentVoucherKeys"), "0")


            ' New vouchers start with every date set to today, terms of 10 days, net 30 and 0
            ' percent, and the current user as approver. All three exchange rates are 1, and every
            ' office, class, department and tax key is 0 with blank IDs and names.
            Dim header As New ASObject
            header("PostingDate") = Today
            header("InvoiceDate") = Today
            header("DateReceived") = Today
            header("DateCreated") = Today
            header("DueDate") = Today
            header("TermsDays") = 10
            header("TermsNet") = 30
            header("TermsPercent") = 0
            header("ApprovedByKey") = userKey
            header("InvoiceStatus") = eInvoiceStatus.Pending
            header("VoucherType") = VoucherType.Normal
            header("SalesTaxKey") = 0
            header("SalesTax1Name") = ""
            header("SalesTax2Key") = 0
            header("SalesTax2Name") = ""
            header("OfficeKey") = 0
            header("OfficeID") = ""
            header("OfficeName") = ""
            header("ClassKey") = 0
            header("ClassID") = ""
            header("ClassName") = ""
            header("DepartmentKey") = 0
            header("DepartmentID") = ""
            header("DepartmentName") = ""
            header("CurrencyID") = ""
            header("ExchangeRate") = 1
            header("PCurrencyID") = ""
            header("PExchangeRate") = 1
            header("GLCExchangeRate") = 1
            data.Add("voucher", header)

            data.Add("lists", New ASObject)

            ' The client sends the list names joined by "|". For example,
            ' "tOffice|tCurrencyCompany" makes two spInitLoad calls, and each one reads its own
            ' CheckTime_<name> parameter.
            Dim lookupList() As String = parms("lists").ToString.Split("|")

            For i As Int32 = 0 To lookupList.Length - 1
                Dim listname As String = lookupList(i)
                d.RemoveParameters()
                d.AddParameter("@List", listname)
                d.AddParameter("@CheckTime", u.DBValue(u.OverrideBlank(parms("CheckTime_" & lookupList(i)))))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                dt = d.ExecuteDataTable("spInitLoad")
                ' A list whose call comes back unpopulated is left out of data("lists") entirely
                ' rather than added as an empty table.
                If d.Populated() Then
                    ' Only tCurrencyCompany is repackaged into Description/CurrencyID pairs; every
                    ' other list goes to the client as the raw table.
                    If lookupList(i) = "tCurrencyCompany" Then
                        DirectCast(data("lists"), ASObject).Add(listname, WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID"))
                    Else
                        DirectCast(data("lists"), ASObject).Add(listname, dt)
                    End If
                End If
            Next

            ' Uses the same key string as getRecentVoucherList(request), which defaults to "0"
            ' when the client sends none.
            data.Add("recentvouchers", getRecentVoucherList(recentVoucherKeys))

            If Not loaded("loaded") Then
                WebDAVUtils.initWebdav(companyKey, userKey, data)
            End If

            ' Adds the company's active purchase order types under "poTypes".
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Active", 1)
            addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes")

            ' Adds the active custom field sets for PO detail lines under "poDetailTypes".
            d.RemoveParameters()
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", "PO_Detail")
            d.AddParameter("@Active", 1)
            addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "poDetailTypes")

            ' send response
            Return setResponse()
        End If
    End Function

    ''' <summary>
    ''' Builds the recent-voucher table by loading the comma-separated keys into the temporary table
    ''' #VoucherKeys and joining it to tVoucher and the vendor's tCompany row. For "12,7" the result
    ''' holds vouchers 12 then 7, since rows are ordered by key descending. A key with no matching
    ''' voucher drops out of the inner join.
    ''' </summary>
    Public Function getRecentVoucherList(ByVal recentVoucherKeys As String) As DataTable
        Dim dt As New DataTable
        'this is used to stuff "Recently Opened Vouchers" into the Open Voucher combo
        Dim sql As String
        Dim arrRecentVouchers As Array = recentVoucherKeys.Split(",")

            ' The connection must stay open across the CREATE, the inserts and the SELECT, because
            ' a SQL Server # table lives only as long as its session. The Finally block turns
            ' auto-close back on even if a query throws.
            d.AutoCloseConnection = False
            Try
            d.RemoveParameters()
            Try
                ' Any error from CREATE TABLE, for instance when #VoucherKeys already exists on
                ' this connection, is ignored so the inserts can still run.
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #VoucherKeys (VoucherKey int null)", True)
            Catch e As Exception
                'swallow.NO ELSE needed.
            End Try

            ' Each key is inserted with its own parameterized statement, so one INSERT runs per
            ' key.
            For Each key As Object In arrRecentVouchers
                d.RemoveParameters()
                d.AddParameter("@recent", u.OverrideBlank(key, 0, ""))
                sql = "INSERT #VoucherKeys (VoucherKey) VALUES (@recent)"
                d.ExecNonQuery(CommandType.Text, sql, True)
            Next
            sql = "select v.VoucherKey, v.InvoiceNumber, v.VoucherTotal, c.VendorID, c.CompanyName "
            sql += " from tVoucher v (nolock) "
            sql += " inner join tCompany c (nolock) on v.VendorKey = c.CompanyKey "
            sql += " INNER JOIN #VoucherKeys (nolock) ON v.VoucherKey = #VoucherKeys.VoucherKey"
            sql += " order by v.VoucherKey desc "
            dt = d.ExecuteDataTable(CommandType.Text, sql)
            Finally
            d.AutoCloseConnection = True
            End Try

        Return dt
    End Function

    ''' <summary>
    ''' Request wrapper around the string overload. It stores the table by indexer under
    ''' "recentvouchers" instead of calling Add.
    ''' </summary>
    Public Function getRecentVoucherList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        'this is used to stuff "Recently Opened Vouchers" into the Open Voucher combo
        Dim recentVoucherKeys As String = u.OverrideBlank(parms("recentVoucherKeys"), "0")
        data("recentvouchers") = getRecentVoucherList(recentVoucherKeys)

            Return setResponse()
    End Function

    ''' <summary>
    ''' Loads one purchase order by key or number and then its vendor. Any exception becomes an
    ''' error under "row", and a normal response is still returned.
    ''' </summary>
    Public Function getOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim PurchaseOrderKey As Int64 = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
        Dim PurchaseOrderNumber As String = u.OverrideBlank(parms("PurchaseOrderNumber"), "")
        Dim projectNumber As String = u.OverrideBlank(parms("ProjectNumber"), "")

            Dim ds As DataSet
            Dim dRow As DataRow
            Dim vendorKey As Int64
            Dim GLCompKey As Int64
            Dim currencyID As String = ""
            Dim startDate As String = ""
            Dim endDate As String = ""
            Dim POKind As Int64 = -1
            Dim bDefaultCurrencyFromVendor As Boolean = False

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", u.DBValue(PurchaseOrderKey, 0))
            d.AddParameter("@PurchaseOrderNumber", PurchaseOrderNumber)
            d.AddParameter("@CompanyKey", companyKey)
            Try
                ' The first table of the dataset goes to the client as "po".
                ds = d.ExecuteDataset("sptPurchaseOrderGet")
                If d.Populated Then
                    dt = ds.Tables(0)
                    addTable(dt, "po")

                    ' Runs sptPurchaseOrderGet a second time with the same parameters, since none
                    ' were removed, to read the header row's VendorKey, GLCompanyKey and
                    ' CurrencyID. A null in any of them falls back to 0 or "".
                    dRow = d.ExecuteDataRow("sptPurchaseOrderGet")
                    If d.Populated Then
                        vendorKey = u.OverrideNull(dRow("VendorKey"), 0)
                        GLCompKey = u.OverrideNull(dRow("GLCompanyKey"), 0)
                        currencyID = u.OverrideNull(dRow("CurrencyID"), "")
                        ' Passes defaultCurrencyFromVendor as False, so the vendor's CurrencyID is
                        ' not read in place of the order's.
                        getVendor(vendorKey, GLCompKey, currencyID, PurchaseOrderNumber, bDefaultCurrencyFromVendor, startDate, endDate, POKind, projectNumber)

                    End If
                End If
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try

            ' send response
            Return setResponse()
    End Function

    ''' <summary>
    ''' Request entry for a vendor lookup. Missing keys fall back to 0, POKind to -1, and
    ''' defaultCurrencyFromVendor is always True on this path.
    ''' </summary>
    Public Function getVendor(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim vendorKey As Int64 = u.OverrideBlank(parms("VendorKey"), 0, "")
        Dim GLCompanyKey As Int64 = u.OverrideBlank(parms("GLCompanyKey"), 0, "")
        Dim PurchaseOrderNumber As String = u.OverrideBlank(parms("PurchaseOrderNumber"), "")
        Dim projectNumber As String = u.OverrideBlank(parms("ProjectNumber"), "")
        Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")
        Dim startDate As String = u.OverrideBlank(parms("StartDate"), "")
        Dim endDate As String = u.OverrideBlank(parms("EndDate"), "")
        Dim POKind As Int64 = u.OverrideBlank(parms("POKind"), -1, "")
        Dim bDefaultCurrencyFromVendor As Boolean = True

        getVendor(vendorKey, GLCompanyKey, currencyID, PurchaseOrderNumber, bDefaultCurrencyFromVendor, startDate, endDate, POKind, projectNumber)

        Return setResponse()
    End Function

    Private Sub getVendor(ByVal vendorKey As Int64, ByVal GLCompanyKey As Int64, ByVal currencyID As String, ByVal purchaseOrderNumber As String, ByVal defaultCurrencyFromVendor As Boolean, ByVal startDate As String, ByVal endDate As String, ByVal POKind As Int64, ByVal projectNumber As String)
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", vendorKey)
            dt = d.ExecuteDataTable("sptCompanyGet")
            If d.Populated Then
                If defaultCurrencyFromVendor Then
                    ' Reads CurrencyID from the first vendor row, but only when the caller asked
                    ' for the vendor's currency.
                    currencyID = u.OverrideBlank(dt.Rows(0)("CurrencyID"), "")
                End If
                addTable(dt, "vendor")
            End If

    End Sub

    ''' <summary>
    ''' Request entry for the open PO line list. The filters come straight from request parameters,
    ''' with POKind defaulting to -1, and the result is added as "openOrders".
    ''' </summary>
    Public Function getOpenOrders(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim voucherKey As Int64 = u.OverrideBlank(parms("VoucherKey"), 0, "")
        Dim vendorKey As Int64 = u.OverrideBlank(parms("VendorKey"), 0, "")
        Dim GLCompanyKey As Int64 = u.OverrideBlank(parms("GLCompanyKey"), 0, "")
        Dim PurchaseOrderNumber As String = u.OverrideBlank(parms("PurchaseOrderNumber"), "")
        Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")
        Dim startDate As String = u.OverrideBlank(parms("StartDate"), "")
        Dim endDate As String = u.OverrideBlank(parms("EndDate"), "")
        Dim POKind As Int64 = u.OverrideBlank(parms("POKind"), -1, "")
        Dim projectNumber As String = u.OverrideBlank(parms("ProjectNumber"), "")

        addTable(getOpenOrders(vendorKey, GLCompanyKey, currencyID, PurchaseOrderNumber, startDate, endDate, POKind, projectNumber, voucherKey), "openOrders")

            Return setResponse()
    End Function

    Private Function getOpenOrders(ByVal vendorKey As Int64, ByVal GLCompanyKey As Int64, ByVal currencyID As String, ByVal purchaseOrderNumber As String, ByVal startDate As String, ByVal endDate As String, ByVal POKind As Int64, ByVal projectNumber As String, ByVal excludeVoucherKey As Int64) As DataTable
        d.RemoveParameters()
        d.AddParameter("@VendorKey", vendorKey)
        ' Number, project and both dates pass through u.DBValue before being sent; VendorKey,
        ' GLCompanyKey, CurrencyID and POKind are sent as they are.
        d.AddParameter("@PurchaseOrderNumber", u.DBValue(purchaseOrderNumber))
        d.AddParameter("@ProjectNumber", u.DBValue(projectNumber))
        d.AddParameter("@GLCompanyKey", GLCompanyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CheckGLCompanyMap", 1)
        d.AddParameter("@CurrencyID", currencyID)
        d.AddParameter("@StartDate", u.DBValue(startDate))
        d.AddParameter("@EndDate", u.DBValue(endDate))
        d.AddParameter("@POKind", POKind)
        ' With POKind 2 the extra flag is sent. With the default -1, or with 0, the
        ' @ApplyDateRangeToDetails parameter is not added at all.
        If POKind > 0 Then
            'if a specific order kind is filtered on, then also consider applying the date range to the rows 
            d.AddParameter("@ApplyDateRangeToDetails", 1)
        End If
        ' The result is also left in the shared dt field, replacing whatever an earlier call
        ' stored there.
        dt = d.ExecuteDataTable("sptVoucherDetailGetPOList")
        Return dt
    End Function

End Class
End Namespace
