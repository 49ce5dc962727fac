' Serves the accounting Today page to a remote client. Each public function first calls
' initRequest and returns the base response when it fails; most then fill data and return
' setResponse. Page setup comes from loadGLCompanies, loadToday and loadItemList. The My Tasks
' panel counts and lists open items through spTodayGLOpenItems, and the daily feed pulls
' action-log rows and rewrites their subjects. Recurring transactions are generated only after an
' entity-specific rights check, and getBalances stages GL company keys and currency rates in
' session temp tables before running the balance sheet procedure. Each step clears the d parameter
' list before adding its own parameters, except in generate, where the rights query's
' @RecurTranKey is left in place for the generate procedure.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Math
Imports WJAPI
Imports System.Web.HttpContext
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.GL
Public Class GLToday
    Inherits GALTEVIO.Framework.RemoteObjectHandler


#Region "Load Methods"
    ''' <summary>
    ''' Class-level DBSession; the locals named s in loadToday, loadItemList and getBalances shadow
    ''' it inside those methods.
    ''' </summary>
    Private s As New GALTEVIO.Framework.DBSession()
    ' Load the GL Companies for the Company
    Public Function loadGLCompanies(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            d.RemoveParameters()
            ' spInitLoad is given the list name tGLCompany with a null @CheckTime, scoped by both
            ' company and user.
            d.AddParameter("@List", "tGLCompany")
            d.AddParameter("@CheckTime", DBNull.Value)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            'Convert the action date to the users time zone.
            data("glCompanies") = TableToLocalTime(d.ExecuteDataTable("spInitLoad"), "ActionDate", timeZoneIndex)

            ' The company preference row supplies the multi-company closing date. The GL options
            ' come separately from sptPreferenceGetGLOptionsApp, whose ActionDate is shifted to
            ' the user's time zone as well.
            Dim pref As DataRow = f.GetPreferenceRow(companyKey)
            Dim msg As Object
            msg = u.DBValue(pref("MultiCompanyClosingDate"))
            data("multiCompanyClosingDate") = msg

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            data("preference") = ASObjectToLocalTime(d.ExecuteASObject("sptPreferenceGetGLOptionsApp"), "ActionDate", timeZoneIndex)
            Return response
        Else
            Return response
        End If
    End Function

    ' Get page data
    Public Function loadToday(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            ' Access to the page requires the menu_todayAccounting right; without it the
            ' access-denied response is returned before any setup or query runs.
            If Not hasRight("menu_todayAccounting", True) Then
                Return setResponseAccessDenied()
            End If
            Dim s As String
            ' The setup lists are built and packaged only while loaded("loaded") is false. The
            ' currency rates further down are fetched on every call.
            If Not loaded("loaded") Then
                ' s, n and o are comma-separated name lists and c is pipe-separated; all four go
                ' to packageSetup with data. A name added here needs the separator of its own
                ' list, including the leading comma on each appended piece.
                s = "w_zipcode,w_citycode,w_unittype" +
                ",w_location" +
                ",purchasingTodaySection" +
                ",billingusetimesheet"

                Dim n As String = "adminUserSettings"
                n = n + ",gl_post,gl_journalentry,gl_view_journalentry,gl_forecast,gl_budget,laborbud_edit"
                n = n + ",billingeditinvoice,billingpayments"
                n = n + ",purch_editvoucher,purch_viewvoucher,purch_editpayment,purch_usecreditcard"
                n = n + ",purch_printchecks"
                n = n + ",acct_metrics"
                n = n + ",billingviewinvoice,prjViewToDos,gl_accountrecs,caladdmeetings"
                n = n + ",calUseCalendar,prjEditToDos,useActivities,billingusetimesheet"
                n = n + ",adminsetup_GLSettings"
                ' The report rights are appended as one string; each name inside it still needs
                ' its comma.
                n += ",acct_projectwip,acct_gl_balsheet,acct_gl_cashprojection,acct_gl_trailbal,acct_gl_genledger,acct_gl_pl_ytd,acct_gl_statement_cashflow,acct_client_gl_pl_ytd,acct_projectprofit,concentricClientPLRpt,concentricDeptPLRpt,rptOverheadAllocationDetail,acct_gl_mc_realized,acct_gl_mc_unrealized,acct_gl_uncleared,acct_ap_accruedorder"
                Dim o As String = "RestrictToGLCompany,UseGLCompany,MultiCurrency,ShowServicesOnGrid,ReqServiceOnTime,ReqProjectOnTime,RequireCommentsOnTime,RequireUserTimeDetails,Customizations,FirstMonth,LoadNext50Conversations"
                Dim c As String = "myTasks|glToday|purchasingToday|printCheck"
                packageSetup(data, s, n, o, c)
                Dim GLCompany As Long
                Dim GLCompanyName, GLCompanyID As String
                Try
                    ' The stored GL company selection is read from data under init, session,
                    ' glToday after packageSetup has been given data. A blank value falls back to
                    ' -1 for the key, All for the ID and an empty name.
                    GLCompany = OverrideBlank(data("init")("session")("glToday")("GLCompanyKey"), -1)
                    GLCompanyID = OverrideBlank(data("init")("session")("glToday")("GLCompanyID"), "All")
                    GLCompanyName = OverrideBlank(data("init")("session")("glToday")("GLCompanyName"), "")
                    data.Add("GLCompanyKey", GLCompany)
                    data.Add("GLCompanyID", GLCompanyID)
                    data.Add("GLCompanyName", GLCompanyName)
                Catch ex As Exception
                End Try
            End If
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            ' These latest rates use GL company -1 with null currency and as-of date.
            ' getCurrencyRates calls the same procedure with a dated @AsOfDate instead.
            d.AddParameter("@GLCompanyKey", -1)
            d.AddParameter("@CurrencyID", DBNull.Value)
            d.AddParameter("@AsOfDate", DBNull.Value)
            data.Add("currencyRates", d.ExecuteDataTable("sptCurrencyGetLastRatesAllCurrencies"))


            Return setResponse()
        Else
            Return response
        End If

    End Function

    ' Get page data
    Public Function loadItemList(ByVal request As ASObject) As ASObject

        If initRequest(request, True) Then

            ' Repeats loadToday's first-load packaging with a shorter set: adminUserSettings as n,
            ' an empty o, and myTasks plus openItemsList as c.
            If Not loaded("loaded") Then
                Dim s As String  ' string list of parameters
                s = "w_zipcode,w_citycode,w_unittype" +
                ",w_location"

                Dim n As String = "adminUserSettings"
                Dim o As String = ""

                Dim c As String = "myTasks|openItemsList"
                packageSetup(data, s, n, o, c)
            End If

            Return setResponse()
        Else
            Return response
        End If

    End Function

#End Region

#Region "My Tasks"

    Private Enum OpenItemQuery
        UnpostedTransactions = 1
        UnapprovedTransactions = 2
        ScheduledTransactions = 5
        OpenBankRecs = 7
    End Enum

    Public Function getOpenItemsCounts(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then

            Dim acctList As New ASObject
            Dim openItems As New ASObject
            ' acctList starts from the user's saved settings, taken from the glToday entry that
            ' AppSession.getSettings returns.
            Dim app As GALTEVIO.Framework.AppSession = New GALTEVIO.Framework.AppSession(CStr(userKey))
            'load collapsed properties from user settings.  

            acctList = CType(app.getSettings(userKey, "glToday")("glToday"), ASObject)
            ' Request settings win: a saved key is copied in only where the request lacks it. For
            ' example, saved UnpostedTransactions 1 and OpenBankRecs 1 merged with a request of
            ' OpenBankRecs 0 gives UnpostedTransactions 1 and OpenBankRecs 0.
            If parms.ContainsKey("settings") Then
                Dim GLacctSettings As ASObject = parms("settings")
                For Each de As DictionaryEntry In acctList
                    If Not GLacctSettings.ContainsKey(de.Key) Then
                        GLacctSettings(de.Key) = de.Value
                    End If
                Next
                acctList = GLacctSettings
            End If

            ' refreshCounts defaults to False and is forwarded to each spTodayGLOpenItems count as
            ' @ClearCache.
            Dim refreshCounts As Boolean = OverrideBlank(parms("refreshCounts"), False)
            ' A section is counted only when its flag equals "1". A missing flag or any other
            ' value leaves that key out of openItemsCounts.
            If acctList("UnpostedTransactions") = "1" Then
                ' countOnly 1 means no rows are read; the procedure's return value becomes the
                ' count.
                openItems("UnpostedTransactions") = getOpenItems(OpenItemQuery.UnpostedTransactions, 1, , refreshCounts)
            End If
            If acctList("UnapprovedTransactions") = "1" Then
                openItems("UnapprovedTransactions") = getUnapprovedTransactionCount()
            End If
            If acctList("ScheduledTransactions") = "1" Then
                openItems("ScheduledTransactions") = getOpenItems(OpenItemQuery.ScheduledTransactions, 1, , refreshCounts)
            End If
            If acctList("OpenBankRecs") = "1" Then
                openItems("OpenBankRecs") = getOpenItems(OpenItemQuery.OpenBankRecs, 1, , refreshCounts)
            End If
            data.Add("openItemsCounts", openItems)
            Return setResponse()
        Else
            Return response
        End If
    End Function
    ''ajax request
    Public Function getOpenItems(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then

            ' The query defaults to 7, OpenBankRecs, when the request gives none. The rows come
            ' back through the ByRef table argument and are added as openItems.
            Dim openItemQuery As OpenItemQuery = OverrideBlank(parms("openItemQuery"), 7)
            getOpenItems(openItemQuery, 0, dt)

            addTable(dt, "openItems")

            Return setResponse()
        Else
            Return response
        End If
    End Function


    ' Count Open Items
    Private Function getOpenItems(ByVal OpenItemQuery As OpenItemQuery,
                                  ByVal countOnly As Byte,
                                  Optional ByRef table As DataTable = Nothing,
                                  Optional ByVal refreshCounts As Boolean = False) As Long

        Dim count As Long = 0

        d.RemoveParameters()
        d.AddParameter("@ListEnum", OpenItemQuery)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CountOnly", countOnly)
        d.AddParameter("@ClearCache", DBBoolValue(refreshCounts))

        ' With a nonzero countOnly the procedure runs without reading rows; otherwise its rows
        ' fill the caller's ByRef table. The return value is read in both modes.
        If countOnly Then
            'Return just count
            d.ExecNonQuery("spTodayGLOpenItems")
        Else
            table = d.ExecuteDataTable("spTodayGLOpenItems")
        End If
        'return value is row count available or failure code

        count = d.ReturnValue
        Return count

    End Function

    Private Function getUnapprovedTransactionCount() As Long
        Dim count As Long = 0

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@GLCompanyKey", SqlDbType.Int, -1)
        d.AddParameter("@StartDate", SqlDbType.DateTime, DBNull.Value)
        d.AddParameter("@EndDate", SqlDbType.DateTime, DBNull.Value)
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)
        Dim dt As DataTable = d.ExecuteDataTable("spRptGLMissingTransactions")

        If d.Populated Then
            count = dt.Rows.Count
        End If
        Return count
    End Function

    'Get list of Open Items for main panel
    Public Function getOpenItemList(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            ' The query defaults to 0 when missing. Unlike getOpenItems, this path sends no
            ' @ClearCache and returns the table directly as openItemsList.
            Dim openItemQuery As OpenItemQuery = OverrideBlank(parms("openItemQuery"), 0)

            data.Add("openItemsList", getOpenItemList(openItemQuery))
            Return setResponse()
        Else
            Return response
        End If
    End Function
    ' Get list of open items
    Private Function getOpenItemList(ByVal OpenItemQuery As OpenItemQuery) As DataTable

        d.RemoveParameters()
        d.AddParameter("@ListEnum", OpenItemQuery)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CountOnly", 0)

        dt = d.ExecuteDataTable("spTodayGLOpenItems")

        Return dt
    End Function

#End Region

#Region "Calendar"

    'Get loads events for today moved on to activity.today instead of loading in spinit2 for all projects today
    Public Function getEvents(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then

            ' Events and calendar list come from User.Today.loadTodayMeetingsAndTime, which
            ' receives this same request object. Only those two keys are copied into this
            ' response.
            Dim todayAndTime As ASObject = WJAPP.Modules.User.Today.loadTodayMeetingsAndTime(request)
            data("events") = todayAndTime("events")
            data("calendarList") = todayAndTime("calendarList")

            Return setResponse()

        Else
            Return response
        End If
    End Function


#End Region

#Region "Daily Feed"

    Public Function getDailyFeed(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            ' actionDate is read twice, both times defaulting to today: as a Date to compute the
            ' time-zone offset, and as a string passed on as @FeedDate. projectOption defaults to
            ' 0.
            Dim feedDate As Date = OverrideBlank(parms("actionDate"), Today)
            Dim actionDate As String = OverrideBlank(parms("actionDate"), Today.ToShortDateString)
            Dim currentUserOnly As Boolean = OverrideBlank(parms("currentUserOnly"), False)
            data("dailyFeed") = getDailyFeed(actionDate, OverrideBlank(parms("projectOption"), 0), feedDate, currentUserOnly)

            Return setResponse()
        Else
            Return response
        End If
    End Function

    ' Get activity log records for indicated date.
    Private Function getDailyFeed(ByVal ActionDate As String,
                                  ByVal projectOption As Long,
                                  ByVal currentDate As Date,
                                  Optional ByVal currentUserOnly As Boolean = False) As DataTable

        ' Calculate UTC difference
        Dim dr As DataRow = f.GetUserRow(userKey)
        ' The offset is computed for the feed date and the user's TimeZone. Only its whole-hour
        ' part, ts.Hours, reaches the procedure, so an offset of -5:30 is sent as -5.
        Dim ts As TimeSpan = getTimeZoneOffset(currentDate, dr("TimeZone"))

        Dim currentUser As Long
        ' currentUserOnly sends the session user as @UserKey; otherwise -1 is sent.
        ' @SessionUserKey always carries the session user.
        If currentUserOnly Then
            currentUser = userKey
        Else
            currentUser = -1
        End If

        ' Call stored procedure
        d.RemoveParameters()
        d.AddParameter("@UserKey", currentUser)
        d.AddParameter("@DepartmentKey", -1)
        d.AddParameter("@ProjectOption", projectOption)
        d.AddParameter("@GLCompanyKey", -1)
        d.AddParameter("@SessionUserKey", userKey)
        d.AddParameter("@FeedDate", ActionDate)
        d.AddParameter("@UTCOffsetHours", ts.Hours)
        d.AddParameter("@ShowBlankProjects", 1)
        dt = d.ExecuteDataTable("sptActionLogGetList")

        ' Clean up data before returning table
        TableToLocalTime(dt, "ActionDate", dr("TimeZone"))
        ActivityToConversation(dt, "EntitySubject")
        SpecifyClientVendorInvoice(dt, "EntitySubject")

        Return dt

    End Function

    ''' <summary>
    ''' Prefixes Client or Vendor onto the subject of invoice rows: for an Entity of Client Invoice,
    ''' a subject of Invoice 1042 becomes Client Invoice 1042. The check compares the first seven
    ''' characters case-insensitively, so an already prefixed subject starting with Client is not
    ''' prefixed again. Subjects of six characters or fewer are left alone, a null Entity or subject
    ''' counts as empty, and nothing changes when the table lacks commentField.
    ''' </summary>
    Sub SpecifyClientVendorInvoice(ByRef dt As DataTable, ByVal commentField As String)
        Dim entType, comm, t As String
        For Each row As DataRow In dt.Rows
            entType = OverrideNull(row("Entity"), "")
            If row.Table.Columns.Contains(commentField) Then
                comm = OverrideNull(row(commentField), "")
            Else
                comm = ""
            End If

            If entType = "Client Invoice" Or entType = "Vendor Invoice" Then
                If entType = "Client Invoice" Then
                    t = "Client "
                Else
                    t = "Vendor "
                End If
                If comm.Length > Int(6) Then
                    If comm.Substring(0, 7).ToUpper = "INVOICE" Then
                        comm = t + comm
                        If row.Table.Columns.Contains(commentField) Then
                            row(commentField) = comm
                        End If
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#Region "GL Today Tasks"

    ''' <summary>
    ''' Maps a recurring transaction's Entity code to the right needed to create it. Any other code,
    ''' including an empty one, returns False, so unknown entities are refused.
    ''' </summary>
    Private Function canGenerate(ByVal entity As String) As Boolean
        canGenerate = False
        Select Case entity
            Case "VOUCHER" : canGenerate = hasRight("purch_editvoucher", True)
            Case "PAYMENT" : canGenerate = hasRight("purch_editpayment", True)
            Case "INVOICE" : canGenerate = hasRight("billingeditinvoice", True)
            Case "RECEIPT" : canGenerate = hasRight("billingpayments", True)
            Case "GENJRNL" : canGenerate = hasRight("gl_journalentry", True)
        End Select
    End Function

#End Region

#Region "Recurring Transactions"

    Public Function generate(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then

            d.RemoveParameters()
            ' The key parameter added here stays on the list. The Entity lookup reads it, and
            ' sptRecurTranGenerate runs with the same @RecurTranKey because the list is not
            ' cleared between them. A missing row gives an empty Entity, which is refused.
            d.AddParameter("@RecurTranKey", OverrideBlank(parms("recurTran")("RecurTranKey"), 0))
            If Not canGenerate(OverrideNull(d.ExecScalar(CommandType.Text, "select Entity from tRecurTran (nolock) where RecurTranKey = @RecurTranKey"), "")) Then
                appendError("You do not have the right to create this kind of transaction", "row")
                Return setResponse()
            End If
            ' A generation failure is recorded as a row error rather than thrown. newKey is still
            ' taken from ReturnValue after either outcome.
            Try
                d.ExecNonQuery("sptRecurTranGenerate")
            Catch ex As Exception
                appendError("The recurring transaction could not be generated updated. " + ex.Message, "row")
            End Try
            data.Add("newKey", d.ReturnValue)

            Return setResponse()
        Else
            Return response
        End If
    End Function

    Public Function generateMultiple(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            Dim selectedItems As Array = parms("selectedItems")
            Dim anyBadEntries As Boolean = False
            Dim entity As String = ""
            ' An empty selectedItems array returns without errors and without returnItems.
            If selectedItems.Length = 0 Then
                Return setResponse()
            End If
            ' For a single item, a missing right is reported as a row error, and NewKey is set
            ' even when generation throws. The loop below sets NewKey only after a successful call
            ' and reports all refused items with one combined message.
            If selectedItems.Length = 1 Then
                entity = OverrideBlank(selectedItems(0)("Entity"), "")
                If canGenerate(entity) Then
                    d.RemoveParameters()
                    d.AddParameter("@RecurTranKey", OverrideBlank(selectedItems(0)("RecurTranKey"), 0))
                    Try
                        d.ExecNonQuery("sptRecurTranGenerate")
                    Catch ex As Exception
                        appendError("The recurring transaction could not be generated updated. " + ex.Message, "row")
                    End Try
                    selectedItems(0)("NewKey") = d.ReturnValue
                Else
                    appendError("You do not have the right to create this kind of transaction", "row")
                End If
                data.Add("returnItems", selectedItems)
                Return setResponse()
            Else
                ' Each item gets its own fresh parameter list; refused items are skipped and get
                ' no NewKey.
                For index As Int16 = 0 To selectedItems.Length - 1
                    entity = OverrideBlank(selectedItems(index)("Entity"), "")
                    If canGenerate(entity) Then
                        d.RemoveParameters()
                        d.AddParameter("@RecurTranKey", OverrideBlank(selectedItems(index)("RecurTranKey"), 0))
                        Try
                            d.ExecNonQuery("sptRecurTranGenerate")
                            selectedItems(index)("NewKey") = d.ReturnValue
                        Catch ex As Exception
                            appendError("The recurring transaction could not be generated updated. " + ex.Message, "row")
                        End Try
                    Else
                        anyBadEntries = anyBadEntries Or True
                    End If
                Next

                data.Add("returnItems", selectedItems)

                If anyBadEntries Then
                    appendError("Some transactions could not be created because you do not have the right to do so", "row")
                End If

                Return setResponse()
            End If
        Else
            Return response
        End If
    End Function


    Public Function processListAction(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            Dim listEnum As Int32 = OverrideBlank(parms("listEnum"), 0)
            Dim action As Int32 = OverrideBlank(parms("actionKey"), 0)
            Dim items As Array = parms("items")

            Return setResponse()
        Else
            Return response
        End If
    End Function

#End Region

#Region "Balance Sheet"
    Public Function getBalances(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            'declaring items needed to get balances
            Dim balanceDate As String = OverrideBlank(parms("BalanceDate"), Today, "")
            Dim GLCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), -1, "")
            Dim acctTypes As ASObject = parms("acctTypes")
            Dim currencyRates As Array = parms("currencyRates")
            Dim Bank As Integer = OverrideBlank(acctTypes("Bank"), 0, "")
            Dim AR As Integer = OverrideBlank(acctTypes("AR"), 0, "")
            Dim CurrentAsset As Integer = OverrideBlank(acctTypes("CurrentAsset"), 0, "")
            Dim FixedAsset As Integer = OverrideBlank(acctTypes("FixedAsset"), 0, "")
            Dim OtherAsset As Integer = OverrideBlank(acctTypes("OtherAsset"), 0, "")
            Dim AP As Integer = OverrideBlank(acctTypes("AP"), 0, "")
            Dim CurrentLiability As Integer = OverrideBlank(acctTypes("CurrentLiability"), 0, "")
            Dim LongTermLiability As Integer = OverrideBlank(acctTypes("LongTermLiability"), 0, "")
            Dim CreditCard As Integer = OverrideBlank(acctTypes("CreditCard"), 0, "")
            Dim EquityNoClose As Integer = OverrideBlank(acctTypes("EquityNoClose"), 0, "")
            Dim EquityClose As Integer = OverrideBlank(acctTypes("EquityClose"), 0, "")

            ' The connection is kept open across the following statements so the # temp tables
            ' created on it remain visible to spRptBalanceSheetCurrencyToday. It is switched back
            ' on at the end of this branch.
            d.AutoCloseConnection = False
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")
            ' A negative GLCompanyKey, such as the -1 default, leaves #GLCompanyKeys empty.
            ' Otherwise that one key is written into the statement as its numeric string.
            If GLCompanyKey >= 0 Then
                d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" + GLCompanyKey.ToString + ")")
            End If

            'Set up the database to hold the currency rate changes
            Dim s As String = "create table #revaluerate " +
                                "(CurrencyID varchar(30) null, " +
                                "PreviousRate decimal(24,7) null, " +
                                "CurrentRate decimal(24,7) null) "
            d.RemoveParameters()
            ' #revaluerate holds each currency's previous and current rate as decimal(24,7).
            ' setCurrencyRates fills it from the client's currencyRates array and must run after
            ' this create.
            d.ExecNonQuery(CommandType.Text, s)
            setCurrencyRates(currencyRates)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@BalanceDate", balanceDate)
            d.AddParameter("@Bank", Bank)
            d.AddParameter("@AR", AR)
            d.AddParameter("@CurrentAsset", CurrentAsset)
            d.AddParameter("@FixedAsset", FixedAsset)
            d.AddParameter("@OtherAsset", OtherAsset)
            d.AddParameter("@AP", AP)
            d.AddParameter("@CurrentLiability", CurrentLiability)
            d.AddParameter("@LongTermLiability", LongTermLiability)
            d.AddParameter("@CreditCard", CreditCard)
            d.AddParameter("@EquityNoClose", EquityNoClose)
            d.AddParameter("@EquityClose", EquityClose)
            d.AddParameter("@UserKey", userKey)

            Dim dt As DataTable
            dt = d.ExecuteDataTable("spRptBalanceSheetCurrencyToday")
            ' Rows are added as balances only when Populated; the response is returned either way.
            If d.Populated Then
                addTable(dt, "balances")
            End If
            d.AutoCloseConnection = True
        Else
            Return response
        End If

        Return setResponse()
    End Function

    Public Function getCurrencyRates(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            'declaring items needed to get balances
            Dim balanceDate As String = OverrideBlank(parms("BalanceDate"), Today, "")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@GLCompanyKey", -1)
            d.AddParameter("@CurrencyID", DBNull.Value)
            d.AddParameter("@AsOfDate", balanceDate)
            data.Add("currencyRates", d.ExecuteDataTable("sptCurrencyGetLastRatesAllCurrencies"))
            Return setResponse()
        Else
            Return response
        End If
    End Function
    ''' <summary>
    ''' Empties #revaluerate, then inserts one row per rate object. Missing rates default to 1.0 and
    ''' a missing CurrencyID to an empty string. Single quotes in the ID are doubled, so O'K is
    ''' written as 'O''K'. Numbers use the invariant culture, so a rate of 1.25 is written 1.25 even
    ''' where the local decimal separator is a comma.
    ''' </summary>
    Private Sub setCurrencyRates(ByVal revalueRates As Array)
        Dim s As String
        s = "truncate table #revaluerate"
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, s)
        Dim rate As Object
        Dim previous As Double
        Dim current As Double
        Dim pCurrency As String
        For Each rate In revalueRates
            previous = OverrideBlank(rate("PreviousRate"), 1.0, , 7)
            current = OverrideBlank(rate("CurrentRate"), 1.0, , 7)
            pCurrency = OverrideBlank(rate("CurrencyID"), "")
            s = "insert #revaluerate (CurrencyID , PreviousRate, CurrentRate) values ( "
            s = s + "'" + pCurrency.Replace("'", "''") + "'"
            s = s + ", " + previous.ToString(System.Globalization.CultureInfo.InvariantCulture)
            s = s + ", " + current.ToString(System.Globalization.CultureInfo.InvariantCulture)
            s = s + ")"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, s)
        Next
    End Sub
#End Region

#Region "Balance Sheet Today Page"
#Region "Get Out of Balance Status"

    Public Function getOutOfBalance(ByVal request As ASObject) As ASObject
        If initRequest(request, True) Then
            ' AccountType defaults to 0 and todayOnly to False. The first query checks today's
            ' balance for that account type across GL company -1.
            Dim AccountType As Long = OverrideBlank(parms("AccountType"), 0)
            Dim todayOnly As Boolean = OverrideBlank(parms("todayOnly"), False)

            Dim EndDate As Date = Date.Today
            Dim CurrDate As Date = Date.Today
            Dim FirstTranDate As Date = Date.MinValue
            Dim Found As Boolean = False
            Dim OutOfBal As Boolean = False
            Dim FirstOutOfBalDate As Date
            Dim StillOutOfBal As Boolean = False
            Dim CurrentBalance As Boolean = True
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@AcctType", AccountType)
            d.AddParameter("@GLAccountKey", DBNull.Value)
            d.AddParameter("@EndDate", CurrDate)
            d.AddParameter("@GLCompanyKey", -1)
            d.AddParameter("@TodayPage", 1)

            Dim dtr As DataRow
            dtr = d.ExecuteDataRow("sptGLAccountGetBalanceData")
            ' NetOpenAmount equal to TrialBalance, both taken to two places, means Balanced, and
            ' no row at all is also reported as Balanced. FirstTran, defaulting to Date.MinValue,
            ' is kept for the final check.
            If d.Populated Then
                Dim NetOpen As Double = OverrideNull(dtr("NetOpenAmount"), 0.0, 2)
                Dim TrialBal As Double = OverrideNull(dtr("TrialBalance"), 0.0, 2)
                FirstTranDate = OverrideNull(dtr("FirstTran"), Date.MinValue)

                If NetOpen = TrialBal Then
                    data("BalanceReturn") = "Balanced"
                    Return setResponse()
                End If
            Else
                data("BalanceReturn") = "Balanced"
                Return setResponse()
            End If
            ' todayOnly stops after the one check and reports Out of Balance without searching for
            ' when the imbalance began.
            If todayOnly Then
                data("BalanceReturn") = "Out of Balance"
                Return setResponse()
            End If
            ' The search starts at the first of the current month. While CurrentBalance is True,
            ' each unbalanced month start moves the date back one month. The first balanced month
            ' start plus one month and one day becomes FirstOutOfBalDate, and CurrentBalance
            ' switches off.
            CurrDate = New Date(CurrDate.Year, CurrDate.Month, 1)

            Dim preventloop As Long = 0
            ' After the switch, the walk moves forward a day at a time. It stops on the first
            ' unbalanced day, or once the date passes today or FirstOutOfBalDate. For example,
            ' with today 20 March, 1 March is unbalanced and 1 February balanced, so
            ' FirstOutOfBalDate is 2 March and days from 2 February on are tested. If 15 February
            ' is the first unbalanced day, 15 February is returned.
            While Not Found
                preventloop = preventloop + 1
                ' The counter ends the walk after 511 queries; the iteration that trips it still
                ' runs to completion.
                If preventloop > 511 Then Found = True  '' possible overflow shenanigans
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@AcctType", AccountType)
                d.AddParameter("@GLAccountKey", DBNull.Value)
                d.AddParameter("@EndDate", CurrDate)
                d.AddParameter("@GLCompanyKey", -1)
                d.AddParameter("@TodayPage", 1)
                Dim dt As DataTable
                dt = d.ExecuteDataTable("sptGLAccountGetBalanceData")
                If dt.Rows.Count > 0 Then
                    dtr = dt.Rows(0)
                    Dim NetOpen As Double = OverrideNull(dtr("NetOpenAmount"), 0.0, 2)
                    Dim TrialBal As Double = OverrideNull(dtr("TrialBalance"), 0.0, 2)
                    If NetOpen = TrialBal Then ' Balance
                        If CurrentBalance Then
                            CurrentBalance = False
                            FirstOutOfBalDate = DateAdd(DateInterval.Day, 1, DateAdd(DateInterval.Month, 1, CurrDate))
                        End If
                        If CurrentBalance Then
                            CurrDate = DateAdd(DateInterval.Month, -1, CurrDate)
                        Else
                            CurrDate = DateAdd(DateInterval.Day, 1, CurrDate)
                            If CurrDate > EndDate Then
                                Found = True
                                OutOfBal = True
                            End If
                            If CurrDate > FirstOutOfBalDate Then
                                Found = True
                                OutOfBal = True
                            End If
                        End If
                    Else ' out of balance.  NetOpen <> TrialBal
                        If CurrentBalance Then
                            CurrDate = DateAdd(DateInterval.Month, -1, CurrDate)
                        Else
                            Found = True
                            ' An unbalanced day exactly on FirstOutOfBalDate sets StillOutOfBal
                            ' instead of OutOfBal, so the result string stays empty and no date is
                            ' returned.
                            If CurrDate = FirstOutOfBalDate Then
                                StillOutOfBal = True
                            Else
                                OutOfBal = True  '' now out of balance
                            End If

                        End If
                    End If
                Else
                    ' An empty result ends the walk with the flags as they stand.
                    Found = True
                End If

            End While
            Dim retstr As String = ""
            Dim ret As Date = Nothing
            ' A stop date before the first transaction reports Never Balanced, as does a walk that
            ' never found a balanced month start. OutOfBal returns Out Of Balance, with a capital
            ' O in Of unlike the todayOnly result, plus the stop date. ret otherwise stays at
            ' Date's default value.
            If CurrDate < FirstTranDate Then
                retstr = "Never Balanced"
            Else
                If OutOfBal Then
                    retstr = "Out Of Balance"
                    ret = CurrDate
                Else
                    If CurrentBalance Then
                        retstr = "Never Balanced"
                    End If
                End If
            End If
            data("BalanceReturn") = retstr
            data("OutOfBalanceDate") = ret
            Return setResponse()

        Else
            Return response
        End If
    End Function
#End Region

#End Region

End Class
End Namespace
