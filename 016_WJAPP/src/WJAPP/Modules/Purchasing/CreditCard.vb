' Serves the remote requests behind the credit card charge entry form, turning request parameters
' into stored procedure and SQL calls and returning the results in the shared data object.
' getAddData builds the whole initial form: setup values, the chosen card and bought-by person,
' the charge detail, the requested lookup lists, card users, recent vouchers, the user's
' department and the GL company restriction list. The smaller request handlers reload one part of
' that state. Each of them calls initRequest first, fills data, and ends with setResponse. Every
' database step starts with RemoveParameters(False) before it adds its own parameters.
Imports com.TheSilentGroup.Fluorine
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports GALTEVIO.API
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPI.Metadata
Imports WJAPI.Framework
Namespace WJAPP.Modules.Purchasing
    Partial Public Class CreditCard
        Inherits RemoteObjectHandler
        Implements IValidation
        Private msSession As String = ""
        Private msRights As String = "adminUserSettings"
        Private msPrefs As String = ""
        Private htProjectKeys As New Hashtable()
        Private addRowErrors As Integer = 1
        Private bImport As Boolean = False
        Public Const POBILLAT_GROSS As Integer = 0
        Public Const POBILLAT_NET As Integer = 1
        Public Const POBILLAT_COMM As Integer = 2

        Public Const LABOR_LINE_DESC As String = "**Labor Line**"


        Private Const ACTION_INSERTED As String = "Inserted"
        Private Const ACTION_UPDATED As String = "Updated"
        Private Const ACTION_DELETED As String = "Deleted"
        Private Const ACTION_APPROVED As String = "Approved"
        Private Const ACTION_REJECTED As String = "Rejected"
        Private Const ACTION_SUBMITTED As String = "Submitted"
        Private Const ACTION_UNAPPROVED As String = "Unapproved"
        Private Const ACTION_POSTED As String = "Posted"
        Private Const ACTION_UNPOSTED As String = "Unposted"

        Public Function getAddData(ByVal request As ASObject) As ASObject

            If Not (initRequest(request, True, False)) Then Return response


            ' The access check comes before any setup or data is loaded, so a denied user gets
            ' only the access-denied response.
            If Not hasRight("purch_usecreditcard", True) Then
                Return setResponseAccessDenied()
            End If


            Dim sSetupKeys As String = "", sSetupList As String
            Dim sSetupOneRow As String
            sSetupList = "purch_usecreditcard,purch_approvecreditcardcharge,purch_addothercreditcardcharge,adminUserSettings,accteditanytime,gl_currencyrates"

            ' Initial load 
            sSetupOneRow = "MultiCurrency,CurrencyID,RestrictToGLCompany,RequireGLAccounts,RequireGLCompany,RequireItems,RequireTasks" & _
                ",RequireClasses,RequireOffice,RequireOfficeOnHeaders,RequireDepartment"
            sSetupOneRow &= ",UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment"
            sSetupOneRow &= ",DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName"
            sSetupOneRow &= ",DefaultExpenseAccountNumber,DefaultExpenseAccountName,DefaultExpenseAccountKey,DefaultGLCCurrencyID"
            sSetupOneRow &= ",DefaultClassKey,DefaultClassID,DefaultClassName"
            sSetupOneRow &= ",UseExpenseTypeClassOnVoucher,UseApprovalComments,RequireApprovalComments,UseRejectComments,RequireRejectComments,HideExpenseReportItems"
            ' sSetupList names user rights and sSetupOneRow names single-row setup columns; both
            ' are packaged under the "addCreditCharge" key, which the host-session lookup below
            ' reads from data("init")("session").
            packageSetup(data, sSetupKeys, sSetupList, sSetupOneRow, "addCreditCharge", "")

            WebDAVUtils.initWebdav(companyKey, userKey, data, 0L)

            ' A blank recentVoucherKeys becomes "0" here, and getRecentVoucherList also copes with
            ' an empty or non-numeric list.
            Dim recentVoucherKeys As String = u.OverrideBlank(parms("recentVoucherKeys"), "0")
            Dim lCreditCardKey As Long = u.OverrideBlank(parms("CreditCardKey"), 0L, "")
            Dim lBoughtByKey As Long = u.OverrideBlank(parms("BoughtByKey"), 0L, "")
            Dim newState As Long = u.OverrideBlank(parms("initState"), 0L, "")
            ' If we come back from a posted voucher posting another CC charge, we can initialize with the previous date from the first charge posted
            Dim chargeDate As Date = u.OverrideBlank(parms("ChargeDate"), Today, "")

            ' if no default CC get from host form
            Dim lCreditCardFromHost As Long = 0, lBoughtByFromHost As Long = 0
            ' With initState 1 the card and bought-by person may come from the host form's session
            ' values. The host card replaces the requested card only when the user holds
            ' purch_addothercreditcardcharge, or when the card appears in the user's tGLAccountCC
            ' list. The host bought-by key replaces the requested one whenever it is positive.
            If newState = 1 Then
                Try
                    lCreditCardFromHost = u.OverrideBlank(data("init")("session")("addCreditCharge")("APAccountKey"), 0L, "")
                    lBoughtByFromHost = u.OverrideBlank(data("init")("session")("addCreditCharge")("BoughtByKey"), 0L, "")
                    ' if we have a valid CC, but we aren't an admin or approver, confirm if they are user we have approval.
                    If lCreditCardFromHost > 0 Then
                        Dim bFound As Boolean = False
                        If Not f.GetUserRight(userKey, "purch_addothercreditcardcharge") Then
                            d.RemoveParameters(False)
                            d.AddParameter("@List", "tGLAccountCC", 0, 0)
                            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
                            d.AddParameter("@CompanyKey", companyKey, 0, 0)
                            d.AddParameter("@UserKey", userKey, 0, 0)

                            ' The scan stops at the first row whose GLAccountKey equals the host
                            ' card; if no row matches, the requested CreditCardKey is kept.
                            With d.ExecuteDataTable("spInitLoad")
                                For Each testRow As DataRow In .Rows
                                    If lCreditCardFromHost = testRow("GLAccountKey") Then
                                        bFound = True
                                        Exit For
                                    End If
                                Next
                            End With
                        Else
                            bFound = True
                        End If
                        If bFound Then
                            lCreditCardKey = lCreditCardFromHost
                        End If
                    End If

                    If lBoughtByFromHost > 0 Then
                        lBoughtByKey = lBoughtByFromHost
                    End If

                Catch
                End Try
            End If

            Dim lines As New ASObject
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@CreditCardKey", lCreditCardKey, 0, 0)
            d.AddParameter("@BoughtByKey", lBoughtByKey, 0, 0)
            d.AddParameter("@PreviousInvoiceDate", chargeDate, 0, 0)

            ' The card, bought-by person and previous charge date go to sptVoucherGetCCDetail. Its
            ' return value picks the branch: -1 and -2 add an error and leave the voucher empty,
            ' and any other value uses the returned row.
            Dim row As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGetCCDetail")
            Select Case d.ReturnValue
                Case -1 'User has no cards but is trying to use other people's cards
                    appendError("You have no credit cards and are not allowed to use other people's credit cards", "row", "", "")
                Case -2 'This is the first time entering cc charges and there are no users
                    appendError("There are no available people who are credit card users", "row", "", "")
                Case Else     'normal at this point
                    lines = u.getASObjectFromDataRow(row, False)
                    ' The card key is re-read from the detail row, so a card chosen by the
                    ' procedure is the one used for the card users and GL company restriction
                    ' below. A null gives 0.
                    lCreditCardKey = u.OverrideNull(lines("APAccountKey"), 0L)
            End Select

            ' On the -1 and -2 paths this is the empty ASObject created above, so the client
            ' always receives a voucher entry.
            data.Add("voucher", lines)


            data.Add("lists", New ASObject())


            ' parms("lists") is pipe separated; for example "tCurrencyCompany|tOffice" gives two
            ' spInitLoad calls, each sent with its own CheckTime_<name> value. A list is added
            ' only when d.Populated is true after its call.
            For Each list As String In parms("lists").ToString.Split("|"c)

                d.RemoveParameters(False)
                d.AddParameter("@List", list, 0, 0)
                d.AddParameter("@CheckTime", u.DBValue(u.OverrideBlank(parms("CheckTime_" & list))), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                Dim dt As DataTable = d.ExecuteDataTable("spInitLoad")
                If d.Populated Then
                    ' Currency companies are packaged as a lookup list keyed by CurrencyID and
                    ' showing Description; every other list is returned as the raw table.
                    If list = "tCurrencyCompany" Then
                        data("lists").Add(list, LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0L, "All", "", "", False, 0L, "Is Blank"))
                    Else
                        data("lists").Add(list, dt)
                    End If
                End If
            Next


            ' Card users load only for a positive card key; otherwise no cardUsers entry is set.
            If lCreditCardKey > 0 Then
                data("cardUsers") = getCardUsers(lCreditCardKey)
            End If

            ' 7/2015 Get recent charges
            data("recentvouchers") = getRecentVoucherList(recentVoucherKeys)

            ' get current users department
            getDepartmentFromUser()

            ' The GL company restriction list is requested even when the card key is 0.
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", lCreditCardKey, 0, 0)
            addTable(d.ExecuteDataTable("sptGLAccountGetGLCompanyList"), "restrictGLCompany", "")


            Return setResponse()

        End Function
        ''' <summary>
        ''' Builds a text query for the given voucher keys, returning voucher, invoice, total and
        ''' vendor columns, newest key first.
        ''' </summary>
        Public Function getRecentVoucherList(ByVal recentVoucherKeys As String) As DataTable
            Dim msSQL As String

            ' only numeric keys go into the list
            Dim safeKeys As New List(Of String)
            ' Only pieces that parse as Long after trimming are kept, in their re-formatted form.
            ' For example, " 12,abc,007" keeps "12" and "7", giving "in (12,7)". A Nothing input
            ' is treated as an empty string.
            For Each key As String In If(recentVoucherKeys, "").Split(","c)
                Dim keyValue As Long
                If Long.TryParse(key.Trim(), keyValue) Then
                    safeKeys.Add(keyValue.ToString())
                End If
            Next
            ' When nothing parses, "0" is used, so the IN list is never empty and the SQL stays
            ' valid.
            If safeKeys.Count = 0 Then
                safeKeys.Add("0")
            End If

            msSQL = "select v.VoucherKey, v.InvoiceNumber, v.VoucherTotal " & vbCrLf
            msSQL &= " ,c.VendorID, c.CompanyName " & vbCrLf
            msSQL &= " from tVoucher v (nolock) " & vbCrLf
            msSQL &= " inner join tCompany c (nolock) on v.VendorKey = c.CompanyKey " & vbCrLf
            msSQL &= " where v.VoucherKey in (" & String.Join(",", safeKeys) & ") " & vbCrLf
            msSQL &= " order by v.VoucherKey desc "

            d.RemoveParameters(False)
            Return d.ExecuteDataTable(CommandType.Text, msSQL)
        End Function
        ''' <summary>
        ''' This request overload reads recentVoucherKeys the same way getAddData does and reuses
        ''' the list query, so the client can refresh recent charges alone.
        ''' </summary>
        Public Function getRecentVoucherList(ByVal request As ASObject) As ASObject

            If Not (initRequest(request, True, False)) Then Return response

            Dim recentVoucherKeys As String = u.OverrideBlank(parms("recentVoucherKeys"), "0")

            data("recentvouchers") = getRecentVoucherList(recentVoucherKeys)

            Return setResponse()

        End Function
        ''' <summary>
        ''' The left outer join still returns a row for a user with no department, and isnull turns
        ''' the missing values into 0 and ''. If no row comes back at all, the same 0 and ""
        ''' defaults are written to data.
        ''' </summary>
        Private Sub getDepartmentFromUser()
            Dim msSQL As String
            msSQL = "select isnull(u.DepartmentKey, 0) as DepartmentKey, isnull(d.DepartmentName, '') as DepartmentName "
            msSQL &= " from tUser u (nolock)"
            msSQL &= "  left outer join tDepartment d (nolock) on u.DepartmentKey = d.DepartmentKey "
            msSQL &= " where u.UserKey = " & userKey
            Dim lDeptKey As Long = 0
            Dim sDeptName As String = ""
            d.RemoveParameters(False)
            Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, msSQL)
            If d.Populated Then
                lDeptKey = u.OverrideNull(row("DepartmentKey"), 0L)
                sDeptName = u.OverrideNull(row("DepartmentName"), "")
            End If
            data("DepartmentKey") = lDeptKey
            data("DepartmentName") = sDeptName

        End Sub

        ''' <summary>
        ''' This handler reloads card users for the card passed as APAccountKey, through the same
        ''' private query getAddData uses.
        ''' </summary>
        Public Function getCardUsers(ByVal request As ASObject) As ASObject

            If Not (initRequest(request, True, False)) Then Return response

            Dim creditCardKey As Long = u.OverrideBlank(parms("APAccountKey"), 0L, "")
            data("cardUsers") = getCardUsers(creditCardKey)

            Return setResponse()
        End Function
        ''' <summary>
        ''' The list depends on both the card and the current userKey passed to
        ''' sptGLAccountGetCCUserList.
        ''' </summary>
        Private Function getCardUsers(ByVal creditCardKey As Long) As DataTable
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", creditCardKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            Return d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLAccountGetCCUserList")
        End Function


        ''' <summary>
        ''' This handler reads APAccountKey and delegates to the Sub overload, which writes
        ''' cardDefaults and restrictGLCompany into data.
        ''' </summary>
        Public Function headerChangeCreditCard(ByVal request As ASObject) As ASObject

            If Not (initRequest(request, True, False)) Then Return response

            Dim creditCardKey As Long = u.OverrideBlank(parms("APAccountKey"), 0L, "")
            headerChangeCreditCard(creditCardKey)

            Return setResponse()

        End Function
        ''' <summary>
        ''' Derives header defaults from a card's GL account. The vendor, default expense account
        ''' and tax keys are looked up only when sptGLAccountGet finds the account; otherwise every
        ''' cardDefaults field keeps its 0 or "" initial value.
        ''' </summary>
        Public Sub headerChangeCreditCard(ByVal creditCardKey As Long)

            Dim vendorKey As Long = 0
            Dim vendorID As String = ""
            Dim vendorName As String = ""
            Dim glAccountKey As Long = 0
            Dim taxKey As Long = 0
            Dim tax2Key As Long = 0
            Dim accountString As String = ""
            Dim currency As String = ""
            Dim defaultCreditCardGLCompanyKey As Long = 0
            Dim GLCompanyID As String = ""
            Dim GLCompanyName As String = ""
            Dim GLCCurrencyID As String = ""
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", creditCardKey, 0, 0)
            Dim row As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptGLAccountGet")
            If d.Populated Then
                vendorKey = u.OverrideNull(row("VendorKey"), 0L)
                accountString = u.OverrideNull(row("AccountNumber"), "") & " - " & u.OverrideNull(row("AccountName"), "")
                currency = u.OverrideNull(row("CurrencyID"), "")
                defaultCreditCardGLCompanyKey = u.OverrideNull(row("DefaultCCGLCompanyKey"), 0L)
                GLCompanyID = u.OverrideNull(row("GLCompanyID"), "")
                GLCompanyName = u.OverrideNull(row("GLCompanyName"), "")
                GLCCurrencyID = u.OverrideNull(row("GLCCurrencyID"), "")
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", vendorKey, 0, 0)
                row = d.ExecuteDataRow("sptCompanyGet")
                If d.Populated Then
                    vendorID = u.OverrideNull(row("VendorID"), "")
                    vendorName = u.OverrideNull(row("CompanyName"), "")
                End If
                d.RemoveParameters(False)
                d.AddParameter("@VendorKey", vendorKey, 0, 0)
                d.AddParameter("@ItemKey", 0L, 0, 0)
                row = d.ExecuteDataRow("spGetDfltExpenseGLAcct")
                If d.Populated Then
                    ' The expense account falls back from item to vendor to company account, then
                    ' to 0. ItemKey is passed as 0, so the vendor or company account is the usual
                    ' source. For example, a null ItemAcctKey and a VendorAcctKey of 55 give 55.
                    glAccountKey = u.OverrideNull(row("ItemAcctKey"), u.OverrideNull(row("VendorAcctKey"), u.OverrideNull(row("CompanyAcctKey"), 0L)))
                End If

                row = f.GetCompanyRow(vendorKey)
                If d.Populated Then
                    taxKey = u.OverrideNull(row("VendorSalesTaxKey"), 0L)
                    tax2Key = u.OverrideNull(row("VendorSalesTax2Key"), 0L)
                End If

            End If
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", creditCardKey, 0, 0)
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLAccountGetGLCompanyList")

            ' The restriction list is added whether or not the card's GL account was found.
            addTable(d.ExecuteDataTable("sptGLAccountGetGLCompanyList"), "restrictGLCompany", "")

            Dim dataObj As New ASObject
            dataObj("VendorKey") = vendorKey
            dataObj("VendorID") = vendorID
            dataObj("VendorName") = vendorName
            dataObj("GLAccountKey") = glAccountKey
            dataObj("SalesTaxKey") = taxKey
            dataObj("SalesTax2Key") = tax2Key
            dataObj("CurrencyID") = currency
            dataObj("DefaultCCGLCompanyKey") = defaultCreditCardGLCompanyKey
            dataObj("GLCompanyID") = GLCompanyID
            dataObj("GLCompanyName") = GLCompanyName
            dataObj("GLCCurrencyID") = GLCCurrencyID
            ' The defaults go under "cardDefaults" with the key names the voucher header uses,
            ' such as VendorKey, SalesTaxKey and GLCompanyKey.
            data.Add("cardDefaults", dataObj)

        End Sub
        ''' <summary>
        ''' Returns the sptCompanyGet result for VendorKey as data("vendor").
        ''' </summary>
        Public Function getVendor(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0L, "")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", vendorKey, 0, 0)
            Dim lines As ASObject = d.ExecuteASObject(CommandType.StoredProcedure, "sptCompanyGet", "")
            data("vendor") = lines
            Return setResponse()

        End Function

        ''' <summary>
        ''' The approver comes from the voucher's BoughtByKey and GLCompanyKey plus the current user
        ''' and company, and the procedure's return value is used as the approver key. The name is
        ''' looked up only for a positive key and built as first name, space, last name. For
        ''' example, FirstName "A" and a null LastName give "A ".
        ''' </summary>
        Public Function getCreditCardApprover(ByVal request As ASObject) As ASObject

            If Not (initRequest(request, True, False)) Then Return response

            Dim voucher As ASObject = parms("voucher")
            Dim boughtByKey As Long = u.OverrideBlank(voucher("BoughtByKey"))
            Dim glCompanyKey As Long = u.OverrideBlank(voucher("GLCompanyKey"))

            Dim approverKey As Long
            Dim approver As String = ""
            d.RemoveParameters(False)
            d.AddParameter("BoughtByKey", boughtByKey, 0, 0)
            d.AddParameter("CreatedByKey", userKey, 0, 0)
            d.AddParameter("CompanyKey", companyKey, 0, 0)
            d.AddParameter("GLCompanyKey", glCompanyKey, 0, 0)
            d.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherGetCreditCardApprover", True)
            approverKey = d.ReturnValue
            If u.OverrideBlank(approverKey, 0L, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("UserKey", approverKey, 0, 0)
                Dim urow As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptUserGetBasicInfo")
                If d.Populated Then
                    approver = u.OverrideNull(urow("FirstName"), "") & " " & u.OverrideNull(urow("LastName"), "")
                End If
            End If


            ' ApprovedByKey is sent as returned, so a zero or negative value arrives with an empty
            ' ApprovedByName.
            data.Add("ApprovedByKey", approverKey)
            data.Add("ApprovedByName", approver)

            Return setResponse()

        End Function


    End Class

End Namespace
