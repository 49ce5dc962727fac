' Builds a project profit-and-loss report and its drill-down rows. getReport stores the allocation
' options in class fields, calls getPLTree to do all data work, and then describes the output
' columns. getPLTree calls getDataForPlatinum, which runs getColumnData once with no suffix, or
' once per date range through getMultiColumnData with suffixes "1", "2" and so on. getColumnData
' fills session temp tables, runs stored procedures, and stores five result tables in data and
' overhead and basis totals in response, each key ending in that suffix. getDataReturn or
' getMultiColumnDataReturn reads those keys back into a GLProfitAndLoss account tree, and
' calcTotalLines works out subtotals, overhead allocation, profit and percentages for each column.
' The run entry point hands the whole request to FinancialCorporatePL instead.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework
Namespace Reports.StandardReports
''' <summary>
''' Report service whose public functions each take an ASObject request and return the shared
''' response. Each one first calls initRequest and returns the response unchanged when that fails.
''' Data from the database goes into the inherited data collection and response keys, and later
''' steps read it back from there.
''' </summary>
Public Class FinancialProfitByProjectDetail
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    ''' <summary>
    ''' Set by getPLTree from the request's sumSubTotals option, and read only by
    ''' updateSubSumGLAccountNode. The other methods receive a parameter with the same name rather
    ''' than reading this field.
    ''' </summary>
    Private sumSubTotals As Boolean
    ''' <summary>
    ''' Run modes compared with the request's RunMode. A single range that asks for YTD or budget is
    ''' promoted to comparative in getReport, getDataForPlatinum and getPLTree, and those three
    ''' places must stay in step. Otherwise the column definitions and the fetched data describe
    ''' different layouts. MODE_BUDGET is only checked in finishDisplay.
    ''' </summary>
    Private Const MODE_SINGLE_RANGE As Short = 1
    Private Const MODE_COMPARATIVE As Short = 2
    Private Const MODE_MONTHLY As Short = 3
    Private Const MODE_BUDGET As Short = 4

    ''' <summary>
    ''' Allocation bases compared with the allocate field. calcTotalLines computes a factor only for
    ''' HOURS, LABOR_COST and TOTAL_BILL, so VALLELOR and NONE leave the factor at 0. NONE also
    ''' skips the overhead-51 allocation block entirely.
    ''' </summary>
    Private Const ALLOCATE_VALLELOR As Short = 1
    Private Const ALLOCATE_HOURS As Short = 2
    Private Const ALLOCATE_LABOR_COST As Short = 3
    Private Const ALLOCATE_TOTAL_BILL As Short = 4
    Private Const ALLOCATE_NONE As Short = 5
    ''' <summary>
    ''' Filled only by getReport, and read by calcTotalLines. getColumnData and the getData
    ''' functions use a local or parameter of the same name instead, so this field matters only once
    ''' getReport has run on this instance.
    ''' </summary>
    Private allocate As Short
    ''' <summary>
    ''' 1 means company inside costs are taken out of overhead pool 51 before it is shared out.
    ''' getColumnData reads this field, not a parameter, when deciding whether to build #tTime and
    ''' fetch inside costs. When getData or getMultiColumnData is called on its own, the field keeps
    ''' its default of 0 unless getReport ran earlier on this instance.
    ''' </summary>
    Private subtractCostsBeforeAllocation As Short
    Private runMode As Short
    ''' <summary>
    ''' Filled by getReport and used there only to promote the run mode and pick the header layout.
    ''' The other methods read their own copies from parms.
    ''' </summary>
    Private includeBudget, includeYTD As Short
    ''' <summary>
    ''' Does no work in this class: the request goes to a new FinancialCorporatePL, and that
    ''' object's result becomes this function's return value.
    ''' </summary>
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        'Call common function to run either singlerange or multirange reports
        Dim rpt As New FinancialCorporatePL
        run = rpt.run(request)
    End Function

    ''' <summary>
    ''' Returns the company's profit-and-loss account list as a table named tGLAccount. The table is
    ''' added only when the call reports populated data, so an empty result leaves no table in the
    ''' response.
    ''' </summary>
    Public Function getGLAccounts(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' Get the output
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        dt = d.ExecuteDataTable("sptGLAccountGetPLList")
        If d.Populated Then addTable(dt, "tGLAccount")

        setEndTime()
        Return response
    End Function
    ''' <summary>
    ''' Single-column fetch. The request must carry a positive ProjectKey, otherwise "Invalid
    ''' Project" is appended and nothing is queried. getColumnData is called with no column
    ''' argument, so the data and response keys it writes have no numeric suffix.
    ''' </summary>
    Public Function getData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim GLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
        Dim GLCompanyNames As String = OverrideBlank(parms("GLCompanyNames"), "")
        Dim startDate As String = OverrideBlank(parms("StartDate"))
        Dim endDate As String = OverrideBlank(parms("EndDate"))
        ' This local shadows the class field, so getColumnData receives the request's value, while
        ' calcTotalLines reads the field that only getReport sets.
        Dim allocate As Short = OverrideBlank(parms("Allocate"), 0, "")
        Dim detail As Short = OverrideBlank(parms("Detail"), 0, "")
        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")

        If projectKey > 0 Then
            ' AutoCloseConnection stays off while getColumnData runs, because its later statements
            ' read the # temp tables that its earlier statements create. It is switched back on
            ' afterwards.
            d.AutoCloseConnection = False
            getColumnData(GLCompanyKeys, projectKey, startDate, endDate, allocate, detail)


            d.AutoCloseConnection = True
        Else
            appendError("Invalid Project", "row")
        End If
        setEndTime()
        Return response
    End Function
    ''' <summary>
    ''' Multi-column fetch: one getColumnData call for each comma-separated date range, with column
    ''' suffixes starting at "1". For example, two start dates and two end dates produce Revenue1
    ''' and Revenue2, OtherIncomeDirect1 and OtherIncomeDirect2, and so on. EndDateList must have at
    ''' least as many entries as StartDateList, because both lists are read by the same index.
    ''' </summary>
    Public Function getMultiColumnData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim GLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
        Dim GLCompanyNames As String = OverrideBlank(parms("GLCompanyNames"), "")
        Dim allocate As Short = CShort(OverrideBlank(parms("Allocate"), 0, ""))
        Dim detail As Short = OverrideBlank(parms("Detail"), 0, "")
        Dim startDate As String = OverrideBlank(parms("StartDateList"))
        Dim endDate As String = OverrideBlank(parms("EndDateList"))
        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")
        Dim campaignKey As Long = OverrideBlank(parms("CampaignKey"), 0, "")
        Dim includeBudget As Short = OverrideBlank(parms("IncludeBudget"), 0, "")
        Dim includeYTD As Short = OverrideBlank(parms("IncludeYTD"), 0, "")
        Dim projectMode As Short = OverrideBlank(parms("ProjectMode"), 0, "")
        Dim projectKeys As String = OverrideBlank(parms("ProjectKeys"), "")
        Dim campaignKeys As String = OverrideBlank(parms("CampaignKeys"), "")
        Dim arrStartDate() As String = startDate.Split(",")
        Dim arrEndDate() As String = endDate.Split(",")
        ' Checks the request before any query runs. Mode 0 needs a single project key, mode 1
        ' needs either a project list or a campaign key, and mode 2 needs a campaign list. Any
        ' other ProjectMode value passes without a check.
        Select Case projectMode
            Case 0
                If projectKey = 0 Then
                    appendError("Invalid Project", "row")
                    Return setResponse()
                End If
            Case 1
                ' Mode 1 passes when either value is given. getColumnData then uses the project
                ' list when it is non-empty and the campaign key otherwise.
                If projectKeys.Length = 0 And campaignKey = 0 Then
                    appendError("Invalid Projects", "row")
                    Return setResponse()
                End If
            Case 2
                If campaignKeys.Length = 0 Then
                    appendError("Invalid Campaigns", "row")
                    Return setResponse()
                End If
        End Select

        Dim startDt, endDt As String
        Dim column As Short
        d.AutoCloseConnection = False
        ' The loop variable is both the array index and the source of the suffix: index 0 writes
        ' suffix "1".
        For column = 0 To arrStartDate.Length - 1
            startDt = arrStartDate(column)
            endDt = arrEndDate(column)
            ' projectKey is passed in every mode. In modes 1 and 2 the project set instead travels
            ' through the #tProject temp table that getColumnData fills.
            getColumnData(GLCompanyKeys, projectKey, startDt, endDt, allocate, detail, (column + 1).ToString, includeBudget, projectMode, campaignKey, projectKeys, campaignKeys, includeYTD)
        Next
        d.AutoCloseConnection = True
        setEndTime()
        Return response
    End Function
    ''' <summary>
    ''' All inputs come from the nested options object rather than from the top-level parms. The GL
    ''' company, class and office lists are loaded into session temp tables first. Then either the
    ''' single-project drill-down procedure runs, or the multi-project one runs against #tProject.
    ''' Both add their rows as DrillDownDetail.
    ''' </summary>
    Public Function loadPandLDrillDown(ByVal request As ASObject) As ASObject
        ' This function is called from the P & L report to drill down on the popup menu.
        If Not initRequest(request) Then Return response
        Dim options As ASObject = parms("options")
        Dim projectKey As Long = OverrideBlank(options("ProjectKey"), 0, "")
        Dim campaignKey As Long = OverrideBlank(options("CampaignKey"), 0, "")
        Dim projectMode As Short = OverrideBlank(options("ProjectMode"), 0, "")
        Dim projectKeys As String = OverrideBlank(options("ProjectKeys"), "")
        Dim campaignKeys As String = OverrideBlank(options("CampaignKeys"), "")
        Dim GLCompanyKey As String = OverrideBlank(options("GLCompanyKey"), "")
        Dim officeKey As String = OverrideBlank(options("OfficeKey"), "")
        Dim classKey As String = OverrideBlank(options("ClassKey"), "")
        d.AutoCloseConnection = False
        d.RemoveParameters()
        ' Each of the three key tables is created before the lists are read, so it exists even
        ' when its list is empty.
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
        If GLCompanyKey <> "" Then
            Dim arrData() As String = GLCompanyKey.Split(",")
            Dim k As Long
            For i As Integer = 0 To arrData.Length - 1
                k = OverrideBlank(arrData(i), 0, "")
                ' Entries that resolve below zero are skipped. For example, "3,-1,5" inserts 3 and
                ' 5.
                If k >= 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" + k.ToString + ")", True)
                End If
            Next

        End If
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
        If classKey <> "" Then
            Dim arrData() As String = classKey.Split(",")
            Dim k As Long
            For i As Integer = 0 To arrData.Length - 1
                k = OverrideBlank(arrData(i), 0, "")
                If k >= 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" + k.ToString + ")", True)
                End If
            Next

        End If

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)
        If officeKey <> "" Then
            Dim arrData() As String = officeKey.Split(",")
            Dim k As Long
            For i As Integer = 0 To arrData.Length - 1
                k = OverrideBlank(arrData(i), 0, "")
                If k >= 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" + k.ToString + ")", True)
                End If
            Next

        End If
        packageSetup(data)

        ' The single-project procedure is used only for mode 0 with a positive key. Mode 0 without
        ' a key falls through to the multi-project branch, where #tProject stays empty because
        ' mode 0 inserts nothing.
        If projectKey > 0 And projectMode = 0 Then

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", DBValue(options("ProjectKey")))
            d.AddParameter("@ClientKey", DBValue(options("ClientKey"), 0))
            d.AddParameter("@StartDate", options("StartDate"))
            d.AddParameter("@EndDate", options("EndDate"))
            d.AddParameter("@Mode", options("Mode"))
            d.AddParameter("@DataField", options("DataField"))
            d.AddParameter("@DetailKey", DBValue(options("DetailKey")))
            d.AddParameter("@UserKey", userKey)
            'get the results
            dt = d.ExecuteDataTable("spRptProfitabilityDrillDown")
            If d.Populated Then addTable(dt, "DrillDownDetail")
            d.AutoCloseConnection = True

        Else
            ' When #tProject already exists in the session it is truncated rather than created, so
            ' project rows from an earlier call never carry over into this drill-down.
            Dim sql As String = "IF object_id('tempdb..#tProject') IS NULL"
            sql += "  CREATE TABLE #tProject"
            sql += "   (ProjectKey int null, ClientKey int null)"
            sql += " ELSE"
            sql += "  TRUNCATE TABLE #tProject"
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)
            sql = ""
            ' Mode 1 takes either the campaign's projects or the listed projects, and mode 2 takes
            ' the projects of the listed campaigns. All three queries are limited to the current
            ' company.
            Select Case projectMode
                Case 0

                Case 1
                    If projectKeys.Length = 0 Then
                        sql = "Insert #tProject (ProjectKey, ClientKey) "
                        sql += " select ProjectKey, ClientKey from tProject (nolock) "
                        sql += " where CompanyKey = " & companyKey
                        sql += " and CampaignKey = " & campaignKey
                    Else
                        sql = "Insert #tProject (ProjectKey,ClientKey) "
                        sql += " select ProjectKey, ClientKey from tProject (nolock) "
                        sql += " where CompanyKey = " & companyKey
                        ' toKeyList reduces the raw list to numeric keys before it is placed in
                        ' the IN clause. For example, "12, 7" becomes "12,7".
                        sql += " and ProjectKey in (" & toKeyList(projectKeys) & ")"
                    End If
                Case 2
                    sql = "Insert #tProject (ProjectKey, ClientKey) "
                    sql += " select ProjectKey, ClientKey from tProject (nolock) "
                    sql += " where CompanyKey = " & companyKey
                    sql += " and CampaignKey in (" & toKeyList(campaignKeys) & ")"
            End Select
            ' Mode 0 builds no insert, so nothing runs here for it.
            If sql.Length > 0 Then
                d.ExecNonQuery(CommandType.Text, sql.ToString, True)
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", DBValue(options("ProjectKey")))
            d.AddParameter("@ClientKey", DBValue(options("ClientKey"), 0))
            ' Unlike the single-project call, the multi-project procedure also receives
            ' @OfficeKey.
            d.AddParameter("@OfficeKey", DBValue(options("OfficeKey")))
            d.AddParameter("@StartDate", options("StartDate"))
            d.AddParameter("@EndDate", options("EndDate"))
            d.AddParameter("@Mode", options("Mode"))
            d.AddParameter("@DataField", options("DataField"))
            d.AddParameter("@DetailKey", DBValue(options("DetailKey")))
            d.AddParameter("@UserKey", userKey)
            'get the results
            dt = d.ExecuteDataTable("spRptProfitabilityDrillDownMultiProjects")
            If d.Populated Then addTable(dt, "DrillDownDetail")
            d.AutoCloseConnection = True

        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Splits on commas, trims each piece, and keeps only pieces that parse as a Long, then joins
    ''' them with commas. For example, " 12, abc,7 " gives "12,7". Nothing, or a list with no
    ''' numeric entries, gives an empty string. Every IN list built from request text in this class
    ''' goes through here.
    ''' </summary>
    Private Function toKeyList(ByVal keys As String) As String
        Dim parts As New List(Of String)
        If keys IsNot Nothing Then
            For Each item As String In keys.Split(","c)
                Dim key As Long
                If Long.TryParse(item.Trim, key) Then parts.Add(key.ToString)
            Next
        End If
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Runs one column's worth of queries. It resets and refills #GLCompanyKeys, optionally builds
    ''' #tTime, and fills #tProject. It then stores the five detail tables in data and the income,
    ''' hours, invoice and overhead figures in response, every key ending in the column suffix. The
    ''' caller must turn AutoCloseConnection off first, because the temp tables have to survive
    ''' across these statements. The budget column of a comparative run skips the output-parameter
    ''' procedures.
    ''' </summary>
    Private Sub getColumnData(ByVal GLCompanyKeys As String, ByVal projectKey As Long, ByVal startDate As String, ByVal endDate As String, ByVal allocate As Short, ByVal detail As Short, Optional ByVal column As String = "", Optional ByVal includeBudget As Short = 0, Optional ByVal projectMode As Short = 0, Optional ByVal campaignKey As Long = 0, Optional ByVal projectKeys As String = "", Optional ByVal campaignKeys As String = "", Optional ByVal includeYTD As Short = 0)
        Dim sql As String
        ' Computed once, but used only when no explicit GL company keys are given.
        Dim restrictGL As Boolean = restrictToGLCompany()
        Dim ds As DataSet

        d.RemoveParameters()
        ' Create-or-truncate lets the same table be reused by each column of getMultiColumnData
        ' without rows from the previous date range remaining.
        sql = "IF object_id('tempdb..#GLCompanyKeys') IS NULL"
        sql += "  CREATE TABLE #GLCompanyKeys"
        sql += "   (GLCompanyKey int NULL)"
        sql += " ELSE"
        sql += "  TRUNCATE TABLE #GLCompanyKeys"
        d.ExecNonQuery(CommandType.Text, sql.ToString, True)
        If GLCompanyKeys <> "" Then
            Dim arrGLC() As String = GLCompanyKeys.Split(",")
            Dim k As Long
            For i As Integer = 0 To arrGLC.Length - 1
                k = OverrideBlank(arrGLC(i), 0, "")
                ' Negative entries are skipped, as in loadPandLDrillDown.
                If k >= 0 Then
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" + k.ToString + ")", True)
                End If
            Next

        End If
        ' #tTime is needed only for hour- or labor-cost-based allocation, or when costs are
        ' subtracted before allocation. Other bases skip the time aggregation altogether.
        If allocate = ALLOCATE_HOURS Or allocate = ALLOCATE_LABOR_COST Or subtractCostsBeforeAllocation = 1 Then

            sql = "IF object_id('tempdb..#tTime') IS NULL"
            sql += "  CREATE TABLE #tTime"
            sql += "   (ProjectKey int null,"
            sql += "   ServiceKey int null,"
            sql += "   ActualHours decimal(24,4) null,"
            sql += "   Cost money null)"
            sql += " ELSE"
            sql += "  DELETE #tTime"
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)
            ' Sums hours and cost per project and service. Each time row's cost is rounded to two
            ' places before summing. For example, 1.5 hours at a 33.333 rate gives 49.9995, which
            ' is stored as 50.00.
            sql = "INSERT" & vbTab & "#tTime"
            sql += " SELECT" & vbTab & "p.ProjectKey, t.ServiceKey,"
            sql += " ISNULL(SUM(ISNULL(t.ActualHours, 0)), 0),"
            sql += " ISNULL(SUM(ROUND (ISNULL(t.ActualHours, 0) * ISNULL(t.HCostRate,0), 2)), 0) "
            sql += " FROM" & vbTab & "tTime t (nolock) "
            sql += " INNER JOIN tTimeSheet ts (nolock) ON t.TimeSheetKey = ts.TimeSheetKey"
            sql += " INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey"
            sql += " INNER JOIN tCompany c (nolock) ON p.ClientKey = c.CompanyKey"
            ' Only time sheets with Status 4 count. Clients flagged Overhead and projects flagged
            ' Opportunity are excluded, and ISNULL treats a null flag as not set.
            sql += " WHERE" & vbTab & "ts.CompanyKey = " & companyKey
            ' Both ends of the range are inclusive. The dates are embedded as quoted strings after
            ' SQLEscape.
            sql += " AND    t.WorkDate >= '" & SQLEscape(startDate) & "' AND t.WorkDate <= '" & SQLEscape(endDate) & "'"
            sql += " AND" & vbTab & "ts.Status = 4"
            sql += " AND" & vbTab & "ISNULL(c.Overhead, 0) = 0"
            sql += " AND" & vbTab & "ISNULL(p.Opportunity, 0) = 0"
            ' An explicit GL company list wins. Without one, a user restricted to certain GL
            ' companies sees only projects in tUserGLCompanyAccess, and an unrestricted user gets
            ' no GL filter. Projects with a null GL company compare as 0.
            If GLCompanyKeys <> "" Then
                sql += " AND ISNULL(p.GLCompanyKey, 0) in (" & toKeyList(GLCompanyKeys) & ")"
            Else
                If restrictGL Then
                    sql += " AND ISNULL(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")"
                End If
            End If

            sql += " GROUP BY p.ProjectKey, t.ServiceKey"
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)

        End If

        ' This #tProject has only ProjectKey. Mode 0 leaves it empty and passes the single project
        ' through @ProjectKey instead.
        sql = "IF object_id('tempdb..#tProject') IS NULL"
        sql += "  CREATE TABLE #tProject"
        sql += "   (ProjectKey int null)"
        sql += " ELSE"
        sql += "  TRUNCATE TABLE #tProject"
        d.ExecNonQuery(CommandType.Text, sql.ToString, True)
        sql = ""
        Select Case projectMode
            Case 0

            Case 1
                If projectKeys.Length = 0 Then
                    sql = "Insert #tProject (ProjectKey) "
                    sql += " select ProjectKey from tProject (nolock) "
                    sql += " where CompanyKey = " & companyKey
                    sql += " and CampaignKey = " & campaignKey
                Else
                    sql = "Insert #tProject (ProjectKey) "
                    sql += " select ProjectKey from tProject (nolock) "
                    sql += " where CompanyKey = " & companyKey
                    sql += " and ProjectKey in (" & toKeyList(projectKeys) & ")"
                End If
            Case 2
                sql = "Insert #tProject (ProjectKey) "
                sql += " select ProjectKey from tProject (nolock) "
                sql += " where CompanyKey = " & companyKey
                sql += " and CampaignKey in (" & toKeyList(campaignKeys) & ")"
        End Select
        If sql.Length > 0 Then
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)
        End If

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@StartDate", startDate)
        d.AddParameter("@EndDate", endDate)
        d.AddParameter("@AllocateBy", allocate)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@IncludeBudget", includeBudget)
        d.AddParameter("@IncludeYTD", includeYTD)

        'get the results
        ds = d.ExecuteDataset("spRptProfitByProjectDetail")
        ' Set up the response.  Be sure to include each table in the data so it can be used in the toolkit.
        data.Add("Revenue" + column, ds.Tables(0))
        ' The result-set positions are fixed: 0 Revenue, 1 OutsideCosts, 2 InsideCostsDirect, 3
        ' InsideLabor, 4 InsideExpenses. getDataReturn and getMultiColumnDataReturn read these
        ' exact names with the same suffix, so renaming one breaks the tree fill.
        data.Add("OutsideCosts" + column, ds.Tables(1))
        data.Add("InsideCostsDirect" + column, ds.Tables(2))
        data.Add("InsideLabor" + column, ds.Tables(3))
        data.Add("InsideExpenses" + column, ds.Tables(4))

        ' In a comparative run with budget, column 2 holds budget figures, so the income, hours,
        ' invoice and overhead outputs are not fetched for it. Those response keys with suffix 2
        ' stay unset.
        If Not (column = "2" And includeBudget = 1) Then
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@StartDate", startDate)
            d.AddParameter("@EndDate", endDate)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@OtherIncomeDirect", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@OtherCostsDirect", SqlDbType.Money, ParameterDirection.Output)
            'get the results
            d.ExecNonQuery("spRptProfitByProjectDetailOtherIncomeExpense")
            ' Stored with the column suffix, for example OtherIncomeDirect1, which is the key
            ' calcTotalLines reads for that column.
            response("OtherIncomeDirect" + column) = OverrideNull(d.GetParameterValue("@OtherIncomeDirect"), 0, 2)
            response("OtherCostsDirect" + column) = OverrideNull(d.GetParameterValue("@OtherCostsDirect"), 0, 2)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@StartDate", startDate)
            d.AddParameter("@EndDate", endDate)
            d.AddParameter("@AllocateBy", allocate)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@ClientHours", SqlDbType.Decimal, ParameterDirection.Output, 16, 0, 24, 4)
            'get the results
            d.ExecNonQuery("spRptProfitByProjectDetailTotalLabor")
            ' calcTotalLines uses ClientHours as the numerator of the hours allocation factor and
            ' as the divisor of the average hourly rate.
            response("ClientHours" + column) = OverrideNull(d.GetParameterValue("@ClientHours"), 0, 2)

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@StartDate", startDate)
            d.AddParameter("@EndDate", endDate)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@InvoiceAmount", SqlDbType.Money, ParameterDirection.Output)
            'get the results
            d.ExecNonQuery("spRptProfitByProjectDetailInvoiceAmount")
            ' InvoiceAmount is the numerator of the factor when allocating by total billings.
            response("InvoiceAmount" + column) = OverrideNull(d.GetParameterValue("@InvoiceAmount"), 0, 2)

            d.RemoveParameters()
            ' Create temp tables
            sql = "IF object_id('tempdb..#OfficeKeys') IS NULL"
            sql += "  CREATE TABLE #OfficeKeys"
            sql += "   (OfficeKey int NULL)"
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)

            sql = "IF object_id('tempdb..#ClassKeys') IS NULL"
            sql += "  CREATE TABLE #ClassKeys"
            sql += "   (ClassKey int NULL)"
            d.ExecNonQuery(CommandType.Text, sql.ToString, True)


            d.RemoveParameters()
            ' No project key is passed: these outputs are company-wide pools and basis totals.
            ' calcTotalLines divides each project figure by the matching total. For example,
            ' ClientHours over TotalHours gives the hours factor, which then scales pools 50, 51
            ' and 52.
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@StartDate", startDate)
            d.AddParameter("@EndDate", endDate)
            d.AddParameter("@AllocateBy", allocate)
            d.AddParameter("@TotalOverhead50", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalOverhead51", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalOverhead52", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalVALLELOR", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalHours", SqlDbType.Decimal, ParameterDirection.Output, 16, 0, 24, 4)
            d.AddParameter("@TotalLaborCost", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalBillings", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalOridnaryIncome", SqlDbType.Money, ParameterDirection.Output)
            d.ExecNonQuery("spRptProfitCalcOverheadAllocation")
            response("TotalOverhead50" + column) = OverrideNull(d.GetParameterValue("@TotalOverhead50"), 0, 2)
            response("TotalOverhead51" + column) = OverrideNull(d.GetParameterValue("@TotalOverhead51"), 0, 2)
            response("TotalOverhead52" + column) = OverrideNull(d.GetParameterValue("@TotalOverhead52"), 0, 2)
            response("TotalVALLELOR" + column) = OverrideNull(d.GetParameterValue("@TotalVALLELOR"), 0, 2)
            response("TotalHours" + column) = OverrideNull(d.GetParameterValue("@TotalHours"), 0, 2)
            response("TotalLaborCost" + column) = OverrideNull(d.GetParameterValue("@TotalLaborCost"), 0, 2)
            response("TotalBillings" + column) = OverrideNull(d.GetParameterValue("@TotalBillings"), 0, 2)
            response("TotalOridnaryIncome" + column) = OverrideNull(d.GetParameterValue("@TotalOridnaryIncome"), 0, 2)
        End If

        ' Must run after the overhead block, because the labor cost for allocation is copied from
        ' TotalLaborCost of the same column.
        If subtractCostsBeforeAllocation = 1 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@StartDate", startDate)
            d.AddParameter("@EndDate", endDate)
            d.AddParameter("@TotalInsideCosts", SqlDbType.Money, ParameterDirection.Output)
            'get the results
            d.ExecNonQuery("spRptProfitByClientInsideExpenseCosts")
            response("TotalInsideCostForAllocation" + column) = OverrideNull(d.GetParameterValue("@TotalInsideCosts"), 0, 2)
            response("TotalLaborCostForAllocation" + column) = OverrideBlank(response("TotalLaborCost" + column), 0, "", 2)
        Else
            ' Zeros are written so that calcTotalLines always finds numeric values under these
            ' keys, whichever setting was used.
            response("TotalInsideCostForAllocation" + column) = 0
            response("TotalLaborCostForAllocation" + column) = 0
        End If
    End Sub
    ''' <summary>
    ''' Reads the allocation and column options into class fields, then calls getPLTree, which
    ''' performs all database work and builds the filled tree. Only after that does it build the
    ''' column definitions. It returns PLTree, numColumns and columnDefinitions in data. The fields
    ''' must be set before getPLTree, because calcTotalLines reads them during that call.
    ''' </summary>
    Public Function getReport(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' Read straight from parms, without the fallback used for the other options, so the
        ' request should always carry Allocate.
        allocate = parms("Allocate")
        subtractCostsBeforeAllocation = OverrideBlank(parms("SubtractCostsBeforeAllocation"), 0, "")
        includeBudget = OverrideBlank(parms("IncludeBudget"), 0, "")
        includeYTD = OverrideBlank(parms("IncludeYTD"), 0, "")

        Dim requestParms As ASObject = parms
        Dim column1 As ColumnDefinition
        Dim columns As New ArrayList
        ' Every query for the report runs inside this call.
        Dim PandL As Array = getPLTree(parms).GLAccounts
        Dim colHdr1, colHdr2, colHdr3 As String
        ' Add special columns
        Dim numColumns As Integer = 1
        ' Puts back the parms object captured before getPLTree ran, so the header code below reads
        ' the original request values even if the calls inside getPLTree replaced parms.
        parms = requestParms
        column1 = New ColumnDefinition("Account", "label", 1, 25, ColumnDefinition.GroupTotalOperation.NONE)
        columns.Add(column1)

        ' The same promotion rule applies as in getDataForPlatinum and getPLTree. For example,
        ' RunMode 1 with IncludeBudget 1 gives the two-column layout with a second header of
        ' "Budget".
        Dim reportMode As Integer = parms("RunMode")
        If reportMode = MODE_SINGLE_RANGE And includeYTD = 1 Then
            reportMode = MODE_COMPARATIVE
        ElseIf reportMode = MODE_SINGLE_RANGE And includeBudget = 1 Then
            reportMode = MODE_COMPARATIVE
        End If
        Select Case reportMode
            'Single Date Range structure, Departments remits 1 columns.

            Case MODE_SINGLE_RANGE
                ' Column field names amount1 and pct1 match the node keys calcTotalLines writes,
                ' because getPLTree passes column 1 even for a single range.
                colHdr1 = FormatDate(Convert.ToDateTime(parms("StartDate")), culture)
                colHdr2 = FormatDate(Convert.ToDateTime(parms("EndDate")), culture)
                colHdr3 = colHdr1 & " - " & colHdr2
                column1 = New ColumnDefinition(colHdr3, "amount1", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                column1.Width = 15
                column1.IsClickable = True
                column1.StartDate = parms("StartDate")
                column1.EndDate = parms("EndDate")
                columns.Add(column1)
                column1 = New ColumnDefinition("%", "pct1", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)

                columns.Add(column1)
                numColumns = 1

                'Comparative Date Range structure, Department remits 2 columns
            Case MODE_COMPARATIVE
                Dim startDateList As String = OverrideBlank(parms("StartDateList"))
                Dim endDateList As String = OverrideBlank(parms("EndDateList"))
                Dim arrStartDate() As String = startDateList.Split(",")
                Dim arrEndDate() As String = endDateList.Split(",")
                ' Columns are built only when exactly two ranges are given. Otherwise only the
                ' Account column exists, although numColumns is still reported as 2.
                If arrStartDate.Length = 2 Then
                    colHdr1 = FormatDate(Convert.ToDateTime(arrStartDate(0)), culture)
                    colHdr2 = FormatDate(Convert.ToDateTime(arrEndDate(0)), culture)
                    colHdr3 = colHdr1 & " - " & colHdr2
                    column1 = New ColumnDefinition(colHdr3, "amount1", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    ' DataColumnIndex is 1-based and matches the column suffix used when the data
                    ' was fetched.
                    column1.DataColumnIndex = 1
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(0)
                    column1.EndDate = arrEndDate(0)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct1", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)
                    colHdr1 = FormatDate(Convert.ToDateTime(arrStartDate(1)), culture)
                    colHdr2 = FormatDate(Convert.ToDateTime(arrEndDate(1)), culture)
                    If includeYTD = 1 Then
                        colHdr3 = colHdr1 & " - " & colHdr2
                    Else
                        colHdr3 = colHdr1 & " - " & colHdr2
                    End If
                    colHdr3 = colHdr1 & " - " & colHdr2
                    ' A budget column gets the fixed header "Budget" and is not clickable,
                    ' matching the skipped actuals queries for column 2 in getColumnData.
                    If includeBudget = 1 Then colHdr3 = "Budget"
                    column1 = New ColumnDefinition(colHdr3, "amount2", 4, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 2
                    column1.Width = 15
                    If includeBudget = 1 Then
                        column1.IsClickable = False
                    Else
                        column1.IsClickable = True
                    End If
                    column1.StartDate = arrStartDate(1)
                    column1.EndDate = arrEndDate(1)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct2", 5, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)
                    ' Difference and its percent read the diff and diffPct node keys that calcDiff
                    ' fills. The percent uses NONE as its total operation, so percentages are not
                    ' summed in group totals.
                    column1 = New ColumnDefinition("Difference", "diff", 6, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "diffPct", 7, "n2", ColumnDefinition.GroupTotalOperation.NONE)
                    columns.Add(column1)

                End If

                numColumns = 2


            Case MODE_MONTHLY
                Dim startDateList As String = OverrideBlank(parms("StartDateList"))
                Dim endDateList As String = OverrideBlank(parms("EndDateList"))
                Dim arrStartDate() As String = startDateList.Split(",")
                Dim arrEndDate() As String = endDateList.Split(",")

                'Annualy Date Range structure, Department remit 12 columns.
                If arrStartDate.Length = 12 Then
                    ' Exactly twelve ranges are required. Month N is given field amountN at
                    ' position 2N and pctN at 2N+1. For example, the third month is amount3 at
                    ' position 6 and pct3 at position 7.
                    colHdr3 = getColHeaderString(arrStartDate(0), arrEndDate(0))

                    column1 = New ColumnDefinition(colHdr3, "amount1", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 1
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(0)
                    column1.EndDate = arrEndDate(0)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct1", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(1), arrEndDate(1))
                    column1 = New ColumnDefinition(colHdr3, "amount2", 4, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 2
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(1)
                    column1.EndDate = arrEndDate(1)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct2", 5, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(2), arrEndDate(2))
                    column1 = New ColumnDefinition(colHdr3, "amount3", 6, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 3
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(2)
                    column1.EndDate = arrEndDate(2)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct3", 7, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(3), arrEndDate(3))
                    column1 = New ColumnDefinition(colHdr3, "amount4", 8, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 4
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(3)
                    column1.EndDate = arrEndDate(3)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct4", 9, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(4), arrEndDate(4))
                    column1 = New ColumnDefinition(colHdr3, "amount5", 10, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 5
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(4)
                    column1.EndDate = arrEndDate(4)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct5", 11, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(5), arrEndDate(5))
                    column1 = New ColumnDefinition(colHdr3, "amount6", 12, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 6
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(5)
                    column1.EndDate = arrEndDate(5)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct6", 13, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(6), arrEndDate(6))
                    column1 = New ColumnDefinition(colHdr3, "amount7", 14, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 7
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(6)
                    column1.EndDate = arrEndDate(6)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct7", 15, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(7), arrEndDate(7))
                    column1 = New ColumnDefinition(colHdr3, "amount8", 16, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 8
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(7)
                    column1.EndDate = arrEndDate(7)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct8", 17, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(8), arrEndDate(8))
                    column1 = New ColumnDefinition(colHdr3, "amount9", 18, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 9
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(8)
                    column1.EndDate = arrEndDate(8)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct9", 19, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(9), arrEndDate(9))
                    column1 = New ColumnDefinition(colHdr3, "amount10", 20, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 10
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(9)
                    column1.EndDate = arrEndDate(9)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct10", 21, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(10), arrEndDate(10))
                    column1 = New ColumnDefinition(colHdr3, "amount11", 22, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 11
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(10)
                    column1.EndDate = arrEndDate(10)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct11", 23, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                    colHdr3 = getColHeaderString(arrStartDate(11), arrEndDate(11))
                    column1 = New ColumnDefinition(colHdr3, "amount12", 24, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column1.DataColumnIndex = 12
                    column1.Width = 15
                    column1.IsClickable = True
                    column1.StartDate = arrStartDate(11)
                    column1.EndDate = arrEndDate(11)
                    columns.Add(column1)
                    column1 = New ColumnDefinition("%", "pct12", 25, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column1)

                End If

                ' Reported as 12 even when the lists did not have twelve entries.
                numColumns = 12

        End Select

        ' The tree already holds every amount and percent at this point, because getPLTree filled
        ' it before the columns were built.
        data.Add("PLTree", PandL)
        data.Add("numColumns", numColumns)
        data.Add("columnDefinitions", columns)
        Return setResponse()

    End Function
    ''' <summary>
    ''' Merges one result table into a category node. Each row's ID is looked up under the category,
    ''' and a missing account is created with its label, parent id, drill-down target and GL key,
    ''' then placed before any trailing total row. Because lookups are by ID, the same account in
    ''' several columns shares one node and only gains another amountN key.
    ''' </summary>
    Private Sub addDataToCategory(ByVal category As GLAccountNode, ByVal dtResults As System.Data.DataTable, ByVal column As Integer,
                        Optional ByVal includeBudget As Integer = 0, Optional ByVal sumSubtotals As Boolean = False,
                        Optional ByVal includeYTD As Short = 0)
        Dim account As GLAccountNode

        For Each dr As DataRow In dtResults.Rows
            account = getGLAccountNode(category, "id", dr("ID").ToString)
            If account Is Nothing Then
                account = New GLAccountNode
                account.ID = dr("ID")
                account.Label = dr("Label")
                account("partOf") = category.ID
                account.DrillDownAID = "common.scrFinancialProfitabilityDD"
                account.GLAccountKey = dr("ID")
                addNode(category, account)
            End If
            ' YTD takes precedence over budget for column 2. For example, with both flags set,
            ' column 2 shows Amount, not BudgetAmount. Every other column always uses Amount.
            If includeYTD = 1 And column.ToString = "2" Then
                account("amount" + column.ToString) = dr("Amount")
            ElseIf includeBudget = 1 And column.ToString = "2" Then
                account("amount" + column.ToString) = dr("BudgetAmount")
            Else
                account("amount" + column.ToString) = dr("Amount")
            End If

        Next

    End Sub
    ''' <summary>
    ''' Makes sure the parent has a children list, then appends the node. If the last child is
    ''' flagged total, the node is inserted just before it so the total stays last. For example, [A,
    ''' Total] plus B gives [A, B, Total]. A Nothing parent, or a Nothing last child, leaves
    ''' everything unchanged.
    ''' </summary>
    Private Sub addNode(ByRef parent As GLAccountNode, ByRef node As GLAccountNode)
        Dim children As ArrayList
        Dim lastChild As ASObject
        If parent IsNot Nothing Then
            If parent("children") Is Nothing Then
                parent("children") = New ArrayList
            End If
            children = parent("children")
            If children.Count = 0 Then
                children.Add(node)
            Else
                lastChild = children(children.Count - 1)
                If lastChild IsNot Nothing Then
                    If OverrideBlank(lastChild("total"), False, "") Then
                        children.Insert(children.Count - 1, node)
                    Else
                        children.Add(node)

                    End If

                End If
            End If

        End If


    End Sub

    ''' <summary>
    ''' Formats both ends with the request culture as "start - end". Convert.ToDateTime throws on
    ''' text it cannot parse as a date.
    ''' </summary>
    Private Function getColHeaderString(ByVal startDate As String, ByVal endDate As String) As String
        Dim colHdr1 As String = FormatDate(Convert.ToDateTime(startDate), culture)
        Dim colHdr2 As String = FormatDate(Convert.ToDateTime(endDate), culture)
        getColHeaderString = colHdr1 & " - " & colHdr2
    End Function
    ''' <summary>
    ''' Reads its options from parms, not from the request argument, and applies the same run-mode
    ''' promotion as the other two places. A single range calls getColumnData with no suffix.
    ''' Comparative and monthly runs pack the options into a new RemoteObjectRequest and go through
    ''' getMultiColumnData, which validates and initialises from that request.
    ''' </summary>
    Private Function getDataForPlatinum(ByVal request As ASObject) As System.Data.DataTable
        Dim GLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
        Dim GLCompanyNames As String = OverrideBlank(parms("GLCompanyNames"), "")
        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")
        Dim startDate As String = OverrideBlank(parms("StartDate"))
        Dim endDate As String = OverrideBlank(parms("EndDate"))
        Dim allocate As Short = OverrideBlank(parms("Allocate"), 0, "")
        Dim detail As Short = OverrideBlank(parms("Detail"), 0, "")
        Dim includeChildren As Boolean = OverrideBlank(parms("IncludeChildren"), False, "")
        Dim startDateList As String = OverrideBlank(parms("StartDateList"))
        Dim endDateList As String = OverrideBlank(parms("EndDateList"))
        Dim runMode As Integer = OverrideBlank(parms("RunMode"))
        Dim includeBudget As Short = OverrideBlank(parms("IncludeBudget"), 0, "")
        Dim includeYTD As Short = OverrideBlank(parms("IncludeYTD"), 0, "")
        Dim projectMode As Short = OverrideBlank(parms("ProjectMode"), 0, "")
        Dim campaignKey As Long = OverrideBlank(parms("CampaignKey"), 0, "")
        Dim projectKeys As String = OverrideBlank(parms("ProjectKeys"), "")
        Dim campaignKeys As String = OverrideBlank(parms("CampaignKeys"), "")

        If runMode = MODE_SINGLE_RANGE And includeYTD = 1 Then
            runMode = MODE_COMPARATIVE
        ElseIf runMode = MODE_SINGLE_RANGE And includeBudget = 1 Then
            runMode = MODE_COMPARATIVE
        End If
        Select Case runMode

            'Single Date Range structure, Departments remit 1 columns.

            Case MODE_SINGLE_RANGE
                d.AutoCloseConnection = False
                ' The omitted column argument leaves the suffix empty, which is what getDataReturn
                ' expects when it reads Revenue, OutsideCosts and the other names.
                getColumnData(GLCompanyKeys, projectKey, startDate, endDate, allocate, detail, , includeBudget, projectMode, campaignKey, projectKeys, campaignKeys, includeYTD)


                d.AutoCloseConnection = True

                'Comparative Date Range structure, Department remits 2 columns
                'Annualy Date Range structure, Department remit 12 columns.
            Case MODE_COMPARATIVE, MODE_MONTHLY
                ' Only the list-based date options are passed on. getMultiColumnData reads
                ' StartDateList and EndDateList, not StartDate and EndDate.
                Dim subRequest As New RemoteObjectRequest(companyKey, userKey)
                With subRequest
                    .clearParams()
                    .addParam("GLCompanyKeys", GLCompanyKeys)
                    .addParam("ProjectKey", projectKey)
                    .addParam("Allocate", allocate)
                    .addParam("Detail", detail)
                    .addParam("StartDateList", startDateList)
                    .addParam("EndDateList", endDateList)
                    .addParam("IncludeChildren", includeChildren)
                    .addParam("IncludeBudget", includeBudget)
                    .addParam("ProjectMode", projectMode)
                    .addParam("CampaignKey", campaignKey)
                    .addParam("ProjectKeys", projectKeys)
                    .addParam("CampaignKeys", campaignKeys)
                    .addParam("IncludeYTD", includeYTD)
                End With
                getMultiColumnData(subRequest)

        End Select
        getDataForPlatinum = dt
    End Function
    ''' <summary>
    ''' Single-range tree fill: reads the unsuffixed tables, merges each non-empty one into its
    ''' category, and then runs calcTotalLines with numColumns 1. That makes response keys
    ''' unsuffixed, while node keys still end in the column number passed here.
    ''' </summary>
    Private Function getDataReturn(ByVal PandL As Array, ByVal column As Integer, ByVal runMode As Integer, Optional ByVal includeBudget As Integer = 0, Optional ByVal sumSubtotals As Boolean = False) As Array
        Dim rslt As DataTable
        Dim account As GLAccountNode

        'Every time a server function is called, a dataset is returned.
        'Any part of the dataset can be used.
        'If it is a table, a dataTable is returned.
        rslt = response("data")("Revenue")

        ' Table to node mapping: Revenue to Revenue, OutsideCosts to DirectCOGS, InsideCostsDirect
        ' to DirectInsideCosts, InsideLabor to AllocatedInsideLabor, and InsideExpenses to
        ' AllocatedInsideExpense. A missing or empty table leaves its category untouched.
        If rslt IsNot Nothing Then
            If rslt.Rows.Count > 0 Then
                account = getGLAccountNode(PandL, "id", "Revenue", sumSubtotals)
                addDataToCategory(account, rslt, column, includeBudget, sumSubtotals)
            End If
        End If

        rslt = response("data")("OutsideCosts")
        If rslt IsNot Nothing Then
            If rslt.Rows.Count > 0 Then
                account = getGLAccountNode(PandL, "id", "DirectCOGS", sumSubtotals)
                addDataToCategory(account, rslt, column, includeBudget, sumSubtotals)
            End If
        End If

        rslt = response("data")("InsideCostsDirect")
        If rslt IsNot Nothing Then
            If rslt.Rows.Count > 0 Then
                account = getGLAccountNode(PandL, "id", "DirectInsideCosts", sumSubtotals)
                addDataToCategory(account, rslt, column, includeBudget, sumSubtotals)
            End If
        End If

        rslt = response("data")("InsideLabor")
        If rslt IsNot Nothing Then
            If rslt.Rows.Count > 0 Then
                account = getGLAccountNode(PandL, "id", "AllocatedInsideLabor", sumSubtotals)
                addDataToCategory(account, rslt, column, includeBudget, sumSubtotals)
            End If
        End If

        rslt = response("data")("InsideExpenses")
        If rslt IsNot Nothing Then
            If rslt.Rows.Count > 0 Then
                account = getGLAccountNode(PandL, "id", "AllocatedInsideExpense", sumSubtotals)
                addDataToCategory(account, rslt, column, includeBudget, sumSubtotals)
            End If
        End If

        ' Must follow all five merges, because the totals and the allocation read the category
        ' amounts they add.
        calcTotalLines(PandL, response, column, 1, sumSubtotals)

        getDataReturn = PandL
    End Function

    ''' <summary>
    ''' Works bottom-up: children are processed first, and a child flagged total passes its diff and
    ''' diffPct up to the node as both diff and categoryDiff. Parent nodes compare parentAmount
    ''' keys, and other non-category nodes compare amount keys. With range 2 the result is column 2
    ''' minus column 1, relative to column 1; any other range gives column 1 minus column 2,
    ''' relative to column 2. For example, amounts 800 and 1,000 with range 2 give diff 200 and
    ''' diffPct 25.
    ''' </summary>
    Private Sub calcDiff(ByVal node As GLAccountNode, ByVal range As Integer)
        Dim children As ArrayList

        If node("children") IsNot Nothing Then
            children = node("children")
            For i As Integer = 0 To children.Count - 1
                calcDiff(children(i), range)
                If OverrideBlank(children(i)("total"), False, "") Then
                    node("categoryDiff") = children(i)("diff")
                    node("categoryDiffPct") = children(i)("diffPct")
                    node("diff") = children(i)("diff")
                    node("diffPct") = children(i)("diffPct")
                End If
            Next
        End If

        If OverrideBlank(node("parent"), False, "") Then
            If range = 2 Then
                node("parentDiff") = OverrideBlank(node("parentAmount2"), 0, "", 2) - OverrideBlank(node("parentAmount1"), 0, "", 2)
                node("parentDiffPct") = calcPercentage(OverrideBlank(node("parentDiff"), 0, "", 2), OverrideBlank(node("parentAmount1"), 0, "", 2))
            Else
                node("parentDiff") = OverrideBlank(node("parentAmount1"), 0, "", 2) - OverrideBlank(node("parentAmount2"), 0, "", 2)
                node("parentDiffPct") = calcPercentage(OverrideBlank(node("parentDiff"), 0, "", 2), OverrideBlank(node("parentAmount2"), 0, "", 2))
            End If

        ElseIf Not OverrideBlank(node("category"), False, "") Then
            If range = 2 Then
                node("diff") = OverrideBlank(node("amount2"), 0, "", 2) - OverrideBlank(node("amount1"), 0, "", 2)
                node("diffPct") = calcPercentage(OverrideBlank(node("diff"), 0, "", 2), OverrideBlank(node("amount1"), 0, "", 2))
            Else
                node("diff") = OverrideBlank(node("amount1"), 0, "", 2) - OverrideBlank(node("amount2"), 0, "", 2)
                node("diffPct") = calcPercentage(OverrideBlank(node("diff"), 0, "", 2), OverrideBlank(node("amount2"), 0, "", 2))
            End If

        End If
    End Sub
    ''' <summary>
    ''' A zero denominator yields 0 instead of dividing. For example, 50 over 200 gives 25.
    ''' </summary>
    Private Function calcPercentage(ByVal numerator As Double, ByVal denominator As Double) As Double
        If denominator = 0 Then
            calcPercentage = 0
        Else
            calcPercentage = numerator / denominator * 100
        End If
    End Function
    ''' <summary>
    ''' Completes one column of the tree. It totals labor and expense, works out the allocation
    ''' factor, writes the allocated COGS, VALLELOR, inside-cost allocation, other income and
    ''' expense, profit, hours and rate nodes, sets percentages, and records an allocation detail in
    ''' data. Response keys carry the suffix only when numColumns is above 1, but node keys always
    ''' end in the column number.
    ''' </summary>
    Private Sub calcTotalLines(ByVal gridData As Array, ByVal result As ASObject, ByVal column As Integer, ByVal numColumns As Integer, Optional ByVal sumSubtotals As Boolean = False)
        Dim sColNumber As String = ""
        If numColumns > 1 Then sColNumber = column.ToString
        Dim node As GLAccountNode
        Dim allocateFactor As Double = 0
        Dim temp, totalClientHours, totalInvoiceAmount As Double


        ' Values missing from response, such as the budget column's, are read as 0.
        totalClientHours = OverrideBlank(result("ClientHours" + sColNumber), 0, "", 2)
        totalInvoiceAmount = OverrideBlank(result("InvoiceAmount" + sColNumber), 0, "", 2)
        Dim salaries As Double = 0
        ' The project's inside labor for this column comes from the AllocatedInsideLabor group
        ' total. It is the labor-cost allocation numerator and the average-rate numerator.
        node = getGLAccountNode(gridData, "id", "AllocatedInsideLabor", sumSubtotals)
        If node IsNot Nothing Then
            salaries = setGLAccountNodeTotals(node, column, sumSubtotals)
        End If
        Dim expense As Double = 0
        node = getGLAccountNode(gridData, "id", "AllocatedInsideExpense", False)
        If node IsNot Nothing Then
            expense = setGLAccountNodeTotals(node, column, sumSubtotals)
        End If
        ' Allocation reads the class fields allocate and subtractCostsBeforeAllocation, which only
        ' getReport sets, so those fields must be filled before getPLTree runs. The factor is the
        ' project's share of the chosen basis. Example: 120 client hours out of 2,000 total hours
        ' gives 0.06. When the total is zero, or the basis is VALLELOR or none, the factor stays 0 and
        ' no overhead is allocated.
        Select Case allocate
            Case ALLOCATE_HOURS
                temp = OverrideBlank(result("TotalHours" + sColNumber), 0, "", 2)
                If temp <> 0 Then allocateFactor = totalClientHours / temp
            Case ALLOCATE_LABOR_COST
                temp = OverrideBlank(result("TotalLaborCost" + sColNumber), 0, "", 2)
                If temp <> 0 Then allocateFactor = salaries / temp
            Case ALLOCATE_TOTAL_BILL
                temp = OverrideBlank(result("TotalBillings" + sColNumber), 0, "", 2)
                If temp <> 0 Then allocateFactor = totalInvoiceAmount / temp
        End Select

        Dim revenue, allocatedOverhead, Overhead, VALLELOR, AllocatedCOGS As Double


        ' The tree is addressed by position: index 0 is revenue, 1 is the cost group subtracted to
        ' get VALLELOR, and 3 is the allocated inside-cost group. The node order in GLProfitAndLoss
        ' must keep these positions.
        revenue = setGLAccountNodeTotals(gridData(0), column, sumSubtotals)
        ' Pool 50 scaled by the factor. For example, 50,000 at a factor of 0.06 gives 3,000. It is
        ' written before the index-1 group is totalled, so it counts toward that total if the node
        ' sits in that group.
        allocatedOverhead = OverrideBlank(result("TotalOverhead50" + sColNumber), 0, "", 2) * allocateFactor
        setGLAccountNodeValue(gridData, "id", "AllocatedCOGS", "amount" + column.ToString, allocatedOverhead, sumSubtotals)

        Overhead = setGLAccountNodeTotals(gridData(1), column, sumSubtotals)
        ' For example, revenue 100,000 less index-1 costs of 60,000 gives 40,000.
        VALLELOR = revenue - Overhead
        setGLAccountNodeValue(gridData, "id", "VALLELOR", "amount" + column.ToString, VALLELOR, False)

        AllocatedCOGS = setGLAccountNodeTotals(gridData(3), column, sumSubtotals)
        ' The value used by the allocation below is the project's own labor plus inside expense.
        AllocatedCOGS = salaries + expense
        Dim OverheadAmount, insideCostAllocation, allocateMultiplier, totalCostForAllocation As Double
        ' Both parts are zero unless getColumnData fetched them with subtraction switched on.
        totalCostForAllocation = OverrideBlank(result("TotalLaborCostForAllocation" + sColNumber), 0, "", 2) + OverrideBlank(result("TotalInsideCostForAllocation" + sColNumber), 0, "", 2)
        OverheadAmount = 0
        insideCostAllocation = 0

        'Allocate other overhead
        If allocate <> ALLOCATE_NONE Then
            ' Check to see if we need to subtract costs before allocating


            OverheadAmount = OverrideBlank(result("TotalOverhead51" + sColNumber), 0, "", 2)

            ' With subtraction on, pool 51 is reduced by the company's costs for allocation before
            ' scaling. For example, (200,000 minus 80,000) at 0.06 gives 7,200.
            If subtractCostsBeforeAllocation = 1 Then
                OverheadAmount -= totalCostForAllocation

            End If
            allocateMultiplier = OverheadAmount * allocateFactor
            insideCostAllocation = allocateMultiplier

            ' Without subtraction, the project's own inside costs come off the scaled pool
            ' instead. For example, 200,000 at 0.06 is 12,000, and less 9,000 of labor and expense
            ' leaves 3,000.
            If subtractCostsBeforeAllocation = 0 Then
                insideCostAllocation -= AllocatedCOGS

            End If

        End If
        ' The same figure goes to both the allocation line and the allocated inside-costs total
        ' line.
        setGLAccountNodeValue(gridData, "id", "InsideCostAllocation", "amount" + column.ToString, insideCostAllocation, sumSubtotals)
        setGLAccountNodeValue(gridData, "id", "TotalAllocatedInsideCosts", "amount" + column.ToString, insideCostAllocation, sumSubtotals)

        ' The index-3 group is totalled again now that the allocation node holds its value, and
        ' this is the total that profit subtracts.
        AllocatedCOGS = setGLAccountNodeTotals(gridData(3), column, sumSubtotals)
        Dim OtherIncomeAmount As Double = OverrideBlank(result("OtherIncomeDirect" + sColNumber), 0, "", 2)
        setGLAccountNodeValue(gridData, "id", "OtherIncome", "amount" + column.ToString, OtherIncomeAmount, sumSubtotals)
        setGLAccountNodeValue(gridData, "id", "OtherIncome", "drillDownAID", "common.scrFinancialProfitabilityDD", False)

        setGLAccountNodeValue(gridData, "id", "OtherExpenseDirect", "amount" + column.ToString, OverrideBlank(result("OtherCostsDirect" + sColNumber), 0, "", 2), sumSubtotals)
        setGLAccountNodeValue(gridData, "id", "OtherExpenseDirect", "drillDownAID", "common.scrFinancialProfitabilityDD", False)

        ' Pool 52 is scaled by the same factor as the other pools.
        Dim OverheadOtherCost As Double = OverrideBlank(result("TotalOverhead52" + sColNumber), 0, "", 2) * allocateFactor
        setGLAccountNodeValue(gridData, "id", "OtherExpenseAllocated", "amount" + column.ToString, OverheadOtherCost, sumSubtotals)
        setGLAccountNodeValue(gridData, "id", "OtherExpenseAllocated", "drillDownAID", "common.scrFinancialProfitabilityDD", False)

        'Direct other Expense + Other Expense Allocated, Allocate other expense.
        Dim otherCostValue As Double = 0
        ' Totalled after both the direct and allocated other-expense entries are written, so the
        ' group total includes them.
        node = getGLAccountNode(gridData, "id", "OtherExpense", sumSubtotals)
        If node IsNot Nothing Then
            otherCostValue = setGLAccountNodeTotals(node, column, sumSubtotals)
        End If

        Dim OtherIncomeExpense As Double
        ' For example, other income 2,000 less other costs 1,500 gives 500.
        OtherIncomeExpense = OtherIncomeAmount - otherCostValue
        setGLAccountNodeValue(gridData, "id", "NetOtherIncome", "amount" + column.ToString, OtherIncomeExpense, sumSubtotals)
        setGLAccountNodeValue(gridData, "id", "OtherIncomeExpense", "categoryTotal" + column.ToString, OtherIncomeExpense, sumSubtotals)

        Dim ProfitOrLoss As Double
        ' Example: VALLELOR 40,000, allocated costs 25,000 and net other income 500 give a profit of
        ' 15,500.
        ProfitOrLoss = VALLELOR - AllocatedCOGS + OtherIncomeExpense
        setGLAccountNodeValue(gridData, "id", "ProfitOrLoss", "amount" + column.ToString, ProfitOrLoss, False)


        Dim avgHourlyRate As Double
        avgHourlyRate = 0

        ' For example, labor of 9,000 over 120 client hours gives a rate of 75. With zero hours
        ' the rate stays 0.
        If totalClientHours <> 0 Then
            avgHourlyRate = salaries / totalClientHours

        End If
        setGLAccountNodeValue(gridData, "id", "TotalHours", "amount" + column.ToString, totalClientHours, False)
        setGLAccountNodeValue(gridData, "id", "AverageHourlyRate", "amount" + column.ToString, avgHourlyRate, False)
        ' Every percentage in this column is relative to this column's revenue.
        setGLAccountPercentages(gridData, revenue, column)

        ' Summary of the allocation inputs. temp holds only the basis total of the chosen
        ' allocation, so the three total entries carry that one value, and the three percent
        ' entries all carry the factor. Both are 0 for the VALLELOR and none bases.
        Dim detail As New ASObject
        detail("OverheadAllocation") = insideCostAllocation
        detail("Overhead50") = OverrideBlank(result("TotalOverhead50" + sColNumber), 0, "", 2)
        detail("Overhead51") = OverrideBlank(result("TotalOverhead51" + sColNumber), 0, "", 2)
        detail("Overhead52") = OverrideBlank(result("TotalOverhead52" + sColNumber), 0, "", 2)
        detail("TotalHours") = temp
        detail("TotalLaborCost") = temp
        detail("TotalInvoice") = temp
        detail("LaborHours") = totalClientHours
        detail("InsideLaborCost") = salaries
        detail("Revenue") = totalInvoiceAmount
        detail("HoursPercent") = allocateFactor
        detail("LaborCostPercent") = allocateFactor
        detail("InvoicePercent") = allocateFactor
        detail("InsideExpenseCost") = expense
        detail("TotalLaborCostForAllocation") = OverrideBlank(result("TotalLaborCostForAllocation" + sColNumber), 0, "", 2)
        detail("TotalInsideCostForAllocation") = OverrideBlank(result("TotalInsideCostForAllocation" + sColNumber), 0, "", 2)

        ' With several columns, column 1 starts a new array and each later column copies it and
        ' appends its detail, so columns must be processed in ascending order. A single column
        ' stores its detail object directly.
        If numColumns > 1 Then
            Dim overheadAllocArray As Array
            Dim details As ArrayList
            If column > 1 Then
                overheadAllocArray = data("OverheadAllocation")
                details = New ArrayList(overheadAllocArray)
            Else
                details = New ArrayList
            End If
            details.Add(detail)
            data("OverheadAllocation") = details.ToArray
        Else
            data.Add("OverheadAllocation", detail)

        End If

    End Sub
    ''' <summary>
    ''' Walks the top-level rows other than ProfitOrLoss and, for rows flagged removeIfZero, checks
    ''' whether every column amount is zero. It then computes differences only for comparative or
    ''' budget runs, passing the run mode to calcDiff as its range.
    ''' </summary>
    Private Sub finishDisplay(ByVal PandL As Array, ByVal numColumns As Integer, ByVal runMode As Integer)
        Dim nodeIndex As Integer = 0
        Dim foundBlank As Boolean
        Dim removeLine As Boolean = False

        While nodeIndex < PandL.Length
            removeLine = False
            If PandL(nodeIndex).id <> "ProfitOrLoss" Then
                If OverrideBlank(PandL(nodeIndex)("removeIfZero"), False, "") Then
                    foundBlank = True


                    For iColumn As Integer = 1 To numColumns
                        ' Any non-zero column clears foundBlank and stops the check for that row.
                        If PandL(nodeIndex)("amount" + iColumn.ToString) <> 0 Then
                            foundBlank = False
                            Exit For
                        End If
                    Next
                End If
            End If
            If removeLine Then
                nodeIndex = 0
            Else
                nodeIndex += 1
            End If
        End While
        ' runMode doubles as calcDiff's range: 2 gives later minus earlier, and 4 gives column 1
        ' minus column 2.
        If runMode = MODE_COMPARATIVE Or runMode = MODE_BUDGET Then
            For iNode As Integer = 0 To PandL.Length - 1
                calcDiff(PandL(iNode), runMode)

            Next
        End If

    End Sub
    ''' <summary>
    ''' Checks the node itself first, then searches its children through the array overload,
    ''' returning the first match or Nothing.
    ''' </summary>
    Private Function getGLAccountNode(ByVal node As GLAccountNode, ByVal Entity As String, ByVal Value As Object) As GLAccountNode
        If node(Entity) = Value Then
            Return node
        End If
        If node.children.Length > 0 Then
            Dim retValue As GLAccountNode
            retValue = getGLAccountNode(node.children, Entity, Value)
            If retValue IsNot Nothing Then Return retValue
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Depth-first search in array order that returns the first match. When sumSubtotals is True
    ''' and the match is flagged parent, the match is also marked sumSubTotals. Returns Nothing when
    ''' no node matches.
    ''' </summary>
    Private Function getGLAccountNode(ByRef GLAccounts As Array, ByVal Entity As String, ByVal Value As Object, Optional ByVal sumSubtotals As Boolean = False) As GLAccountNode
        Dim retValue As GLAccountNode


        For Each node As GLAccountNode In GLAccounts
            If node(Entity) = Value Then
                If OverrideBlank(node("parent"), False, "") And sumSubtotals Then node("sumSubTotals") = sumSubtotals
                Return node
            End If
            If node.children.Length > 0 Then
                retValue = getGLAccountNode(node.children, Entity, Value, sumSubtotals)
                If retValue IsNot Nothing Then
                    If OverrideBlank(retValue("parent"), False, "") And sumSubtotals Then retValue("sumSubTotals") = sumSubtotals
                    Return retValue
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Multi-column tree fill. For each column from 1 to numColumns it merges the suffixed tables
    ''' and runs calcTotalLines before moving on, which keeps the OverheadAllocation array in column
    ''' order. finishDisplay runs once at the end, after every column exists.
    ''' </summary>
    Private Function getMultiColumnDataReturn(ByVal PandL As Array, ByVal numColumns As Integer, ByVal runMode As Integer, Optional ByVal includeBudget As Short = 0, Optional ByVal sumSubtotals As Boolean = False, Optional ByVal includeYTD As Short = 0) As Array
        Dim rslt As DataTable
        Dim account As GLAccountNode

        For iColumn As Integer = 1 To numColumns

            'Every time a server function is called, a dataset is returned.
            'Any part of the dataset can be used.
            'If it is a table, a dataTable is returned.
            rslt = response("data")("Revenue" + iColumn.ToString)
            If rslt IsNot Nothing Then
                If rslt.Rows.Count > 0 Then
                    account = getGLAccountNode(PandL, "id", "Revenue", sumSubtotals)
                    addDataToCategory(account, rslt, iColumn, includeBudget, sumSubtotals, includeYTD)
                End If
            End If

            rslt = response("data")("OutsideCosts" + iColumn.ToString)
            If rslt IsNot Nothing Then
                If rslt.Rows.Count > 0 Then
                    account = getGLAccountNode(PandL, "id", "DirectCOGS", sumSubtotals)
                    addDataToCategory(account, rslt, iColumn, includeBudget, sumSubtotals, includeYTD)
                End If
            End If

            rslt = response("data")("InsideCostsDirect" + iColumn.ToString)
            If rslt IsNot Nothing Then
                If rslt.Rows.Count > 0 Then
                    account = getGLAccountNode(PandL, "id", "DirectInsideCosts", sumSubtotals)
                    addDataToCategory(account, rslt, iColumn, includeBudget, sumSubtotals, includeYTD)
                End If
            End If

            rslt = response("data")("InsideLabor" + iColumn.ToString)
            If rslt IsNot Nothing Then
                If rslt.Rows.Count > 0 Then
                    account = getGLAccountNode(PandL, "id", "AllocatedInsideLabor", sumSubtotals)
                    addDataToCategory(account, rslt, iColumn, includeBudget, sumSubtotals, includeYTD)
                End If
            End If

            rslt = response("data")("InsideExpenses" + iColumn.ToString)
            If rslt IsNot Nothing Then
                If rslt.Rows.Count > 0 Then
                    account = getGLAccountNode(PandL, "id", "AllocatedInsideExpense", sumSubtotals)
                    addDataToCategory(account, rslt, iColumn, includeBudget, sumSubtotals, includeYTD)
                End If
            End If
            calcTotalLines(PandL, response, iColumn, numColumns, sumSubtotals)


        Next

        finishDisplay(PandL, numColumns, runMode)

        getMultiColumnDataReturn = PandL
    End Function


    ''' <summary>
    ''' Creates the project-type profit-and-loss tree, runs all queries through getDataForPlatinum,
    ''' and then fills the tree according to the promoted run mode. The promotion rule here must
    ''' match getDataForPlatinum, or the tree reads keys that were never fetched.
    ''' </summary>
    Private Function getPLTree(ByVal parms As ASObject) As GLProfitAndLoss
        Dim PLout As New GLProfitAndLoss(GLProfitAndLoss.ProfitAndLossType.PROJECT, companyKey, False, False, False)
        Dim dtPlatinumdata As DataTable

        Dim runMode As Integer = parms("RunMode")
        Dim includeBudget As Integer = OverrideBlank(parms("IncludeBudget"))
        Dim includeYTD As Integer = OverrideBlank(parms("IncludeYTD"))
        ' The field must be set here, before updateSubSumGLAccountNode reads it.
        sumSubTotals = OverrideBlank(parms("sumSubTotals"), False, "")

        dtPlatinumdata = getDataForPlatinum(parms)

        If runMode = MODE_SINGLE_RANGE And includeYTD = 1 Then
            runMode = MODE_COMPARATIVE
        ElseIf runMode = MODE_SINGLE_RANGE And includeBudget = 1 Then
            runMode = MODE_COMPARATIVE
        End If

        ' sumSub Totals flag added to update the amounts on parent summary from child total. Otherwise the parent summary amounts has to be calced out in the client side.

        If sumSubTotals Then updateSubSumGLAccountNode(PLout.GLAccounts)
        ' Single range fills column 1, comparative fills two columns with the budget and YTD
        ' options, and monthly fills twelve columns. Any other mode leaves the tree empty of
        ' amounts.
        Select Case runMode

            'Single Date Range structure, Departments remit 1 columns.

            Case MODE_SINGLE_RANGE
                Dim numColumns As Integer = 1
                ' numColumns is passed as the column argument, so single-range amounts are stored
                ' under amount1.
                getDataReturn(PLout.GLAccounts, numColumns, runMode, , sumSubTotals)

                'Comparative Date Range structure, Department remits 2 columns
            Case MODE_COMPARATIVE
                Dim numColumns As Integer = 2
                getMultiColumnDataReturn(PLout.GLAccounts, numColumns, runMode, includeBudget, sumSubTotals, includeYTD)
            'Annualy Date Range structure, Department remit 12 columns.
            Case MODE_MONTHLY
                Dim numColumns As Integer = 12
                ' Monthly runs pass no budget flag, so every month uses Amount.
                getMultiColumnDataReturn(PLout.GLAccounts, numColumns, runMode, , sumSubTotals)

        End Select


        getPLTree = PLout
    End Function
    ''' <summary>
    ''' Returns a node's total for one column. Non-total children are summed recursively, and a
    ''' child flagged total receives the running subtotal, which is also stored as the node's
    ''' categoryTotal. For example, children A 100, B 50 and a total row give the total row 150.
    ''' Parent nodes store and return the subtotal. A non-parent node with no total child returns
    ''' its own amount instead.
    ''' </summary>
    Private Function setGLAccountNodeTotals(ByRef node As GLAccountNode, ByVal Column As Integer, Optional ByVal sumSubtotals As Boolean = False) As Double
        Dim subtotal As Double = 0
        Dim temp As Double = 0
        Dim totalFound As Boolean = False
        Dim ln As Integer = 0


        If node.children.Length > 0 Then

            For Each account As GLAccountNode In node.children
                If account.Total Then
                    totalFound = True
                    account("amount" + Column.ToString) = subtotal
                    node("categoryTotal" + Column.ToString) = subtotal

                Else
                    temp = setGLAccountNodeTotals(account, Column, sumSubtotals)
                    ' hasAmounts is set only when some child total is non-zero.
                    If temp <> 0 Then node("hasAmounts") = True
                    subtotal += temp


                End If

            Next
        End If


        If node.Parent Then
            node("parentTotal" + Column.ToString) = subtotal
            If sumSubtotals Then node("sumSubTotals") = sumSubtotals
        Else
            If Not totalFound Then Return OverrideBlank(node("amount" + Column.ToString), 0, "", 2)
        End If

        Return subtotal


    End Function
    ''' <summary>
    ''' Sets one key on the first node whose Entity value matches. A missing node is skipped without
    ''' error.
    ''' </summary>
    Private Sub setGLAccountNodeValue(ByRef GLAccounts As Array, ByVal Entity As String, ByVal EntityKey As Object, ByVal ValueKey As String, ByVal Value As Object, Optional ByVal sumSubtotals As Boolean = False)
        Dim account As GLAccountNode
        account = getGLAccountNode(GLAccounts, Entity, EntityKey, sumSubtotals)
        If account IsNot Nothing Then

            account(ValueKey) = Value
        End If
    End Sub
    ''' <summary>
    ''' Flags only the top-level nodes marked parent, using the class field. It always returns
    ''' Nothing.
    ''' </summary>
    Private Function updateSubSumGLAccountNode(ByRef GLAccounts As Array) As GLAccountNode
        For Each node As GLAccountNode In GLAccounts
            If OverrideBlank(node("parent"), False, "") Then
                node("sumSubTotals") = sumSubTotals
            End If
        Next
        Return Nothing

    End Function
    ''' <summary>
    ''' Recursive. Category nodes use categoryTotal, parent nodes use parentTotal for both parentPct
    ''' and pct, and other nodes use their amount. Each is divided by revenue and multiplied by 100.
    ''' For example, 15,000 on revenue 100,000 gives 15.
    ''' </summary>
    Private Sub setGLAccountPercentages(ByRef GLAccounts As Array, ByVal Revenue As Double, ByVal Column As Integer)
        For Each Node As GLAccountNode In GLAccounts
            If Node.Category Then
                Node("categoryPct" + Column.ToString) = SafeDiv(OverrideBlank(Node("categoryTotal" + Column.ToString), 0, "", 2), Revenue) * 100
            ElseIf Node.Parent Then
                Node("parentPct" + Column.ToString) = SafeDiv(OverrideBlank(Node("parentTotal" + Column.ToString), 0, "", 2), Revenue) * 100
                Node("pct" + Column.ToString) = SafeDiv(OverrideBlank(Node("parentTotal" + Column.ToString), 0, "", 2), Revenue) * 100

            Else
                Node("pct" + Column.ToString) = SafeDiv(OverrideBlank(Node("amount" + Column.ToString), 0, "", 2), Revenue) * 100
            End If

            If Node.children.Length > 0 Then
                setGLAccountPercentages(Node.children, Revenue, Column)
            End If

        Next
    End Sub
End Class
End Namespace
