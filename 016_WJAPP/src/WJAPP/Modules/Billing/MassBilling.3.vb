' Two remote handlers compute a user's unbilled fixed-fee amount for mass billing and store the
' total in a per-user cache entry that expires after 60 minutes. Each one reads its filters from
' the "search" object in parms, builds parameters on d, runs a stored procedure and sums
' BillAmount plus ExtraExpensesAmount over the returned rows. loadFFUnbilledAmount first fills two
' session temp tables with status keys on a connection held open, and converts each row with
' caller-supplied exchange rates. loadCampaignFF returns the campaign rows themselves and adds no
' conversion. Both clear d's parameters before each command, since one parameter list is reused.
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports <xmlns:ns="View_Source">

Namespace WJAPP.Modules.Billing
Partial Public Class MassBilling
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Returns the total under UnbilledAmount. When the procedure's return value is 1 the rows are
    ''' summed here and the cache is updated; otherwise the total is read from the first row and no
    ''' cache entry is written.
    ''' </summary>
    Public Function loadFFUnbilledAmount(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim aSearch As ASObject = parms("search")
        Dim aCurrencyRates As System.Array = parms("currencyRates")
        Dim vRateInfo As ASObject
        Dim ffUnbilledTable As DataView
        Dim rCurrencyRate As Double
        Dim htCurrencyRates As New Hashtable

        'make a currency hashtable for easier lookup
        For Each vRateInfo In aCurrencyRates
            ' The first rate seen for a CurrencyID is kept and later duplicates are skipped, so
            ' [EUR 1.1, EUR 1.2] maps EUR to 1.1; a blank rate falls back to 1.
            If Not htCurrencyRates.ContainsKey(u.OverrideBlank(vRateInfo("CurrencyID"), "")) Then htCurrencyRates.Add(u.OverrideBlank(vRateInfo("CurrencyID"), ""), u.OverrideBlank(vRateInfo("ExchangeRate"), 1, "", 7))
        Next

        d.CommandTimeOut = 1200
        Dim vUseMedia As Integer = u.OverrideBlank(aSearch("UseMedia"), 0, "")
        Dim vBillMediaSeparately As Integer = u.OverrideBlank(aSearch("BillMediaSeparately"), 1, "")
        Dim vExcludeCampaignProjects As Integer = u.OverrideBlank(aSearch("ExcludeCampaignProjects"), 0, "")
        Dim vAsOfDate As String = u.OverrideBlank(aSearch("AsOfDate"), today, "")
        ' None of these keys is read from the search, so every one reaches the procedure as 0
        ' through DBValue; only the as-of date, media, campaign, status, open-order and overhead
        ' settings come from the caller.
        Dim vClientKey As Long = 0
        Dim vParentClientKey As Long = 0
        Dim vOfficeKey As Long = 0
        Dim vCampaignKey As Long = 0
        Dim vAccountManagerKey As Long = 0
        Dim vProjectManagerKey As Long = 0
        Dim vBillingManagerKey As Long = 0
        Dim vBillingGroupKey As Long = 0
        Dim vClientDivisionKey As Long = 0
        Dim vClientProductKey As Long = 0
        Dim vGLCompanyKey As Long = 0
        Dim vExpense As Int16 = 1
        Dim vExpenseReport As Int16 = 1
        Dim vPO As Int16 = 1
        Dim vIO As Int16 = 1
        Dim vBC As Int16 = 1
        Dim vIOBeginDate As String = Nothing
        Dim vIOEndDate As String = Nothing
        Dim vBCBeginDate As String = Nothing
        Dim vBCEndDate As String = Nothing
        Dim vOpenOrdersOnly As Int16 = 1
        Dim vIncludeOHClients As Int16 = 1

        ' Both order end dates take the as-of date, while the begin dates stay Nothing.
        vIOEndDate = u.OverrideBlank(aSearch("AsOfDate"), today, "")
        vBCEndDate = u.OverrideBlank(aSearch("AsOfDate"), today, "")

        ' Orders are included only when UseMedia is 1 and BillMediaSeparately is 0. Because
        ' BillMediaSeparately defaults to 1, a search that sets only UseMedia=1 still gives IO=0
        ' and BC=0.
        If vUseMedia = 1 Then
            If vBillMediaSeparately = 0 Then
                vIO = 1
                vBC = 1
            Else
                vIO = 0
                vBC = 0
            End If
        Else
            vIO = 0
            vBC = 0
        End If

        vOpenOrdersOnly = u.OverrideBlank(aSearch("OpenOrdersOnly"), 1, "")
        vIncludeOHClients = u.OverrideBlank(aSearch("IncludeOHClients"), 1, "")

        ' The connection must stay open so the # temp tables created next, which SQL Server keeps
        ' only for the session, still exist when spMassBillingGetFF runs; it is set back to
        ' auto-close after the procedure.
        d.AutoCloseConnection = False
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)

        ' The keys come as a comma-separated string, and each piece is converted to Integer by the
        ' For Each variable before it is inserted. For example, "1,3" inserts two rows. A blank
        ' value leaves the table empty.
        If u.OverrideBlank(aSearch("ProjectStatusKeys")).Length > 0 Then

            Dim aIndividualElement() As String = u.OverrideBlank(aSearch("ProjectStatusKeys")).Split(CType(",", Char))
            Dim eProjectStatusKey As Integer
            For Each eProjectStatusKey In aIndividualElement
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & eProjectStatusKey.ToString() & ")", True)
            Next
        End If

        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)

        ' Same pattern as the project status list, filling the billing status table; the loop
        ' variable name is reused from that loop.
        If u.OverrideBlank(aSearch("ProjectBillingStatusKeys")).Length > 0 Then
            Dim aIndividualElement() As String = u.OverrideBlank(aSearch("ProjectBillingStatusKeys")).Split(CType(",", Char))
            Dim eProjectStatusKey As Integer
            For Each eProjectStatusKey In aIndividualElement
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & eProjectStatusKey.ToString() & ")", True)
            Next
        End If

        ' Parameters are cleared again so that no insert leftovers reach the procedure; @CountOnly
        ' is always sent as 1 from this method.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@GLCompanyKey", u.DBValue(vGLCompanyKey, 0), 0, 0)
        d.AddParameter("@ClientKey", u.DBValue(vClientKey, 0), 0, 0)
        d.AddParameter("@ThruDate", vAsOfDate, 0, 0)
        d.AddParameter("@AccountManagerKey", u.DBValue(vAccountManagerKey, 0), 0, 0)
        d.AddParameter("@ProjectManagerKey", u.DBValue(vProjectManagerKey, 0), 0, 0)
        d.AddParameter("@CampaignKey", u.DBValue(vCampaignKey, 0), 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, u.DBValue(vBillingGroupKey, 0), 0, 0)
        d.AddParameter("@ClientDivisionKey", u.DBValue(vClientDivisionKey, 0), 0, 0)
        d.AddParameter("@ClientProductKey", u.DBValue(vClientProductKey, 0), 0, 0)
        d.AddParameter("@ParentClientKey", u.DBValue(vParentClientKey, 0), 0, 0)
        d.AddParameter("@OfficeKey", u.DBValue(vOfficeKey, 0), 0, 0)
        d.AddParameter("@ExcludeCampaignProjects", SqlDbType.Int, 16, vExcludeCampaignProjects, 0, 0)
        d.AddParameter("@Expense", SqlDbType.TinyInt, 16, vExpense, 0, 0)
        d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, vExpenseReport, 0, 0)
        d.AddParameter("@PO", SqlDbType.TinyInt, 16, vPO, 0, 0)
        d.AddParameter("@IO", SqlDbType.TinyInt, 16, vIO, 0, 0)
        d.AddParameter("@IOBeginDate", u.DBValue(vIOBeginDate), 0, 0)
        d.AddParameter("@IOEndDate", u.DBValue(vIOEndDate), 0, 0)
        d.AddParameter("@BC", SqlDbType.TinyInt, 16, vBC, 0, 0)
        d.AddParameter("@BCBeginDate", u.DBValue(vBCBeginDate), 0, 0)
        d.AddParameter("@BCEndDate", u.DBValue(vBCEndDate), 0, 0)
        d.AddParameter("@OpenOrdersOnly", vOpenOrdersOnly, 0, 0)
        d.AddParameter("@IncludeOverheadClients", vIncludeOHClients, 0, 0)
        d.AddParameter("@CountOnly", 1, 0, 0)
        d.AddParameter("@BillingManagerKey", u.DBValue(vBillingManagerKey, 0), 0, 0)
        ffUnbilledTable = d.ExecuteDataView("spMassBillingGetFF")

        d.AutoCloseConnection = True
        Dim lastCurrency As String = ""
        Dim unbilledAmount As Double = 0

        ' For each row with a known currency, BillAmount plus ExtraExpensesAmount is multiplied by
        ' that currency's rate. For example, 100 + 20 at EUR 1.1 adds 132. A currency missing from
        ' the rate list is added unconverted, and null amounts count as 0.
        If d.ReturnValue = 1 Then
            For Each eRow In ffUnbilledTable
                lastCurrency = u.OverrideNull(eRow("CurrencyID"), "")

                If lastCurrency.Length = 0 Then
                    'Multi-currency database, but reporting currency for GLCompany is not defined
                    unbilledAmount += u.OverrideNull(eRow("BillAmount"), 0, 2) + u.OverrideNull(eRow("ExtraExpensesAmount"), 0, 2)
                Else
                    If htCurrencyRates.ContainsKey(lastCurrency) Then
                        rCurrencyRate = htCurrencyRates(lastCurrency)
                        unbilledAmount += (u.OverrideNull(eRow("BillAmount"), 0, 2) + u.OverrideNull(eRow("ExtraExpensesAmount"), 0, 2)) * rCurrencyRate
                    Else
                        unbilledAmount += u.OverrideNull(eRow("BillAmount"), 0, 2) + u.OverrideNull(eRow("ExtraExpensesAmount"), 0, 2)
                    End If
                End If
            Next

            ' Caches the summed total for this user under the ffUnbilled process ID, expiring 60
            ' minutes from now.
            d.RemoveParameters(False)
            d.AddParameter("@Entity", "tUser", 0, 0)
            d.AddParameter("@EntityKey", userKey, 0, 0)
            d.AddParameter("@ProcessID", "today.billing.ffUnbilled", 0, 0)
            d.AddParameter("@Expiration", Now.AddMinutes(60), 0, 0)
            d.AddParameter("@ProcessAmount", unbilledAmount, 0, 0)
            d.ExecuteDataView("sptCacheUpdate")
        Else
            ' This branch takes the precomputed FFUnbilledAmount as is, with no currency
            ' conversion, and needs the view to hold at least one row.
            unbilledAmount = ffUnbilledTable.Table.Rows(0).Item("FFUnbilledAmount")
        End If

        ' The total is added to data before setResponse builds the reply.
        data.Add("UnbilledAmount", unbilledAmount)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the campaign rows under "campaigns" and caches their unconverted total. Unlike
    ''' loadFFUnbilledAmount, every filter here comes from the search, and no temp tables are
    ''' created.
    ''' </summary>
    Public Function loadCampaignFF(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        d.CommandTimeOut = 1200
        Dim vEndDate As String
        Dim vClientKey As Long = 0
        Dim vParentClientKey As Long = 0
        Dim vCampaignKey As Long = 0
        Dim vGLCompanyKey As Long = 0
        Dim vAccountManagerKey As Long = 0
        Dim vProjectManagerKey As Long = 0
        Dim vExpense As Int16 = 1
        Dim vExpenseReport As Int16 = 1
        Dim vPO As Int16 = 1
        Dim vIO As Int16 = 1
        Dim vBC As Int16 = 1
        Dim vOpenOrdersOnly As Int16 = 1
        Dim vIOEndDate As String
        Dim vBCEndDate As String
        Dim vIOBeginDate As String
        Dim vBCBeginDate As String
        Dim vIncludeOHClients As Int16 = 1
        Dim vCampaignSegments As Int16 = 2
        Dim aSearch As ASObject = parms("search")

        ' When blank, Expense, ExpenseReport, PO, IO and BC become 0, which replaces their
        ' declared 1, so a type is included only when the caller sends it. OpenOrdersOnly and
        ' IncludeOHClients default to 1, and CampaignSegments defaults to 2. The end date and the
        ' order dates are taken as sent, without defaults.
        vGLCompanyKey = u.OverrideBlank(aSearch("GLCompanyKey"), 0, "")
        vClientKey = u.OverrideBlank(aSearch("ClientKey"), 0, "")
        vEndDate = aSearch("EndDate")
        vParentClientKey = u.OverrideBlank(aSearch("ParentClientKey"), 0, "")
        vCampaignKey = u.OverrideBlank(aSearch("CampaignKey"), 0, "")
        vAccountManagerKey = u.OverrideBlank(aSearch("AccountManagerKey"), 0, "")
        vProjectManagerKey = u.OverrideBlank(aSearch("ProjectManagerKey"), 0, "")
        vExpense = u.OverrideBlank(aSearch("Expense"), 0, "")
        vExpenseReport = u.OverrideBlank(aSearch("ExpenseReport"), 0, "")
        vPO = u.OverrideBlank(aSearch("PO"), 0, "")
        vIO = u.OverrideBlank(aSearch("IO"), 0, "")
        vBC = u.OverrideBlank(aSearch("BC"), 0, "")
        vOpenOrdersOnly = u.OverrideBlank(aSearch("OpenOrdersOnly"), 1, "")
        vIOEndDate = aSearch("IOEndDate")
        vBCEndDate = aSearch("BCEndDate")
        vIOBeginDate = aSearch("IOBeginDate")
        vBCBeginDate = aSearch("BCBeginDate")
        vIncludeOHClients = u.OverrideBlank(aSearch("IncludeOHClients"), 1, "")
        vCampaignSegments = u.OverrideBlank(aSearch("CampaignSegments"), 2, "")

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@GLCompanyKey", u.DBValue(vGLCompanyKey, 0), 0, 0)
        d.AddParameter("@ClientKey", u.DBValue(vClientKey, 0), 0, 0)
        d.AddParameter("@ThruDate", vEndDate, 0, 0)
        d.AddParameter("@AccountManagerKey", u.DBValue(vAccountManagerKey, 0), 0, 0)
        d.AddParameter("@ProjectManagerKey", u.DBValue(vProjectManagerKey, 0), 0, 0)
        d.AddParameter("@CampaignKey", u.DBValue(vCampaignKey, 0), 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@ParentClientKey", u.DBValue(vParentClientKey, 0), 0, 0)
        d.AddParameter("@CampaignSegments", SqlDbType.Int, 16, vCampaignSegments, 0, 0)
        d.AddParameter("@Expense", SqlDbType.TinyInt, 16, vExpense, 0, 0)
        d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, vExpenseReport, 0, 0)
        d.AddParameter("@PO", SqlDbType.TinyInt, 16, vPO, 0, 0)
        d.AddParameter("@IO", SqlDbType.TinyInt, 16, vIO, 0, 0)
        d.AddParameter("@IOBeginDate", u.DBValue(vIOBeginDate), 0, 0)
        d.AddParameter("@IOEndDate", u.DBValue(vIOEndDate), 0, 0)
        d.AddParameter("@BC", SqlDbType.TinyInt, 16, vBC, 0, 0)
        d.AddParameter("@BCBeginDate", u.DBValue(vBCBeginDate), 0, 0)
        d.AddParameter("@BCEndDate", u.DBValue(vBCEndDate), 0, 0)
        d.AddParameter("@OpenOrdersOnly", vOpenOrdersOnly, 0, 0)
        d.AddParameter("@IncludeOverheadClients", vIncludeOHClients, 0, 0)
        ' The result is kept in dt and handed to data whole, so the caller receives every row the
        ' procedure returns.
        dt = d.ExecuteDataTable("spMassBillingGetCampaignFF")

        data.Add("campaigns", dt)

        Dim unbilledAmount As Double = 0

        ' Amounts are summed in whatever currency each row holds, since no rate table is used
        ' here. A row with BillAmount 50 and a null ExtraExpensesAmount adds 50.
        For Each eRow As DataRow In dt.Rows
            unbilledAmount += u.OverrideNull(eRow("BillAmount"), 0, 2) + u.OverrideNull(eRow("ExtraExpensesAmount"), 0, 2)
        Next

        ' Uses its own process ID, so this total is cached apart from the ffUnbilled entry written
        ' by loadFFUnbilledAmount and does not replace it.
        d.RemoveParameters(False)
        d.AddParameter("@Entity", "tUser", 0, 0)
        d.AddParameter("@EntityKey", userKey, 0, 0)
        d.AddParameter("@ProcessID", "today.billing.campaignFFUnbilled", 0, 0)
        d.AddParameter("@Expiration", Now.AddMinutes(60), 0, 0)
        d.AddParameter("@ProcessAmount", unbilledAmount, 0, 0)
        d.ExecuteDataView("sptCacheUpdate")

        Return setResponse()
    End Function

End Class
End Namespace
