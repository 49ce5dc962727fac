' Serves the client's Pay Credit Cards screen as a set of remote calls on a RemoteObjectHandler.
' loadModule packages preferences, the home currency, the requested lookup lists and the credit
' card vendor list. getCreditCardSelectList returns a vendor's open credit card vouchers. The
' create and apply calls copy the client's selected vouchers (and prepayments) into session temp
' tables on one held-open connection, then run a stored procedure that reads those tables.
' Afterwards they close the connection, map negative return codes to row errors and, for new
' payments, read the rows back and log an insert event per payment. Every public call starts with
' initRequest, which fills the shared parms, data and db state the rest of the call reads and
' writes.
#Region " Imports "
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Drawing
Imports System.Math
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup.Fluorine
Imports System.Xml.Serialization
Imports GALTEVIO.Framework
#End Region

Namespace WJAPP.Modules.Purchasing
    ''' <summary>
    ''' Each public function is one client call: it reads inputs from parms and adds result tables
    ''' or values to data. It returns setResponse, or response directly when initRequest fails or,
    ''' in getGLCompanyDefaults and getPrepayments, at the end.
    ''' </summary>
    Public Class PayCreditCards
        Inherits RemoteObjectHandler

#Region " Methods "

#Region " Load "
        ''' <summary>
        ''' Builds the initial screen data for a user with the purch_editpayment right: settings,
        ''' home currency, lookup lists and the CCVendors table, all added to the same data object
        ''' before setResponse.
        ''' </summary>
        Public Function loadModule(ByVal request As ASObject) As ASObject

            'Check Access
            If initRequest(request, True) = False Then Return response
            If hasRight("purch_editpayment") = False Then Return setResponseAccessDenied()

            'Package data for return
            Dim preferences_vc As String = "adminUserSettings,purch_usecreditcard"
            ' Preference names travel as one flat comma-separated string; each appended piece
            ' starts with a comma so the joined list has no empty entries.
            Dim preferences_pc As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName"
            preferences_pc += ",UseOffice,RequireOffice,RequireOfficeOnHeaders,UseDepartment,RequireDepartment,RequireTasks,UseItems"
            preferences_pc += ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName,RestrictToGLCompany"
            preferences_pc += ",DefaultCashAccountKey,DefaultCashAccountNumber,DefaultCashAccountName"
            preferences_pc += ",MultiCurrency,CurrencyID"
            preferences_pc += ",FirstMonth"
            preferences_pc += ",GLClosedDate,MultiCompanyClosingDate"

            Dim preferences_flex As String = "payCCFinanceAccountKey,payCCFinanceAccountNumber,payCCFinanceAccountName"

            Dim security_flex As String = "paycreditcards"

            Dim events_flex As String = ""

            ' Hands the name lists to packageSetup; events_flex is empty, so no event names are
            ' requested.
            packageSetup(data, preferences_flex, preferences_vc, preferences_pc, security_flex, events_flex)

            'We need the Home Currency
            Dim homeCurrency As DataTable
            Dim dt As DataTable
            db.RemoveParameters()
            db.AddParameter("@companyKey", companyKey)
            ' The inner join to tCurrency means no row comes back when the company has no matching
            ' currency, which is why the currency list step checks Rows.Count before using row 0.
            Dim sql As String = "select t.CurrencyID " _
            & ", c.Description" _
            & " from tPreference t" _
            & " inner join tCurrency c (nolock) on c.CurrencyID = t.CurrencyID " _
            & " where t.CompanyKey = @companyKey"
            homeCurrency = db.ExecuteDataTable(CommandType.Text, sql)
            addTable(homeCurrency, "HomeCurrency")

            'Package Lookup Data for Combos
            data.Add("lists", New ASObject)
            ' The client sends list names separated by pipes, so "A|B" gives two spInitLoad calls;
            ' an empty value still splits into one empty name and runs the loop once.
            Dim lists() As String = parms("lists").ToString.Split(CType("|", Char)) 'Get array of requested lookup lists
            For lookup As Integer = 0 To lists.Length - 1

                'Load The List
                db.RemoveParameters()
                db.AddParameter("@List", lists(lookup))
                ' Each list carries its own CheckTime_ value, looked up by appending the list
                ' name, so lists can be checked for changes independently.
                db.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_" & lists(lookup)))))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                ' Reuses the same DataTable variable for every list; a list whose load is not
                ' Populated is left out of data("lists") altogether.
                dt = db.ExecuteDataTable("spInitLoad")

                'Package The List
                If db.Populated Then
                    'If this is a balance list, just package it up
                    If lists(lookup) = "tCurrencyCompany" Then
                        'We already know what it is, just package the vc for the home currency
                        If homeCurrency.Rows.Count > 0 Then
                            ' Adds the home currency as an extra row so it appears in the currency
                            ' combo; the two values are placed positionally, so the list's first
                            ' two columns must be CurrencyID then Description.
                            dt.Rows.Add(homeCurrency.Rows(0)("CurrencyID"), homeCurrency.Rows(0)("Description"))
                        End If
                        ' Currency is the only list reshaped through packageLookupList, with
                        ' Description as the label and CurrencyID as the value.
                        data("lists").Add(lists(lookup), WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID"))
                    Else
                        data("lists").Add(lists(lookup), dt) 'This list does not need special packaging, add the key & dataTable
                    End If
                End If
            Next

            ' Runs after the lookup loop so its CCVendors table joins the same response; it clears
            ' db parameters itself.
            getCreditCardVendorList()

            Return setResponse()

        End Function
        ''' <summary>
        ''' Returns the "creditcardcharges" table of open credit card vouchers for one vendor,
        ''' filtered by GL company, user access and an optional invoice date range.
        ''' </summary>
        Public Function getCreditCardSelectList(ByVal request As ASObject) As ASObject

            Dim sql As String
            Dim hasMultCur As Boolean = False

            'Check Access
            If initRequest(request, True) = False Then Return response

            'Load the search parameters
            Dim ps As ASObject = CType(parms("search"), ASObject)
            ' Missing or blank search values fall back to 0 or an empty string, and those defaults
            ' decide which filters are added to the query below.
            Dim vendorKey As Int64 = OverrideBlank(ps("VendorKey"), 0, "")
            Dim glCompanyKey As Int64 = OverrideBlank(ps("GLCompanyKey"), 0, "")
            Dim startDate As String = OverrideBlank(ps("StartDate"), "")
            Dim endDate As String = OverrideBlank(ps("EndDate"), "")

            Dim restrictToGLCompany As Integer = OverrideBlank(ps("RestrictToGLCompany"), 0, "")
            Dim multiCurrency As Integer = OverrideBlank(ps("MultiCurrency"), 0, "")
            Dim filterCurrencyID As String = OverrideBlank(ps("FilterCurrencyID"), "")

            '''######### Cheap hack #######
            'Null dates make the sproc kind of blow up, we know if they are there, they
            'are for sure 01/02/1900 so lets account for that for now and make then blank so
            'the sproc will work
            If startDate = "01/02/1900" Then startDate = ""
            ' After this clearing, an empty date means that bound is not applied at all.
            If endDate = "01/01/2079" Then endDate = ""

            'Get statement information for this payment 
            If hasMultCur = False Then

                'We need the Home Currency
                db.RemoveParameters()
                db.AddParameter("@companyKey", companyKey)
                ' Falls back to USD only when a preference row exists with a null CurrencyID;
                ' OverrideNull on the next parameter covers the case where no value comes back.
                sql = "select ISNULL(CurrencyID, 'USD')"
                sql &= " from tPreference t"
                sql &= " where t.CompanyKey = @companyKey"
                Dim homeCurrencyID As String = CType(db.ExecScalar(CommandType.Text, sql), String)

                db.RemoveParameters()
                db.AddParameter("@homeCurrency", OverrideNull(homeCurrencyID, ""))
                db.AddParameter("@companyKey", companyKey)
                db.AddParameter("@mlVendorKey", vendorKey)
                db.AddParameter("@mlGLCompanyKey", glCompanyKey)
                db.AddParameter("@userKey", userKey.ToString)
                db.AddParameter("@startDate", startDate)
                db.AddParameter("@endDate", endDate)

                'changing commandtype to text as the other approach of sproc wasn't returning all of the records
                sql = "Select distinct vv.VoucherKey, vv.VoucherID, vv.GLCompanyKey "
                sql &= ", vv.APAccountFullName, vv.APAccountName, vv.APAccountNumber "
                sql &= ", isnull(vv.BoughtByName, '') as BoughtByName "
                sql &= ", vv.GLCompanyName, vv.GLCompanyID "
                sql &= ", isnull(vv.BoughtFrom, '') as  BoughtFrom "
                sql &= ", vv.InvoiceNumber, vv.PostingDate, vv.Posted, vv.InvoiceDate, vv.DueDate "
                sql &= ", vv.GLCompanyName, vv.GLCompanyID "
                sql &= ", isnull(vv.CurrencyID, @homeCurrency) as CurrencyID , vv.VoucherTotal , vv.OpenAmount "
                sql &= ", vv.DiscountAmount "
                ' OrigOpenAmount carries the same value as OpenAmount, and ASC_Selected starts at
                ' 0 on every row.
                sql &= ", vv.OpenAmount as OrigOpenAmount, 0 as ASC_Selected, vv.VoucherDescription as Description "
                sql &= " from vVoucher vv "
                ' The left join adds one row per user with access to the voucher's GL company,
                ' which is why the select uses distinct to return each voucher once.
                sql &= " left outer join tUserGLCompanyAccess gla (nolock) on vv.GLCompanyKey = gla.GLCompanyKey"
                sql &= " Where vv.CompanyKey = @companyKey"
                sql &= " and vv.VendorKey = @mlVendorKey"
                ' The default of 0 keeps this filter on and, through ISNULL, matches vouchers with
                ' no GL company; only a negative key such as -1 drops the GL company filter.
                If glCompanyKey >= 0 Then
                    sql &= " and ISNULL(vv.GLCompanyKey,0) = @mlGLCompanyKey"
                End If
                ' Only vouchers not on hold, with a non-zero open amount, Status 4 and the credit
                ' card flag set are payable here.
                sql &= " and ISNULL(vv.OnHold,0) = 0 and vv.OpenAmount <> 0 and vv.Status = 4 and vv.CreditCard = 1"
                ' When restriction is on, a voucher shows only if this user has an access row for
                ' its GL company; vouchers with no access rows at all drop out.
                If restrictToGLCompany = 1 Then
                    sql &= " AND gla.UserKey = @userKey"
                End If
                ' Both date bounds are inclusive, and each is added only when it is still
                ' non-empty after the sentinel clearing above.
                If Len(startDate) > 0 Then
                    sql &= " and InvoiceDate >= @startDate"
                End If
                If Len(endDate) > 0 Then
                    sql &= " and InvoiceDate <= @endDate"
                End If
                sql &= " ORDER BY APAccountFullName, InvoiceDate "
                addTable(db.ExecuteDataTable(CommandType.Text, sql), "creditcardcharges")

                Return setResponse()

            Else

                Return setResponse()

            End If

        End Function
        ''' <summary>
        ''' Adds the "CCVendors" table from sptGLAccountGetVendorCCList for the current company and
        ''' user; loadModule calls it.
        ''' </summary>
        Private Sub getCreditCardVendorList()

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            addTable(db.ExecuteDataTable(CommandType.StoredProcedure, "sptGLAccountGetVendorCCList"), "CCVendors")

        End Sub

#End Region

#Region " Pay Invoices "
        'renamed create_payments to match Brokers Payments pay invoices
        Public Function createPayments(ByVal request As ASObject) As ASObject

            'Check Access
            If initRequest(request, True) = False Then Return response
            If hasRight("purch_editpayment") = False Then Return setResponseAccessDenied()
            ' A separate session loaded for the current user, passed to LogEvent when each new
            ' payment is logged.
            Dim dbAudit As New DBSession
            dbAudit.Load("user", userKey)

            'Load the selection information
            Dim vouchers As Array = CType(parms("vouchers"), Array)

            Dim ps As ASObject = CType(parms("search"), ASObject)
            Dim cashAccountKey As Int64 = OverrideBlank(ps("CashAccountKey"), 0, "")
            Dim vendorKey As Int64 = OverrideBlank(ps("VendorKey"), 0, "")
            Dim finAccountKey As Int64 = OverrideBlank(ps("FinanceAccountKey"), 0, "")
            Dim finAmount As Double = OverrideBlank(ps("FinanceCharge"), 0, "", 2)
            Dim totalAmount As Double = OverrideBlank(ps("TotalAmountToPay"), 0, "", 2)
            Dim paymentDate As Date = CType(OverrideBlank(ps("PaymentDate"), ""), Date)
            Dim classKey As Int64 = OverrideBlank(ps("ClassKey"), 0, "")


            'Is a class required
            Dim sfc As New Functions
            ' A RequireClasses value of 1 means a payment must carry a class.
            Dim requireClasses As Int64 = OverrideNull(sfc.GetPreference(companyKey, "RequireClasses"), 0)


            'Will be passed back to the client
            Dim newPayKeys As String = ""

            ' Rejects the request before any temp table or database write, so nothing needs
            ' cleaning up on this path.
            If requireClasses = 1 And classKey = 0 Then
                appendError("A Class is required", "row")
                Return setResponse()
            End If

            'create temp table for the transaction creation procedure
            db.AutoCloseConnection = False
            db.RemoveParameters()
            ' The insert below fills only VoucherKey, Amount and Discount, leaving GLCompanyKey,
            ' VendorKey and OnePaymentPerVoucher NULL. The stored procedure reads this table by
            ' name, so connection auto-close is turned off first to keep the session that owns it
            ' alive.
            db.ExecNonQuery(CommandType.Text, "create table #tVoucherSelect (VoucherKey int, GLCompanyKey int null, VendorKey int NULL, OnePaymentPerVoucher int NULL, Amount money, Discount money)", True)

            'Populate the tmp table
            Dim vk As Int64
            Dim amnt As Double
            Dim discAmnt As Double

            'Get vouchers & insert into temp DB table
            For Each o In vouchers

                vk = OverrideBlank(o("VoucherKey"), 0, "")
                amnt = OverrideBlank(o("OpenAmount"), 0, "", 2)
                discAmnt = OverrideBlank(o("DiscountAmount"), 0, "", 2)

                ' One insert per voucher; the Int64 key is concatenated directly and the amounts
                ' pass through SQLNumber.
                db.ExecNonQuery(CommandType.Text, "insert #tVoucherSelect (VoucherKey,Amount,Discount) values (" & vk & ", " & SQLNumber(amnt) & "," & SQLNumber(discAmnt) & ")", True)

            Next

            db.RemoveParameters()
            ' Class key 0 is handed to DBValue with 0 as its second argument, and the new payment
            ' keys come back through the 500-character output parameter.
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@VendorKey", SqlDbType.Int, vendorKey)
            db.AddParameter("@CashAccountKey", SqlDbType.Int, cashAccountKey)
            db.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, paymentDate)
            db.AddParameter("@ClassKey", SqlDbType.Int, DBValue(classKey, 0))
            db.AddParameterDec("@TotalAmount", totalAmount)
            db.AddParameterDec("@FinanceAmount", finAmount)
            db.AddParameter("@FinanceAccountKey", SqlDbType.Int, finAccountKey)
            db.AddParameter("@NewPaymentKeys", SqlDbType.VarChar, ParameterDirection.Output, 500)
            db.ExecNonQuery("sptPaymentProcessSelectionCC")

            ' Negative return codes become row errors whose text is the code itself; any other
            ' negative code reports "The payment could not be created" with the number. A zero or
            ' positive result reads the new keys.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("-1", "row")
                    Case -2
                        appendError("-2", "row")
                    Case -3
                        appendError("-3", "row")
                    Case -4
                        appendError("-4", "row")
                    Case -5
                        appendError("-5", "row")
                    Case -6
                        appendError("-6", "row")
                    Case Else
                        appendError("The payment could not be created " & db.ReturnValue, "row")
                End Select
            Else
                newPayKeys = OverrideNull(db.GetParameterValue("@NewPaymentKeys"), "")
            End If

            ' The temp table belongs to this connection's session, so all work that needs it must
            ' finish before this line.
            db.CloseConnection() 'Need to close before we can reuse the DB object

            'Go get new payment info for the Grid
            If newPayKeys.Length > 0 Then
                'Get the grid data and send it back
                Dim newPaySQL As String = ""
                ' Keys come back pipe-separated, e.g. "101|102" becomes "101,102". Anything that
                ' is not a plain comma list of digits becomes NULL, so "in (NULL)" matches no rows
                ' and no events are logged.
                newPayKeys = newPayKeys.Replace("|", ",")
                If Not Regex.IsMatch(newPayKeys, "^\s*\d+\s*(,\s*\d+\s*)*$") Then newPayKeys = "NULL"
                newPaySQL = "select c.VendorID, p.* from tPayment p (nolock) "
                newPaySQL &= " inner join tCompany c (nolock) on p.VendorKey = c.CompanyKey "
                newPaySQL &= " where p.PaymentKey in (" & newPayKeys & ")"
                db.RemoveParameters()
                ' The view's table copy goes back to the client as "newPayments", while the view
                ' itself drives the event loop.
                Dim pv As DataView = db.ExecuteDataView(CommandType.Text, newPaySQL)
                Dim newPayments As DataTable = pv.ToTable
                addTable(newPayments, "newPayments")

                ' add event
                Dim createdPayKey As Int64
                Dim payRow As DataRowView
                Dim opsEventDesc As String = ""
                For Each payRow In pv
                    createdPayKey = OverrideNull(payRow("PaymentKey"))
                    opsEventDesc = "Payment was generated on Pay Credit Cards page"
                    ' Includes the CheckNumber in the event text when the payment has one, e.g.
                    ' "Payment 5001 was generated on Pay Credit Cards page".
                    If OverrideBlank(payRow("CheckNumber"), "") <> "" Then
                        opsEventDesc = "Payment " & payRow("CheckNumber") & " was generated on Pay Credit Cards page"
                    End If
                    sfc.LogEvent(dbAudit, "Payment", createdPayKey, "Insert", Nothing, opsEventDesc, OverrideBlank(payRow("CheckNumber"), ""), OverrideBlank(payRow("VendorID"), ""))
                Next
            End If

            Return setResponse()

        End Function
#End Region

#Region " Pay Invoices with Prepayments "
        'renamed create_payments_prepay to match Brokers Payments pay invoices with prepayments
        Public Function createPaymentsWithPrepayments(ByVal request As ASObject) As ASObject

            'Check Access
            If initRequest(request, True) = False Then Return response
            If hasRight("purch_editpayment") = False Then Return setResponseAccessDenied()
            ' Same flow as createPayments, except selected prepayments also go to the stored
            ' procedure and the user key is passed as a parameter. Error codes are grouped by
            ' range, and keys are read only on a positive return.
            Dim dbAudit As New DBSession
            dbAudit.Load("user", userKey)

            'Load the selection information
            Dim vouchers As Array = CType(parms("vouchers"), Array)
            Dim prepayments As Array = CType(parms("prepayments"), Array)
            Dim ps As ASObject = CType(parms("search"), ASObject)
            Dim cashAccountKey As Int64 = OverrideBlank(ps("CashAccountKey"), 0, "")
            Dim vendorKey As Int64 = OverrideBlank(ps("VendorKey"), 0, "")
            Dim finAccountKey As Int64 = OverrideBlank(ps("FinanceAccountKey"), 0, "")
            Dim finAmount As Double = OverrideBlank(ps("FinanceCharge"), 0, "", 2)
            Dim totalAmount As Double = OverrideBlank(ps("TotalAmountToPay"), 0, "", 2)
            Dim paymentDate As Date = CType(OverrideBlank(ps("PaymentDate"), ""), Date)
            Dim classKey As Int64 = OverrideBlank(ps("ClassKey"), 0, "")


            'Is a class required
            Dim sfc As New Functions
            Dim requireClasses As Int64 = OverrideNull(sfc.GetPreference(companyKey, "RequireClasses"), 0)


            'Will be passed back to the client
            Dim newPayKeys As String = ""

            If requireClasses = 1 And classKey = 0 Then
                appendError("A Class is required", "row")
                Return setResponse()
            End If

            'Load the selection information
            db.AutoCloseConnection = False
            db.RemoveParameters()
            ' Two session temp tables are needed: #ccc_in for the selected vouchers and #prepay_in
            ' for the selected prepayment keys; both live only as long as the held-open
            ' connection.
            db.ExecNonQuery(CommandType.Text, "create table #ccc_in (VoucherKey int null, Amount money null, Discount money null)", True)
            db.ExecNonQuery(CommandType.Text, "create table #prepay_in (PaymentKey int null)", True)

            'Populate the tmp table
            Dim vk As Int64
            Dim amnt As Double
            Dim discAmnt As Double
            Dim myString As String = ""

            'Get vouchers & insert into temp DB table
            For Each o In vouchers
                ' Builds one multi-row VALUES list, so two vouchers give "(12, 100.5, 0)" and
                ' ",(13, 40, 0)" on separate lines. The amounts are concatenated as plain Double
                ' text rather than through SQLNumber.
                If myString.Length > 0 Then
                    myString &= vbCrLf & ","
                End If
                vk = OverrideBlank(o("VoucherKey"), 0, "")
                amnt = OverrideBlank(o("OpenAmount"), 0, "", 2)
                discAmnt = OverrideBlank(o("DiscountAmount"), 0, "", 2)
                myString &= "(" & vk & ", " & amnt & ", " & discAmnt & ")"
            Next

            ' Skips the insert when no vouchers were sent, because an empty VALUES list would not
            ' be valid SQL.
            If myString.Length > 0 Then
                db.ExecNonQuery(CommandType.Text, "insert #ccc_in (VoucherKey, Amount, Discount) values " & myString, True)
            End If

            Dim pk As Int64
            ' Prepayments are inserted one row per key, unlike the batched voucher insert above.
            For Each o In prepayments
                pk = OverrideBlank(o("PaymentKey"), 0, "")
                db.ExecNonQuery(CommandType.Text, "insert #prepay_in (PaymentKey) values (" & pk & ")", True)
            Next

            'Call stored procedure to create the payment
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@VendorKey", SqlDbType.Int, vendorKey)
            db.AddParameter("@CashAccountKey", SqlDbType.Int, cashAccountKey)
            db.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, paymentDate)
            db.AddParameter("@ClassKey", SqlDbType.Int, DBValue(classKey, 0))
            db.AddParameterDec("@TotalAmount", totalAmount)
            db.AddParameterDec("@FinanceAmount", finAmount)
            db.AddParameter("@FinanceAccountKey", SqlDbType.Int, finAccountKey)
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)
            db.AddParameter("@NewPaymentKeys", SqlDbType.VarChar, ParameterDirection.Output, 500)
            db.ExecNonQuery("sptPaymentProcessSelectionCCPrepay")

            ' Codes -1 to -99 are general errors, for example -1 gives the row error "-1".
            If db.ReturnValue > -100 And db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("-1", "row")
                    Case Else
                        appendError("An error occurred " & db.ReturnValue, "row")
                End Select
            End If
            ' Codes -101 to -999 concern prepayments, e.g. -102 lands here. The exact values -100
            ' and -1000 match none of these three blocks, so they add no error.
            If db.ReturnValue > -1000 And db.ReturnValue < -100 Then
                Select Case db.ReturnValue
                    Case -101
                        appendError("-101", "row")
                    Case -102
                        appendError("-102", "row")
                    Case -103
                        appendError("-103", "row")
                    Case -104
                        appendError("-104", "row")
                    Case Else
                        appendError("A prepayment could not be applied " & db.ReturnValue, "row")
                End Select
            End If
            ' Codes below -1000 mean the payment itself could not be created.
            If db.ReturnValue < -1000 Then
                Select Case db.ReturnValue
                    Case -1001
                        appendError("-1001", "row")
                    Case -1002
                        appendError("-1002", "row")
                    Case -1003
                        appendError("-1003", "row")
                    Case -1004
                        appendError("-1004", "row")
                    Case -1005
                        appendError("-1005", "row")
                    Case -1006
                        appendError("-1006", "row")
                    Case Else
                        appendError("The payment could not be created " & db.ReturnValue, "row")
                End Select
            End If

            ' A return of 0 adds no error and reads no keys here, so the response then carries
            ' neither errors nor newPayments.
            If db.ReturnValue > 0 Then newPayKeys = OverrideNull(db.GetParameterValue("@NewPaymentKeys"), "")

            db.CloseConnection() 'Need to close before we can reuse the DB object

            'Go get new payment info for the Grid
            If newPayKeys.Length > 0 Then
                'Get the grid data and send it back
                Dim newPaySQL As String = ""
                newPayKeys = newPayKeys.Replace("|", ",")
                If Not Regex.IsMatch(newPayKeys, "^\s*\d+\s*(,\s*\d+\s*)*$") Then newPayKeys = "NULL"
                newPaySQL = "select c.VendorID, p.* from tPayment p (nolock) "
                newPaySQL &= " inner join tCompany c (nolock) on p.VendorKey = c.CompanyKey "
                newPaySQL &= " where p.PaymentKey in (" & newPayKeys & ")"
                db.RemoveParameters()
                Dim pv As DataView = db.ExecuteDataView(CommandType.Text, newPaySQL)
                Dim newPayments As DataTable = pv.ToTable
                addTable(newPayments, "newPayments")

                ' add event
                Dim createdPayKey As Int64
                Dim payRow As DataRowView
                Dim opsEventDesc As String = ""
                For Each payRow In pv
                    createdPayKey = OverrideNull(payRow("PaymentKey"))
                    opsEventDesc = "Payment was generated on Pay Credit Cards page"
                    If OverrideBlank(payRow("CheckNumber"), "") <> "" Then
                        opsEventDesc = "Payment " & payRow("CheckNumber") & " was generated on Pay Credit Cards page"
                    End If
                    sfc.LogEvent(dbAudit, "Payment", createdPayKey, "Insert", Nothing, opsEventDesc, OverrideBlank(payRow("CheckNumber"), ""), OverrideBlank(payRow("VendorID"), ""))
                Next
            End If

            Return setResponse()

        End Function
        ''' <summary>
        ''' Applies the selected vouchers against an existing payment given by PaymentKey through
        ''' sptPaymentProcessSelectionPrepay, using the same temp-table handoff as the create calls.
        ''' </summary>
        Public Function applyToOverPayment(ByVal request As ASObject) As ASObject

            'Check Access
            If initRequest(request, True) = False Then Return response

            ' Set to 1 only for return codes -1 and -2, and always written to
            ' data("validationError"), so the client receives 0 or 1.
            Dim overPaymentVouchers As Integer = 0
            Dim vouchers As Array = CType(parms("vouchers"), Array)
            Dim ps As ASObject = CType(parms("search"), ASObject)
            Dim paymentKey As Int64 = OverrideBlank(ps("PaymentKey"), 0, "")

            'Throw the selected vouchers at the sproc
            db.AutoCloseConnection = False
            db.RemoveParameters()
            ' Unlike the table in createPayments, this one has no OnePaymentPerVoucher column.
            db.ExecNonQuery(CommandType.Text, "create table #tVoucherSelect (VoucherKey int, GLCompanyKey int null, VendorKey int NULL, Amount money, Discount money)", True)

            For Each o In vouchers
                Dim vk As Int64 = OverrideBlank(o("VoucherKey"), 0, "")
                Dim amnt As Double = OverrideBlank(o("OpenAmount"), 0, "", 2)
                Dim discAmnt As Double = OverrideBlank(o("DiscountAmount"), 0, "", 2)
                db.ExecNonQuery(CommandType.Text, "insert #tVoucherSelect (VoucherKey,Amount,Discount) values (" & vk & ", " & SQLNumber(amnt) & "," & SQLNumber(discAmnt) & ")", True)
            Next

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey)
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)
            db.ExecNonQuery(CommandType.StoredProcedure, "sptPaymentProcessSelectionPrepay", True)

            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        overPaymentVouchers = 1
                        appendError("-1", "row")
                    Case -2
                        overPaymentVouchers = 1
                        appendError("-2", "row")
                    Case -3
                        appendError("-3", "row")
                    Case -4
                        appendError("-4", "row")
                    Case Else
                        appendError("A payment could not be created " & db.ReturnValue, "row")
                End Select
            End If

            ' Closed even after an error, so the temp table is released on every path that reaches
            ' here.
            db.CloseConnection() 'Need to close before we can reuse the DB object

            data("validationError") = overPaymentVouchers

            Return setResponse()
        End Function


#End Region

        ''' <summary>
        ''' Public entry that returns data("CashBalance"); it turns PaymentDate into a short date
        ''' string in the current culture and calls the private overload of the same name.
        ''' </summary>
        Public Function getAccountCashBalance(ByVal request As ASObject) As ASObject

            If initRequest(request, True) = False Then Return response

            data("CashBalance") = getAccountCashBalance(OverrideBlank(parms("CashAccountKey"), 0, ""), CType(parms("PaymentDate"), Date).ToShortDateString)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Sums Debit minus Credit for one GL account up to and including the date; debits of 500
        ''' and credits of 200 give 300.
        ''' </summary>
        Private Function getAccountCashBalance(ByVal cashAccountKey As Int64, ByVal paymentDate As String) As Double

            Dim sql As Object
            Dim row As DataRow
            Dim cashBalance As Double = 0.00

            'Sum my transactions for this account
            sql = " select ISNULL(SUM(Debit - Credit), 0) AS CashBalance "
            sql &= " from tTransaction (nolock) "
            ' The company and account keys are concatenated as numbers, while the date goes in as
            ' a parameter.
            sql &= " where CompanyKey = " & companyKey
            sql &= " and GLAccountKey = " & cashAccountKey
            sql &= " and TransactionDate <= @paymentDate"

            db.RemoveParameters()
            db.AddParameter("@paymentDate", paymentDate)
            row = db.ExecuteDataRow(CommandType.Text, sql)

            ' If no row comes back, the balance stays at 0.00.
            If db.Populated = True Then
                cashBalance = OverrideNull(row("CashBalance"), 0, 2)
            End If

            Return cashBalance

        End Function

        ''' <summary>
        ''' Returns one GL company's record from sptGLCompanyGet as an ASObject under "glCompany",
        ''' ending with response rather than setResponse.
        ''' </summary>
        Public Function getGLCompanyDefaults(ByVal request As ASObject) As ASObject

            If initRequest(request, True) = False Then Return response

            Dim gc As ASObject

            Dim glCompanyKey As Int64 = OverrideBlank(parms("GLCompanyKey"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@GLCompanyKey", glCompanyKey)
            gc = db.ExecuteASObject(CommandType.StoredProcedure, "sptGLCompanyGet", "")

            data("glCompany") = gc

            Return response
        End Function
        ''' <summary>
        ''' Returns the vendor's open prepayments as the "prepayments" table, filtered by GL
        ''' company, current user and the filter currency; blank search values become 0 or an empty
        ''' string.
        ''' </summary>
        Public Function getPrepayments(ByVal request As ASObject) As ASObject

            'Check Access
            If initRequest(request, True) = False Then Return response

            Dim ps As ASObject = CType(parms("search"), ASObject)

            'Get open pre-payments list for a vendor
            db.RemoveParameters()
            db.AddParameter("@VendorKey", OverrideBlank(ps("VendorKey"), 0, ""))
            db.AddParameter("@GLCompanyKey", OverrideBlank(ps("GLCompanyKey"), 0, ""))
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@CurrencyID", OverrideBlank(ps("FilterCurrencyID"), ""))
            Dim dt As DataTable = db.ExecuteDataTable(CommandType.StoredProcedure, "sptVoucherGetPrepaymentsForVendor")
            addTable(dt, "prepayments")

            'Return the data and end
            Return response

        End Function

#End Region

    End Class
End Namespace
