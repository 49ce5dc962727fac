' Answers remote requests from a billing client. It builds candidate lists of time-and-materials
' projects, retainers, fixed-fee projects and campaigns from one shared Options object, then turns
' the items the caller selected into billing worksheets. Every public entry point calls
' initRequest first, reads its input from parms, writes its results into data and returns
' setResponse(). Filters that arrive as comma-separated key lists are loaded into # temp tables
' before the stored procedure that follows them runs, and AutoCloseConnection is held False across
' that sequence. Each generator calls a generate procedure once per selected item, collects the
' billing keys returned, runs the master-generation step, and only then calls sendEmail for each
' collected key.
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
''' <summary>
''' Each public function returns response unchanged as soon as initRequest fails. After it succeeds,
''' parms, data, companyKey and userKey are read, so the private helpers here can only run inside a
''' request that has already passed initRequest.
''' </summary>
Public Class GenerateWorksheet
    Inherits GALTEVIO.Framework.RemoteObjectHandler

' --------------------------------------------------------------------------------------------------
    Public Function loadModule(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' When initRequest returns False, nothing below runs and the caller gets back the response
        ' prepared so far.
        If Not initRequest(request) Then Return response

        ' packageSetup runs only while loaded("loaded") is False. Its string arguments are passed
        ' through exactly as written, so changing the comma-separated field list changes what is
        ' requested in the same call.
        If Not loaded("loaded") Then
            packageSetup(data, "", "adminUserSettings", "UseGLCompany,MultiCurrency,CurrencyID", "generateBillingWorksheets")
        End If

        d.RemoveParameters()

        ' The query only tests whether a row exists. Any billing group for this company sets
        ' HasBillingGroups to 1, but with none the key is left out of data entirely rather than
        ' set to 0, so the client has to treat a missing key as "no billing groups".
        Dim tempRow As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT 1 FROM tBillingGroup (nolock) WHERE CompanyKey = " & companyKey)
        If tempRow IsNot Nothing Then
            data.Add("HasBillingGroups", 1)
        End If

        Return setResponse()
    End Function
    
    ''' <summary>
    ''' Runs the five list queries in a fixed order, all with the same Options object, then echoes
    ''' that object back under "options" and repeats the billing-group check from loadModule, so
    ''' this call alone is enough to refresh the screen's lists.
    ''' </summary>
    Public Function loadLists(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        ' Each helper below creates its own temp tables from Options before calling its procedure,
        ' and sets AutoCloseConnection back to True when it finishes.
        getTMList(parms("Options"))
        getRetainerList(parms("Options"))
        getFFList(parms("Options"))
        getCampaignFFList(parms("Options"))
        getCampaignList(parms("Options"))

        ' The Options object goes back exactly as received, including list strings such as
        ' ClientKeys.
        data.Add("options", parms("Options"))

        d.RemoveParameters()
        Dim tempRow As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT 1 FROM tBillingGroup (nolock) WHERE CompanyKey = " & companyKey)
        If tempRow IsNot Nothing Then
            data.Add("HasBillingGroups", 1)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Fills #ProjectStatusKey, #ProjectBillingStatusKey and #ClientKey from comma-separated option
    ''' strings, then calls spBillingGenerateGetTM with the scalar filters and stores the result
    ''' under "timeMaterials". A procedure called on the same SQL Server session can see # temp
    ''' tables created earlier in that session, which is why the tables are created first.
    ''' </summary>
    Private Sub getTMList(ByVal options As com.TheSilentGroup.Fluorine.ASObject)
        ' A # temp table lives only as long as the SQL Server session that created it.
        ' AutoCloseConnection is therefore turned off before the first CREATE TABLE and only
        ' turned back on after the procedure call that follows.
        d.AutoCloseConnection = False

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
        ' An empty or missing ProjectStatusKeys option leaves #ProjectStatusKey created but empty.
        ' Otherwise the For Each converts each comma-separated piece to Integer: "3,7" inserts the
        ' rows 3 and 7. A piece that is not a whole number, such as the empty one in "3,,7",
        ' raises a conversion error after 3 has been inserted and before 7 is.
        If u.OverrideBlank(options("ProjectStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
        ' Same pattern for the plural ProjectBillingStatusKeys list. The singular
        ' ProjectBillingStatusKey option is sent separately as @BillingStatusKey further down.
        If u.OverrideBlank(options("ProjectBillingStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectBillingStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClientKey (ClKey int)", True)
        ' The ClientKeys list fills a table whose column is named ClKey rather than ClientKey.
        If u.OverrideBlank(options("ClientKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ClientKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ClientKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        ' The scalar filters start from an empty parameter list. @ThruDate is fed from the EndDate
        ' option, and GLCompanyKey is passed with -1 as its second argument, where the other keys
        ' get 0.
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GLCompanyKey", u.DBValue(options("GLCompanyKey"), -1))
        d.AddParameter("@CampaignKey", u.DBValue(options("CampaignKey"), 0))
        ' This scalar comes from ProjectBillingStatusKey, not from the ProjectBillingStatusKeys
        ' list that filled the temp table above.
        d.AddParameter("@BillingStatusKey", u.DBValue(options("ProjectBillingStatusKey"), 0))
        d.AddParameter("@AccountManagerKey", u.DBValue(options("AccountManagerKey"), 0))
        d.AddParameter("@ProjectManagerKey", u.DBValue(options("ProjectManagerKey"), 0))
        d.AddParameter("@BillingManagerKey", u.DBValue(options("BillingManagerKey"), 0))
        d.AddParameter("@ClientDivisionKey", u.DBValue(options("ClientDivisionKey"), 0))
        d.AddParameter("@ClientProductKey", u.DBValue(options("ClientProductKey"), 0))
        d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
        d.AddParameter("@Time", u.OverrideBlank(options("Time"), 0, ""))
        d.AddParameter("@Expense", u.OverrideBlank(options("Expense"), 0, ""))
        d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
        d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
        d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
        d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
        d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
        d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
        d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
        d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
        d.AddParameter("@DORLEMEXMode", 1)
        d.AddParameter("@IncludeZeroAmounts", u.OverrideBlank(options("IncludeZeroAmounts"), 0, ""))
        d.AddParameter("@BillingGroupKey", u.DBValue(options("BillingGroupKey"), 0))
        d.AddParameter("@DateOption", u.OverrideBlank(options("DateOption"), 1, ""))
        d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
        ' IncludeOverheadClients is the only parameter here given an explicit SqlDbType and size,
        ' and it takes 1 rather than 0 as its second argument.
        d.AddParameter("@IncludeOverheadClients", SqlDbType.TinyInt, 16, u.OverrideBlank(options("IncludeOverheadClients"), 1, ""))
        d.AddParameter("@ParentClientKey", u.DBValue(options("ParentClientKey"), 0))
        d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
        ' The table is stored under "timeMaterials"; the other lists use "retainers", "fixedFees",
        ' "campaignsFF" and "campaigns".
        addTable(d.ExecuteDataTable("spBillingGenerateGetTM"), "timeMaterials")

        d.AutoCloseConnection = True
    End Sub
    Private Sub getRetainerList(ByVal options As com.TheSilentGroup.Fluorine.ASObject)
        d.AutoCloseConnection = False

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClientKey (ClKey int)", True)
        If u.OverrideBlank(options("ClientKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ClientKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ClientKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GLCompanyKey", u.DBValue(options("GLCompanyKey"), -1))
        d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
        ' The same EndDate value as @ThruDate; there is no separate invoice-date option.
        d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
        d.AddParameter("@AccountManagerKey", u.DBValue(options("AccountManagerKey"), 0))
        d.AddParameter("@ProjectManagerKey", u.DBValue(options("ProjectManagerKey"), 0))
        d.AddParameter("@BillingManagerKey", u.DBValue(options("BillingManagerKey"), 0))
        d.AddParameter("@DateOption", u.OverrideBlank(options("DateOption"), 1, ""))
        d.AddParameter("@IncludeOverheadClients", SqlDbType.TinyInt, 16, u.OverrideBlank(options("IncludeOverheadClients"), 1, ""))
        d.AddParameter("@ParentClientKey", u.DBValue(options("ParentClientKey"), 0))
        addTable(d.ExecuteDataTable("spBillingGenerateGetRetainer"), "retainers")

        d.AutoCloseConnection = True
    End Sub
    Private Sub getFFList(ByVal options As com.TheSilentGroup.Fluorine.ASObject)
        d.AutoCloseConnection = False

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
        If u.OverrideBlank(options("ProjectStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
        If u.OverrideBlank(options("ProjectBillingStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectBillingStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClientKey (ClKey int)", True)
        If u.OverrideBlank(options("ClientKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ClientKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ClientKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GLCompanyKey", u.DBValue(options("GLCompanyKey"), -1))
        d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
        d.AddParameter("@AccountManagerKey", u.DBValue(options("AccountManagerKey"), 0))
        d.AddParameter("@ProjectManagerKey", u.DBValue(options("ProjectManagerKey"), 0))
        d.AddParameter("@BillingManagerKey", u.DBValue(options("BillingManagerKey"), 0))
        d.AddParameter("@CampaignKey", u.DBValue(options("CampaignKey"), 0))
        d.AddParameter("@BillingGroupKey", u.DBValue(options("BillingGroupKey"), 0))
        d.AddParameter("@ClientDivisionKey", u.DBValue(options("ClientDivisionKey"), 0))
        d.AddParameter("@ClientProductKey", u.DBValue(options("ClientProductKey"), 0))
        d.AddParameter("@DateOption", u.OverrideBlank(options("DateOption"), 1, ""))
        d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
        ' The zero-amount switch for fixed fees is read from IncludeZeroAmountsFF. The fixed-fee
        ' lists can therefore include or exclude zero amounts independently of the
        ' time-and-materials and campaign lists, which read IncludeZeroAmounts.
        d.AddParameter("@IncludeZeroAmounts", u.OverrideBlank(options("IncludeZeroAmountsFF"), 0, ""))
        d.AddParameter("@Time", u.DBValue(options("Time"), 0))
        d.AddParameter("@Expense", u.DBValue(options("Expense"), 0))
        d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
        d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
        d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
        d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
        d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
        d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
        d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
        d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
        d.AddParameter("@IncludeOverheadClients", SqlDbType.TinyInt, 16, u.OverrideBlank(options("IncludeOverheadClients"), 1, ""))
        d.AddParameter("@ParentClientKey", u.DBValue(options("ParentClientKey"), 0))
        d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
        addTable(d.ExecuteDataTable("spBillingGenerateGetFF"), "fixedFees")

        d.AutoCloseConnection = True
    End Sub
    Private Sub getCampaignList(ByVal options As com.TheSilentGroup.Fluorine.ASObject)
        d.AutoCloseConnection = False

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
        If u.OverrideBlank(options("ProjectStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
        If u.OverrideBlank(options("ProjectBillingStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectBillingStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClientKey (ClKey int)", True)
        If u.OverrideBlank(options("ClientKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ClientKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ClientKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GLCompanyKey", u.DBValue(options("GLCompanyKey"), -1))
        d.AddParameter("@CampaignKey", u.DBValue(options("CampaignKey"), 0))
        d.AddParameter("@BillingStatusKey", u.DBValue(options("ProjectBillingStatusKey"), 0))
        d.AddParameter("@AccountManagerKey", u.DBValue(options("AccountManagerKey"), 0))
        d.AddParameter("@ProjectManagerKey", u.DBValue(options("ProjectManagerKey"), 0))
        d.AddParameter("@ClientDivisionKey", u.DBValue(options("ClientDivisionKey"), 0))
        d.AddParameter("@ClientProductKey", u.DBValue(options("ClientProductKey"), 0))
        d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
        d.AddParameter("@Time", u.OverrideBlank(options("Time"), 0, ""))
        d.AddParameter("@Expense", u.OverrideBlank(options("Expense"), 0, ""))
        d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
        d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
        d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
        d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
        d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
        d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
        d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
        d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
        ' 1 for this summary list; the generation path sends 0 for the same procedure.
        d.AddParameter("@SummaryMode", 1)
        d.AddParameter("@IncludeZeroAmounts", u.OverrideBlank(options("IncludeZeroAmounts"), 0, ""))
        d.AddParameter("@DateOption", u.OverrideBlank(options("DateOption"), 1, ""))
        d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
        d.AddParameter("@IncludeOverheadClients", SqlDbType.TinyInt, 16, u.OverrideBlank(options("IncludeOverheadClients"), 1, ""))
        d.AddParameter("@ParentClientKey", u.DBValue(options("ParentClientKey"), 0))
        d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
        addTable(d.ExecuteDataTable("spBillingGenerateGetCampaign"), "campaigns")

        d.AutoCloseConnection = True
    End Sub
    Private Sub getCampaignFFList(ByVal options As com.TheSilentGroup.Fluorine.ASObject)
        d.AutoCloseConnection = False

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
        If u.OverrideBlank(options("ProjectStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
        If u.OverrideBlank(options("ProjectBillingStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectBillingStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClientKey (ClKey int)", True)
        If u.OverrideBlank(options("ClientKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ClientKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ClientKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@GLCompanyKey", u.DBValue(options("GLCompanyKey"), -1))
        d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
        d.AddParameter("@AccountManagerKey", u.DBValue(options("AccountManagerKey"), 0))
        d.AddParameter("@CampaignKey", u.DBValue(options("CampaignKey"), 0))
        d.AddParameter("@Time", u.OverrideBlank(options("Time"), 0, ""))
        d.AddParameter("@Expense", u.OverrideBlank(options("Expense"), 0, ""))
        d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
        d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
        d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
        d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
        d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
        d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
        d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
        d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
        d.AddParameter("@SummaryMode", 1)
        d.AddParameter("@BillingGroupKey", u.DBValue(options("BillingGroupKey"), 0))
        d.AddParameter("@ClientDivisionKey", u.DBValue(options("ClientDivisionKey"), 0))
        d.AddParameter("@ClientProductKey", u.DBValue(options("ClientProductKey"), 0))
        d.AddParameter("@DateOption", u.OverrideBlank(options("DateOption"), 1, ""))
        d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
        ' IncludeZeroAmountsFF again, matching getFFList rather than getCampaignList.
        d.AddParameter("@IncludeZeroAmounts", u.OverrideBlank(options("IncludeZeroAmountsFF"), 0, ""))
        d.AddParameter("@IncludeOverheadClients", SqlDbType.TinyInt, 16, u.OverrideBlank(options("IncludeOverheadClients"), 1, ""))
        d.AddParameter("@ParentClientKey", u.DBValue(options("ParentClientKey"), 0))
        d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
        dt = d.ExecuteDataTable("spBillingGenerateGetCampaignFF")
        addTable(dt, "campaignsFF")

        d.AutoCloseConnection = True
    End Sub
    ''' <summary>
    ''' For each chosen campaign, re-runs spBillingGenerateGetCampaign in detail mode to get that
    ''' campaign's project rows. It then runs spBillingGenerateProject once per row and keeps each
    ''' positive billing key returned. The temp tables are built once, before the loop, and
    ''' AutoCloseConnection stays False until every campaign's detail query has run, so all of them
    ''' see the same filter tables.
    ''' </summary>
    Public Function generateCampaignWorksheets(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        
        ' Worksheets is an array of name-indexed objects; only the CampaignKey of each one is read
        ' here.
        Dim worksheets As Array = parms("Worksheets")
        Dim options As com.TheSilentGroup.Fluorine.ASObject = parms("Options")
        
        '---------------------------------------------------------------
        Dim billingKeys As New List(Of Long)()
        '---------------------------------------------------------------
		
		d.AutoCloseConnection = False
		
        ' These three tables are built from the same Options keys as in the list helpers, so
        ' generation filters projects the same way the list the user picked from did.
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
        If u.OverrideBlank(options("ProjectStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
        If u.OverrideBlank(options("ProjectBillingStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectBillingStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClientKey (ClKey int)", True)
        If u.OverrideBlank(options("ClientKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ClientKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ClientKey VALUES(" & key.ToString & ")", True)
            Next
        End If
        
        For Each worksheet As Object In worksheets
            ' CampaignKey is converted to Long, so every selected worksheet must carry a numeric
            ' CampaignKey.
            Dim campaignKey As Long = worksheet("CampaignKey")

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@GLCompanyKey", u.DBValue(options("GLCompanyKey"), -1))
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@BillingStatusKey", u.DBValue(options("ProjectBillingStatusKey"), 0))
            d.AddParameter("@AccountManagerKey", u.DBValue(options("AccountManagerKey"), 0))
            d.AddParameter("@ClientDivisionKey", u.DBValue(options("ClientDivisionKey"), 0))
            d.AddParameter("@ClientProductKey", u.DBValue(options("ClientProductKey"), 0))
            d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
            d.AddParameter("@Time", u.OverrideBlank(options("Time"), 0, ""))
            d.AddParameter("@Expense", u.OverrideBlank(options("Expense"), 0, ""))
            d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
            d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
            d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
            d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
            d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
            d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
            d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
            d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
            ' 0 asks for detail rather than the summary (1) used when listing. Each row returned
            ' is read below for its ProjectKey and BillingMethod.
            d.AddParameter("@SummaryMode", 0)
            d.AddParameter("@IncludeZeroAmounts", u.OverrideBlank(options("IncludeZeroAmounts"), 0, ""))
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@DateOption", u.OverrideBlank(options("DateOption"), 1, ""))
            d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
            d.AddParameter("@IncludeOverheadClients", SqlDbType.TinyInt, 16, u.OverrideBlank(options("IncludeOverheadClients"), 1, ""))
            d.AddParameter("@ParentClientKey", u.DBValue(options("ParentClientKey"), 0))
            d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
            ' The view's rows drive the inner loop; ExecuteDataView is followed by a Populated
            ' check rather than a row count.
            Dim dv As DataView = d.ExecuteDataView("spBillingGenerateGetCampaign")

            ' A campaign without rows skips both the project loop and the generateMasters call in
            ' this branch.
            If d.Populated Then
                For Each dr As DataRowView In dv
                    d.RemoveParameters()
                    ' @FromGrid comes from each row's own BillingMethod column, with
                    ' Utilities.BillingMethodKey.TimeMaterial given to OverrideNull as the
                    ' alternative. One campaign's projects can therefore reach
                    ' spBillingGenerateProject with different billing methods.
                    d.AddParameter("@FromGrid", u.OverrideNull(dr("BillingMethod"), Utilities.BillingMethodKey.TimeMaterial))
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@ProjectKey", u.OverrideNull(dr("ProjectKey"), 0))
                    d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
                    d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(options("DueDate")))
                    d.AddParameter("@DefaultAsOfDate", SqlDbType.SmallDateTime, u.DBValue(options("DefaultAsOfDate")))
                    d.AddParameter("@Time", u.OverrideBlank(options("Time"), 0, ""))
                    d.AddParameter("@Expense", u.OverrideBlank(options("Expense"), 0, ""))
                    d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
                    d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
                    d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
                    d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
                    d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
                    d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
                    d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
                    d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
                    d.AddParameter("@DORLEMEXMode", 1)
                    ' The DateOption option is sent here as @ThruDateOption; the list queries send
                    ' the same value as @DateOption.
                    d.AddParameter("@ThruDateOption", u.OverrideBlank(options("DateOption"), 1, ""))
                    d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
                    d.AddParameter("@MarkTMZeroAsBilled", u.OverrideBlank(options("MarkTMZeroAsBilled"), 0, ""))
                    d.AddParameter("@ApproverIsAM", u.OverrideBlank(options("ApproverIsAM"), 1, ""))
                    d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
                    d.ExecNonQuery("spBillingGenerateProject")

                    ' A negative return is reported against the campaign's key, not the project's,
                    ' so several failing projects in one campaign all appear under the same
                    ' CampaignKey. A 0 adds nothing, a positive value is kept as a billing key,
                    ' and the loop carries on with the next row either way.
                    If d.ReturnValue < 0 Then
                        appendError(d.ReturnValue, "row", worksheet("CampaignKey"), "generateWorksheet")
                    ElseIf d.ReturnValue > 0 Then
                        billingKeys.Add(d.ReturnValue)
                    End If
                Next

                ' Runs after each campaign that returned rows, and once more after the loop. With
                ' three campaigns that all have rows, spBillingGenerateMasters runs four times.
                generateMasters()
            End If
        Next
		
		' Turned back on only after the last campaign's detail query has used the temp tables.
		d.AutoCloseConnection = True
		
        ' The final master pass, and the only one when no campaign returned rows.
        generateMasters()

        ' Emails go out only after every worksheet and the master step are done, one sendEmail per
        ' collected key, in generation order.
        For Each billingKey In billingKeys.ToArray()
            sendEmail(billingKey)
        Next

        Return setResponse()
    End Function

    Public Function generateCampaignFFWorksheets(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        
        Dim worksheets As Array = parms("Worksheets")
        Dim options As com.TheSilentGroup.Fluorine.ASObject = parms("Options")
        '---------------------------------------------------------------
        Dim billingKeys As New List(Of Long)()
        '---------------------------------------------------------------

        d.AutoCloseConnection = False

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
        If u.OverrideBlank(options("ProjectStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
        If u.OverrideBlank(options("ProjectBillingStatusKeys")).Length > 0 Then
            For Each key As Integer In u.OverrideBlank(options("ProjectBillingStatusKeys")).Split(","c)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & key.ToString & ")", True)
            Next
        End If

        ' Every campaign in the loop sees the same two temp tables, because AutoCloseConnection
        ' stays False until after the loop.
        For Each worksheet In worksheets
            Dim campaignKey As Long = worksheet("CampaignKey")

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(options("DueDate")))
            d.AddParameter("@DefaultAsOfDate", SqlDbType.SmallDateTime, u.DBValue(options("DefaultAsOfDate")))
            d.AddParameter("@Expense", u.OverrideBlank(options("Expense"), 0, ""))
            d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
            d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
            d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
            d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
            d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
            d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
            d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
            d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
            d.AddParameter("@ThruDateOption", u.OverrideBlank(options("DateOption"), 1, ""))
            d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
            d.AddParameter("@ApproverIsAM", u.OverrideBlank(options("ApproverIsAM"), 1, ""))
            d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
            ' The returned view is not kept; the outcome is read from ReturnValue just below.
            d.ExecuteDataView("spBillingGenerateCampaignFF")

            ' Any non-negative return, 0 included, goes into billingKeys. sendEmail's billingKey >
            ' 0 tests then keep a 0 key from producing a notification or an email.
            If d.ReturnValue < 0 Then
                appendError(d.ReturnValue, "row", worksheet("CampaignKey"), "generateWorksheet")
            Else
                billingKeys.Add(d.ReturnValue)
            End If
        Next

        ' generateMasters runs once, after all campaigns, not once per campaign as in
        ' generateCampaignWorksheets.
        d.AutoCloseConnection = True

        generateMasters()

        For Each billingKey In billingKeys.ToArray()
            sendEmail(billingKey)
        Next

        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs spBillingGenerateProject once per chosen project in time-and-materials mode. No temp
    ''' tables are built, so AutoCloseConnection is not touched. This is the only generator that
    ''' returns the collected keys to the client, under "billingKeys", and it adds them before
    ''' generateMasters runs.
    ''' </summary>
    Public Function generateTMWorksheets(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim worksheets As Array = parms("Worksheets")
        Dim options As com.TheSilentGroup.Fluorine.ASObject = parms("Options")

        '---------------------------------------------------------------
        Dim billingKeys As New List(Of Long)()
        '---------------------------------------------------------------

        For Each worksheet In worksheets
            ' Only ProjectKey is read from each selected worksheet; all other inputs come from the
            ' shared Options.
            Dim projectKey As Long = worksheet("ProjectKey")

            d.RemoveParameters()
            ' @FromGrid is fixed to TimeMaterial regardless of the project. generateFFWorksheets
            ' sends FixedFee to the same procedure, and the campaign path takes it from each row.
            d.AddParameter("@FromGrid", Utilities.BillingMethodKey.TimeMaterial)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(options("DueDate")))
            d.AddParameter("@DefaultAsOfDate", SqlDbType.SmallDateTime, u.DBValue(options("DefaultAsOfDate")))
            d.AddParameter("@Time", u.OverrideBlank(options("Time"), 0, ""))
            d.AddParameter("@Expense", u.OverrideBlank(options("Expense"), 0, ""))
            d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
            d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
            d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
            d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
            d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
            d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
            d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
            d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
            d.AddParameter("@DORLEMEXMode", 1)
            d.AddParameter("@ThruDateOption", u.OverrideBlank(options("DateOption"), 1, ""))
            d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
            d.AddParameter("@MarkTMZeroAsBilled", u.OverrideBlank(options("MarkTMZeroAsBilled"), 0, ""))
            d.AddParameter("@ApproverIsAM", u.OverrideBlank(options("ApproverIsAM"), 1, ""))
            d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
            d.ExecNonQuery("spBillingGenerateProject")

            ' Returns -2, 0 and 15 for three projects give one error entry under the first
            ' ProjectKey and billingKeys = {15}. A 0 is neither an error nor a key.
            If d.ReturnValue < 0 Then
                appendError(d.ReturnValue, "row", worksheet("ProjectKey"), "generateWorksheet")
            ElseIf d.ReturnValue > 0 Then
                billingKeys.Add(d.ReturnValue)
            End If
        Next

        ' Only keys above zero are included, so this array can be shorter than Worksheets, or
        ' empty.
        data.Add("billingKeys", billingKeys.ToArray())

        generateMasters()

        'Send Emails
        For Each billingKey In billingKeys.ToArray()
            sendEmail(billingKey)
        Next

        Return setResponse()
    End Function

    ''' <summary>
    ''' Fetches the worksheet's summary row with sptBillingGet and records an approval notification
    ''' for its approver. When the company preference SendBWSNotifyEmail is 1, it also emails that
    ''' approver. Every generator calls it once per collected key, after generateMasters.
    ''' </summary>
    Public Sub sendEmail(billingKey As Long)
        'Create a new ASObject and EmailV2 object
        Dim tempASObject As New com.TheSilentGroup.Fluorine.ASObject
        ' EmailV2 is created for the current company and user up front, even when no email ends up
        ' being sent.
        Dim tempEmailV2 As New EmailV2(companyKey, userKey)

        d.RemoveParameters()
        d.AddParameter("@BillingKey", billingKey)
        ' This lookup also runs for a key of 0. Only the billingKey > 0 tests below stop anything
        ' further from happening in that case.
        Dim billingSummaryRow As DataRow = d.ExecuteDataRow("sptBillingGet")

        'Insert into tNotificationAvailable
        'Template has some issues with the history link so call this here instead and remove template calls
        If billingKey > 0 AndAlso billingSummaryRow IsNot Nothing Then
            ' This call is made whether or not the email preference is on. The approver key comes
            ' from the summary row's Approver column.
            u.notificationApprovalAvailable(companyKey, userKey, Utilities.NotificationType.Billing, billingKey, u.OverrideBlank(billingSummaryRow("Approver"), 0, ""), "review")
        End If
        
        'Send Email notification to approver on Worksheet generation
        'Check preference before sending out
        Dim preferenceAO As com.TheSilentGroup.Fluorine.ASObject = u.getASObjectFromDataRow(f.GetPreferenceRow(companyKey), False)
        ' The preference is read from the company's preference row on every call, so one batch of
        ' worksheets can make many identical lookups.
        Dim sendNotifyEmail As Long = u.OverrideBlank(preferenceAO("SendBWSNotifyEmail"), 0, "")
        ' Only a preference value of exactly 1 enables the email. Unlike the notification test
        ' above, this branch does not check billingSummaryRow, so it expects sptBillingGet to
        ' return a row for every positive key.
        If billingKey > 0 And sendNotifyEmail = 1 Then
            ' tempASObject collects aid, projectKey and approverKey, and dataPointsAO collects the
            ' display values; both are handed to processEmailPage together.
            tempASObject("aid") = "billing.worksheets.edit"
            ' The Approver column is converted with CLng, so it must hold a number here, and that
            ' user's row supplies the recipient address.
            Dim toRow As DataRow = f.GetUserRow(CLng(billingSummaryRow("Approver")))
            Dim toEmail As String = u.OverrideNull(toRow("Email"))
            Dim billingID As String = CStr(billingSummaryRow("BillingID"))
            
            tempASObject("projectKey") = u.OverrideNull(billingSummaryRow("ProjectKey"), 0)

            Dim dataPointsAO As New com.TheSilentGroup.Fluorine.ASObject
            ' Display names join a code and a name with a hyphen: ProjectNumber "1001" and
            ' ProjectName "Launch" give "1001-Launch". Client names are built the same way from
            ' ClientID and ClientName.
            dataPointsAO("projectFullName") = billingSummaryRow("ProjectNumber") & "-" & billingSummaryRow("ProjectName")
            dataPointsAO("billingID") = billingSummaryRow("BillingID")

            tempASObject("approverKey") = u.OverrideNull(billingSummaryRow("Approver"), 0)
            dataPointsAO("clientFullName") = billingSummaryRow("ClientID") & "-" & billingSummaryRow("ClientName")
            dataPointsAO("approverName") = billingSummaryRow("ApproverName")
            dataPointsAO("billingMethodName") = billingSummaryRow("BillingMethodName")

            ' The email is addressed and sent only when processEmailPage returns a positive value;
            ' otherwise nothing further is done for this key.
            If tempEmailV2.processEmailPage(EmailV2.EmailType.BillingWorksheetGenerated, billingKey, tempASObject, False, dataPointsAO) > 0 Then

                ' The approver is the only recipient, added with an empty display name, and the
                ' sender is the current user's address.
                tempEmailV2.addTo(toEmail, "")

                'Add From
                tempEmailV2.from = userEmail

                'add Subject
                tempEmailV2.subject = tempEmailV2.localizeSubject("|45769|Billing worksheet |", EmailV2.EmailType.BillingWorksheetGenerated) & billingID & tempEmailV2.localizeSubject("|45770| has been generated for your review|", EmailV2.EmailType.BillingWorksheetGenerated)

                'send mail
                tempEmailV2.sendMail("", "", 0, "", 0, True, True)
            End If
        End If
        ' Reached on every path through the method, including when no email was sent.
        tempEmailV2 = Nothing
    End Sub
    ''' <summary>
    ''' Runs spBillingGenerateRetainer once per chosen retainer with only date, due-date,
    ''' date-option and approver options. None of the source switches (Time, Expense, PO, IO, BC)
    ''' are sent. Failures are reported under "generateWorksheetRetainer" rather than
    ''' "generateWorksheet".
    ''' </summary>
    Public Function generateRetainerWorksheets(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        
        Dim worksheets As Array = parms("Worksheets")
        Dim options As com.TheSilentGroup.Fluorine.ASObject = parms("Options")

        '---------------------------------------------------------------
        Dim billingKeys As New List(Of Long)()
        '---------------------------------------------------------------

        For Each worksheet In worksheets
            ' Only RetainerKey is read from each selected worksheet.
            Dim retainerKey As Long = worksheet("RetainerKey")

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@RetainerKey", retainerKey)
            d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(options("DueDate")))
            d.AddParameter("@DefaultAsOfDate", SqlDbType.SmallDateTime, u.DBValue(options("DefaultAsOfDate")))
            d.AddParameter("@ThruDateOption", u.OverrideBlank(options("DateOption"), 1, ""))
            d.AddParameter("@ApproverIsAM", u.OverrideBlank(options("ApproverIsAM"), 1, ""))
            d.ExecNonQuery("spBillingGenerateRetainer")

            ' Any non-negative return, 0 included, is queued for sendEmail, which skips keys that
            ' are not above zero.
            If d.ReturnValue < 0 Then
                appendError(d.ReturnValue, "row", worksheet("RetainerKey"), "generateWorksheetRetainer")
            Else
                billingKeys.Add(d.ReturnValue)
            End If
        Next

        ' Runs once, after every retainer has been processed and before any email is sent.
        generateMasters()

        'Send Emails
        For Each billingKey In billingKeys.ToArray()
            sendEmail(billingKey)
        Next

        Return setResponse()
    End Function

    Public Function generateFFWorksheets(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        
        Dim worksheets As Array = parms("Worksheets")
        Dim options As com.TheSilentGroup.Fluorine.ASObject = parms("Options")

        '---------------------------------------------------------------
        Dim billingKeys As New List(Of Long)()
        '---------------------------------------------------------------

        For Each worksheet In worksheets
            Dim projectKey As Long = worksheet("ProjectKey")

            d.RemoveParameters()
            ' FixedFee selects the fixed-fee mode of the same spBillingGenerateProject used for
            ' time-and-materials projects.
            d.AddParameter("@FromGrid", Utilities.BillingMethodKey.FixedFee)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@ThruDate", SqlDbType.SmallDateTime, u.DBValue(options("EndDate")))
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, u.DBValue(options("DueDate")))
            d.AddParameter("@DefaultAsOfDate", SqlDbType.SmallDateTime, u.DBValue(options("DefaultAsOfDate")))
            d.AddParameter("@Time", u.OverrideBlank(options("Time"), 0, ""))
            d.AddParameter("@Expense", u.OverrideBlank(options("Expense"), 0, ""))
            d.AddParameter("@ExpenseReport", u.OverrideBlank(options("ExpenseReport"), 0, ""))
            d.AddParameter("@PO", u.OverrideBlank(options("PO"), 0, ""))
            d.AddParameter("@IO", u.OverrideBlank(options("IO"), 0, ""))
            d.AddParameter("@IOBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("IOBeginDate")))
            d.AddParameter("@IOEndDate", SqlDbType.SmallDateTime, u.DBValue(options("IOEndDate")))
            d.AddParameter("@BC", u.OverrideBlank(options("BC"), 0, ""))
            d.AddParameter("@BCBeginDate", SqlDbType.SmallDateTime, u.DBValue(options("BCBeginDate")))
            d.AddParameter("@BCEndDate", SqlDbType.SmallDateTime, u.DBValue(options("BCEndDate")))
            d.AddParameter("@DORLEMEXMode", 1)
            d.AddParameter("@ThruDateOption", u.OverrideBlank(options("DateOption"), 1, ""))
            d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(options("OpenOrdersOnly"), 0, ""))
            d.AddParameter("@ApproverIsAM", u.OverrideBlank(options("ApproverIsAM"), 1, ""))
            d.AddParameter("@ExpenseMediaFilter", u.OverrideBlank(options("ExpenseMediaFilter"), 0, ""))
            d.ExecNonQuery("spBillingGenerateProject")

            ' Negative returns are reported against the ProjectKey; every other return, 0
            ' included, is kept for sendEmail.
            If d.ReturnValue < 0 Then
                appendError(d.ReturnValue, "row", worksheet("ProjectKey"), "generateWorksheet")
            Else
                billingKeys.Add(d.ReturnValue)
            End If
        Next

        ' Runs once, after all projects, so the master step sees every worksheet generated in this
        ' request.
        generateMasters()

        For Each billingKey In billingKeys.ToArray()
            sendEmail(billingKey)
        Next

        Return setResponse()
    End Function

    Public Overloads Function generateMasters(ByVal request As Object) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        ' parms("Options") must be present; if it is missing, indexing it fails before any
        ' parameter is added.
        Dim dueDate As String = parms("Options")("DueDate")
        Dim defaultAsOfDate As String = parms("Options")("DefaultAsOfDate")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@DueDate", u.DBDateValue(dueDate, False))
        d.AddParameter("@DefaultAsOfDate", u.DBDateValue(defaultAsOfDate, False))
        d.AddParameter("@DORLEMEXMode", 1)
        d.CommandTimeOut = 600
        d.ExecNonQuery("spBillingGenerateMasters")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs the master step for the current request, using the dates and ApproverIsAM from
    ''' parms("Options"). It depends on initRequest having filled parms earlier in the same request.
    ''' It sets no command timeout of its own, so whatever CommandTimeOut is in effect at the time
    ''' applies.
    ''' </summary>
    Private Overloads Sub generateMasters()
        Dim dueDate As String = parms("Options")("DueDate")
        Dim defaultAsOfDate As String = parms("Options")("DefaultAsOfDate")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@DueDate", u.DBDateValue(dueDate, False))
        d.AddParameter("@DefaultAsOfDate", u.DBDateValue(defaultAsOfDate, False))
        d.AddParameter("@DORLEMEXMode", 1)
        ' The same ApproverIsAM option that each worksheet call receives is passed to the master
        ' step, with 1 as its second argument, as in the worksheet calls.
        d.AddParameter("@ApproverIsAM", u.OverrideBlank(parms("Options")("ApproverIsAM"), 1, ""))
        d.ExecNonQuery("spBillingGenerateMasters")
    End Sub
End Class
End Namespace
