' Builds a client profitability report as a profit-and-loss tree and also serves the lists its
' options screen needs, all through ASObject requests and responses. getReport is the main path.
' It stores the allocation settings in fields, then getPLTree calls getReportTable, which runs the
' stored procedures for every date column (and getBudget for budget columns) and leaves DataTables
' and scalar totals in the shared response under names ending in the column number. getPLTree then
' creates a Framework.GLProfitAndLoss tree, fills it with addDataToCategory, completes each column
' with calcTotalLines, and computes differences in finishDisplay, after which getReport adds
' column definitions that match the run mode. Temp tables such as #GLCompanyKeys and #tTime are
' created and filled before the procedures are called, with AutoCloseConnection switched off so
' that work runs on one connection.
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports

    ''' <summary>
    ''' Every public method starts with initRequest and returns response at once when it fails, so
    ''' parms, companyKey, userKey and the data object d are only used after a successful
    ''' initRequest. Methods pass results to each other through base-class members rather than
    ''' return values: response holds result tables and scalar totals keyed by name plus column
    ''' suffix, data receives the tree and column definitions, and parms is the current request's
    ''' parameter set.
    ''' </summary>
    Public Class FinancialProfitByClientDetail
        Inherits Framework.StandardReportBase

        Private Const NULL_PROJECT_TYPE As Double = -999.99
        ''' <summary>
        ''' Set from parms("sumSubTotals") in getPLTree and copied onto top-level parent nodes by
        ''' updateSubSumGLAccountNode; the tree helpers receive the same value through their
        ''' sumSubtotals argument.
        ''' </summary>
        Private sumSubTotalsOption As Boolean

        '  Run Modes
        Private Const MODE_SINGLE_RANGE As Short = 1
        ''' <summary>
        ''' RunMode values decide how many data columns are fetched and how they are labelled: 1
        ''' gives one column, 2 gives two date ranges, 3 gives twelve date ranges, 4 gives actuals
        ''' in column 1 and budget in column 2, and 6 gives twelve actual columns followed by twelve
        ''' budget columns numbered 13 to 24.
        ''' </summary>
        Private Const MODE_COMPARATIVE As Short = 2
        Private Const MODE_MONTHLY_ACTUALS As Short = 3
        Private Const MODE_BUDGET As Short = 4
        Private Const MODE_MONTHLY_BUDGET_COMPARISON As Short = 6

        '  Allocate by Types
        Private Const ALLOCATE_VALLELOR As Short = 1
        ''' <summary>
        ''' Allocate values pick the ratio calcTotalLines uses as the client's share of overhead:
        ''' hours (2), labor cost (3) or billings (4). For 1 and 5 no ratio is computed, so the
        ''' share stays 0, and 5 also skips the inside-cost allocation. Values 2 to 4 also make
        ''' getColumnData build the #tTime table.
        ''' </summary>
        Private Const ALLOCATE_HOURS As Short = 2
        Private Const ALLOCATE_LABOR_COST As Short = 3
        Private Const ALLOCATE_TOTAL_BILL As Short = 4
        Private Const ALLOCATE_NONE As Short = 5

        ''' <summary>
        ''' Allocation mode of the current report. getReport sets it from parms("Allocate") and
        ''' calcTotalLines reads it, so it has to be set before getPLTree fills the tree.
        ''' getColumnData uses its own parameter of the same name instead.
        ''' </summary>
        Private allocate As Short
        ''' <summary>
        ''' When 1, the company's inside costs are taken off overhead 51 before the client's share
        ''' is applied; when 0, the client's own inside labor and expense are subtracted after.
        ''' getReport sets it, getColumnData uses it to decide on #tTime and extra totals, and
        ''' calcTotalLines uses it in the inside-cost allocation.
        ''' </summary>
        Private subtractCostsBeforeAllocation As Short
        Private runMode As Short

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Hands the whole request to a new FinancialCorporatePL and returns its response; none of
        ''' this class's own report-building methods take part on this path.
        ''' </summary>
        Public Overrides Function run(ByVal request As ASObject) As ASObject
            Dim pll As New FinancialCorporatePL
            Return pll.run(request)
        End Function


        ''' <summary>
        ''' Returns the owner company's billable clients as a table named "table", ordered by
        ''' customer ID and then name. For a user restricted to GL companies, only clients linked
        ''' through tGLCompanyAccess to a GL company in the user's tUserGLCompanyAccess rows are
        ''' listed, and DISTINCT removes the repeats that appear when a client is linked to several
        ''' such GL companies.
        ''' </summary>
        Public Function getClients(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim sql As String

            If f.restrictToGLCompany(userKey) Then
                sql = "SELECT distinct c.CompanyKey, c.CompanyName, c.CustomerID as ClientID " _
                    & " FROM tCompany c (nolock)" _
                    & " INNER JOIN tGLCompanyAccess glca (nolock) on c.CompanyKey = glca.EntityKey AND glca.Entity = 'tCompany' " _
                    & " INNER JOIN tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey" _
                    & " WHERE c.OwnerCompanyKey = " & companyKey _
                    & " AND c.BillableClient = 1" _
                    & " AND uglca.UserKey = " & userKey
            Else
                ' Both query forms alias tCompany as c, and the ActiveOnly and AccountManagerKey
                ' filters added below depend on that alias.
                sql = "SELECT CompanyKey, CompanyName, CustomerID as ClientID " _
                    & " FROM tCompany c (nolock)" _
                    & " WHERE OwnerCompanyKey = " & companyKey _
                    & " AND BillableClient = 1"
            End If


            ' Filters are appended to whichever WHERE clause was built above, so they have to come
            ' before the ORDER BY that is added last.
            If u.OverrideBlank(parms("ActiveOnly")) Then
                sql &= " AND c.Active = 1"
            End If

            ' A missing or blank account manager becomes 0, which adds no filter; only a positive
            ' key narrows the list to that manager's clients.
            Dim AccountManagerKey As Long = u.OverrideBlank(parms("AccountManagerKey"), 0, "")
            If AccountManagerKey > 0 Then
                sql &= " AND c.AccountManagerKey = " & AccountManagerKey
            End If

            sql &= " ORDER BY c.CustomerID, c.CompanyName"
            ' The whole result is added as one table; the client-side list reads it under the name
            ' "table".
            addTable(d.ExecuteDataTable(CommandType.Text, sql), "table", "")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns the two lists the report options need: profit-and-loss accounts from
        ''' sptGLAccountGetPLList as "tGLAccount", and active budgets from sptGLBudgetGetList as
        ''' "tGLBudget". Each table is added only when d.Populated is true after its call, so either
        ''' can be absent from the response.
        ''' </summary>
        Public Function getGLAccounts(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response

            ' Parameters are cleared before every procedure so none from the previous call are
            ' carried into the next.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            dt = d.ExecuteDataTable("sptGLAccountGetPLList")
            If d.Populated Then addTable(dt, "tGLAccount", "")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ActiveOnly", 1, 0, 0)
            ' @ActiveOnly = 1 limits the budget list to active budgets.
            dt = d.ExecuteDataTable("sptGLBudgetGetList")
            If d.Populated Then addTable(dt, "tGLBudget", "")

            ' Unlike the other entry points this one ends with setEndTime and returns response
            ' directly instead of calling setResponse.
            setEndTime()

            Return response
        End Function

        ''' <summary>
        ''' Fetches one date range without building a tree. The column argument is an empty string,
        ''' so results land under unsuffixed names such as "Revenue" and "ClientHours", the same
        ''' names getDataReturn reads for a single-range report.
        ''' </summary>
        Public Function getData(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response

            getColumnData(u.OverrideBlank(parms("GLCompanyKeys"), ""), u.OverrideBlank(parms("ClientKey"), 0, ""),
                            u.OverrideBlank(parms("StartDate")), u.OverrideBlank(parms("EndDate")),
                            u.OverrideBlank(parms("Allocate"), 0, ""), u.OverrideBlank(parms("Detail"), 0, ""), u.OverrideBlank(parms("IncludeChildren"), False, ""), "")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Fetches several date ranges in one request: StartDateList and EndDateList are
        ''' comma-separated, and the nth pair becomes column n, stored under names ending in n such
        ''' as "Revenue1" and "Revenue2".
        ''' </summary>
        Public Function getMultiColumnData(ByVal request As ASObject) As ASObject
            'for when multiple date ranges are needed
            If Not initRequest(request, True, False) Then Return response

            Dim GLCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")
            Dim GLCompanyNames As String = u.OverrideBlank(parms("GLCompanyNames"), "")
            Dim ClientKey As Long = u.OverrideBlank(parms("ClientKey"), 0, "")
            Dim allocateBy As Short = u.OverrideBlank(parms("Allocate"), 0, "")
            Dim Detail As Short = u.OverrideBlank(parms("Detail"), 0, "")
            Dim StartDates As String = u.OverrideBlank(parms("StartDateList"))
            Dim EndDates As String = u.OverrideBlank(parms("EndDateList"))
            Dim IncludeChildren As Boolean = u.OverrideBlank(parms("IncludeChildren"), False, "")

            ' The two lists are paired by position, so EndDateList needs at least as many entries
            ' as StartDateList, and surplus end dates are ignored. Split keeps empty entries, so
            ' "a,,b" gives three ranges with an empty middle one.
            Dim startList() As String = StartDates.Split(",")
            Dim endList() As String = EndDates.Split(",")

            getMultiColumnData(GLCompanyKeys, ClientKey, startList, endList, allocateBy, Detail, IncludeChildren)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Fetches budget figures for one month; when Month is blank, -1 is passed on to the
        ''' procedures. Results are stored under unsuffixed names, the same as getData.
        ''' </summary>
        Public Function getBudget(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response

            getBudget(
                u.OverrideBlank(parms("GLCompanyKeys"), ""),
                u.OverrideBlank(parms("GLBudgetKey"), 0, ""),
                u.OverrideBlank(parms("ClientKey"), 0, ""),
                CShort(u.OverrideBlank(parms("Month"), -1, "")),
                u.OverrideBlank(parms("IncludeChildren"), False, ""), "")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Calls getColumnData once per start date, numbering columns from 1 so each pass writes
        ''' its own suffixed tables and totals into response. The numbering must match the loop in
        ''' getMultiColumnDataReturn, which reads the results back by the same suffix.
        ''' </summary>
        Private Sub getMultiColumnData(ByVal GLCompanyKeys As String, ByVal clientKey As Long,
                                        ByVal startDates() As String, ByVal endDates() As String, ByVal allocate As Short,
                                        ByVal detail As Short, ByVal includeChildren As Boolean)
            Dim i As Integer
            Dim thisStartDate As String
            Dim thisEndDate As String

            ' With two ranges, i = 0 writes "Revenue1", "ClientHours1" and so on, and i = 1 writes
            ' the names ending in 2. The loop count comes from startDates alone.
            For i = 0 To startDates.Length - 1
                thisStartDate = startDates(i)
                thisEndDate = endDates(i)
                getColumnData(GLCompanyKeys, clientKey, thisStartDate, thisEndDate, allocate, detail, includeChildren, (i + 1).ToString)
            Next

        End Sub

        ''' <summary>
        ''' Runs every query for one date range and stores the results in response under names
        ''' ending in column. Result tables (Revenue, OutsideCosts, InsideCostsDirect, InsideLabor,
        ''' InsideExpenses) go through addTable, and scalar outputs such as OtherIncomeDirect,
        ''' ClientHours, InvoiceAmount and the TotalOverhead values are written into response
        ''' directly, with 0 in place of a NULL output.
        ''' </summary>
        Private Sub getColumnData(ByVal GLCompanyKeys As String, ByVal clientKey As Long,
                                        ByVal startDate As String, ByVal endDate As String, ByVal allocate As Short,
                                        ByVal detail As Short, ByVal includeChildren As Boolean, Optional ByVal column As String = "")
            Dim sql As String
            ' AutoCloseConnection stays off until the end of the method, so the temp tables
            ' created below are on the same session as the stored procedure calls that follow. It
            ' is set back to True after the last query.
            d.AutoCloseConnection = False

            ' Read once here so the #tTime filter below can use it without another call.
            Dim restrictToGLCompany As Boolean = Me.restrictToGLCompany()

            d.RemoveParameters(False)
            ' The table is created on first use and emptied on later calls, so each column of a
            ' multi-range report starts with an empty key list instead of adding keys to the
            ' previous range's list.
            sql = "IF object_id('tempdb..#GLCompanyKeys') IS NULL"
            sql &= "  CREATE TABLE #GLCompanyKeys"
            sql &= "   (GLCompanyKey int NULL)"
            sql &= " ELSE"
            sql &= "  TRUNCATE TABLE #GLCompanyKeys"

            d.ExecNonQuery(CommandType.Text, sql.ToString(), True)

            ' Each comma-separated key becomes one row. The value is converted to Long before it
            ' is placed in the INSERT text, and any key below 0 is skipped.
            If GLCompanyKeys <> "" Then
                Dim list() As String = GLCompanyKeys.Split(",")
                Dim GLCompanyKey As Long

                For i = 0 To list.Length - 1
                    GLCompanyKey = u.OverrideBlank(list(i), 0, "")
                    If GLCompanyKey >= 0 Then
                        d.RemoveParameters(False)

                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & GLCompanyKey.ToString & ")", True)
                    End If
                Next
            End If

            ' #tTime is only needed when the share depends on hours, labor cost or billings, or
            ' when costs are subtracted before allocation; in the other modes it is not built.
            If allocate = ALLOCATE_HOURS Or allocate = ALLOCATE_LABOR_COST Or allocate = ALLOCATE_TOTAL_BILL Or subtractCostsBeforeAllocation = 1 Then
                '  Temp table for time
                Try
                    ' CREATE fails when #tTime already exists from an earlier column on the same
                    ' session. The empty Catch lets execution carry on to the TRUNCATE, which
                    ' empties the table in either case.
                    sql = "CREATE TABLE #tTime"
                    sql &= " (ClientKey int null,"
                    sql &= " ServiceKey int null,"
                    sql &= " ActualHours decimal(24,4) null,"
                    sql &= " Cost money null)"

                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, sql.ToString(), True)
                Catch ex As System.Exception
                End Try

                sql = "TRUNCATE TABLE #tTime"
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql.ToString(), True)

                ' Aggregates approved time (ts.Status = 4) per client and service for the whole
                ' company, not just the selected client. Hours are summed, and cost is the sum of
                ' hours times HCostRate rounded to 2 places per row: rows of 3.5 h and 2 h at a
                ' rate of 41.333 give 5.5 h and 144.67 + 82.67 = 227.34. Both date bounds are
                ' inclusive.
                sql = "INSERT	#tTime"
                sql &= " SELECT	p.ClientKey, t.ServiceKey,"
                sql &= " ISNULL(SUM(ISNULL(t.ActualHours, 0)), 0),"
                sql &= " ISNULL(SUM(ROUND(ISNULL(ActualHours, 0) * ISNULL(HCostRate, 0), 2)), 0)"
                sql &= " FROM	tTime t (nolock) "
                sql &= " INNER JOIN tTimeSheet ts (nolock) ON t.TimeSheetKey = ts.TimeSheetKey"
                sql &= " INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey"
                sql &= " INNER JOIN tCompany c (nolock) ON p.ClientKey = c.CompanyKey"
                sql &= " WHERE	ts.CompanyKey = " & companyKey
                sql &= " AND		t.WorkDate >= '" & u.SQLEscape(startDate) & "' AND t.WorkDate <= '" & u.SQLEscape(endDate) & "'"
                sql &= " AND		ts.Status = 4"   'approved
                ' Overhead clients and opportunity projects are left out; a NULL flag counts as 0,
                ' so rows without the flag stay in.
                sql &= " AND		ISNULL(c.Overhead, 0) = 0"
                sql &= " AND	    ISNULL(p.Opportunity, 0) = 0"

                ' With explicit GL companies, the project's GL company, with NULL read as 0, must
                ' appear in #GLCompanyKeys. Without them, a restricted user only sees GL companies
                ' in that user's tUserGLCompanyAccess rows, and an unrestricted user gets no GL
                ' company filter.
                If GLCompanyKeys <> "" Then
                    sql &= " AND ISNULL(p.GLCompanyKey, 0) in (select GLCompanyKey from #GLCompanyKeys)"
                Else
                    If restrictToGLCompany Then
                        sql &= " AND ISNULL(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")"
                    End If
                End If
                sql &= " GROUP BY p.ClientKey, t.ServiceKey"

                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql.ToString(), True)
            End If

            ' The detail procedures below share the client, range, user and IncludeChildren
            ' parameters. Each result table is stored only when d.Populated is true, so a column
            ' can lack some tables, and the tree-filling methods skip any that are Nothing or
            ' empty.
            d.RemoveParameters(False)
            d.AddParameter("@ClientKey", clientKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@Detail", detail, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", includeChildren, 0, 0)
            dt = d.ExecuteDataTable("spRptProfitByClientDetailRevenue")
            If d.Populated Then addTable(dt, "Revenue" & column, "")

            d.RemoveParameters(False)
            d.AddParameter("@ClientKey", clientKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@Detail", detail, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", includeChildren, 0, 0)
            dt = d.ExecuteDataTable("spRptProfitByClientDetailOutsideCosts")
            If d.Populated Then addTable(dt, "OutsideCosts" & column, "")

            d.RemoveParameters(False)
            d.AddParameter("@ClientKey", clientKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@Detail", detail, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", includeChildren, 0, 0)
            dt = d.ExecuteDataTable("spRptProfitByClientDetailInsideCostsDirect")
            If d.Populated Then addTable(dt, "InsideCostsDirect" & column, "")

            ' InsideLabor also receives the company and the allocation mode, while the three
            ' procedures before it receive @Detail instead.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ClientKey", clientKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@AllocateBy", allocate, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", includeChildren, 0, 0)
            dt = d.ExecuteDataTable("spRptProfitByClientDetailInsideLabor")
            If d.Populated Then addTable(dt, "InsideLabor" & column, "")

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ClientKey", clientKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", includeChildren, 0, 0)
            dt = d.ExecuteDataTable("spRptProfitByClientDetailInsideExpenses")
            If d.Populated Then addTable(dt, "InsideExpenses" & column, "")


            d.RemoveParameters(False)
            d.AddParameter("@ClientKey", clientKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", includeChildren, 0, 0)
            ' Output parameters: their values are read back with GetParameterValue after
            ' ExecNonQuery, and a NULL value becomes 0.0 through OverrideNull.
            d.AddParameter("@OtherIncomeDirect", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@OtherCostsDirect", SqlDbType.Money, ParameterDirection.Output)
            d.ExecNonQuery("spRptProfitByClientDetailOtherIncomeExpense")
            response("OtherIncomeDirect" & column) = u.OverrideNull(d.GetParameterValue("@OtherIncomeDirect"), 0.0, 2)
            response("OtherCostsDirect" & column) = u.OverrideNull(d.GetParameterValue("@OtherCostsDirect"), 0.0, 2)

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ClientKey", clientKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@AllocateBy", allocate, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", includeChildren, 0, 0)
            ' Decimal output with precision 24 and scale 4, the same as #tTime.ActualHours. Its
            ' value becomes ClientHours, which calcTotalLines uses as the client's hours, both as
            ' the numerator of the hours share and as the amount on the TotalHours line.
            d.AddParameter("@ClientHours", SqlDbType.Decimal, ParameterDirection.Output, 16, 0, 24, 4)
            d.ExecNonQuery("spRptProfitByClientDetailTotalLabor")
            response("ClientHours" & column) = u.OverrideNull(d.GetParameterValue("@ClientHours"), 0.0, 2)

            d.RemoveParameters(False)
            d.AddParameter("@ClientKey", clientKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            ' InvoiceAmount is the numerator calcTotalLines uses when allocating by total
            ' billings, and it is also reported as Revenue in the overhead summary.
            d.AddParameter("@InvoiceAmount", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@IncludeChildren", includeChildren, 0, 0)
            d.ExecNonQuery("spRptProfitByClientDetailInvoiceAmount")
            response("InvoiceAmount" & column) = u.OverrideNull(d.GetParameterValue("@InvoiceAmount"), 0.0, 2)

            d.RemoveParameters(False)
            ' #OfficeKeys and #ClassKeys are only created when absent so they exist when
            ' spRptProfitCalcOverheadAllocation runs; this method inserts no rows into them.
            sql = "IF object_id('tempdb..#OfficeKeys') IS NULL"
            sql &= "  CREATE TABLE #OfficeKeys"
            sql &= "   (OfficeKey int NULL)"
            d.ExecNonQuery(CommandType.Text, sql.ToString(), True)

            sql = "IF object_id('tempdb..#ClassKeys') IS NULL"
            sql &= "  CREATE TABLE #ClassKeys"
            sql &= "   (ClassKey int NULL)"
            d.ExecNonQuery(CommandType.Text, sql.ToString(), True)

            ' No client key is passed here, so these outputs are company totals for the range:
            ' overhead amounts 50, 51 and 52, VALLELOR, hours, labor cost, billings and
            ' TotalOridnaryIncome. calcTotalLines divides the client's figure by TotalHours,
            ' TotalLaborCost or TotalBillings to get the share and multiplies overhead 50, 51 and
            ' 52 by it.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@StartDate", startDate, 0, 0)
            d.AddParameter("@EndDate", endDate, 0, 0)
            d.AddParameter("@AllocateBy", allocate, 0, 0)
            d.AddParameter("@TotalOverhead50", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalOverhead51", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalOverhead52", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalVALLELOR", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalHours", SqlDbType.Decimal, ParameterDirection.Output, 16, 0, 24, 4)
            d.AddParameter("@TotalLaborCost", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalBillings", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@TotalOridnaryIncome", SqlDbType.Money, ParameterDirection.Output)
            d.ExecNonQuery("spRptProfitCalcOverheadAllocation")
            response("TotalOverhead50" & column) = u.OverrideNull(d.GetParameterValue("@TotalOverhead50"), 0.0, 2)
            response("TotalOverhead51" & column) = u.OverrideNull(d.GetParameterValue("@TotalOverhead51"), 0.0, 2)
            response("TotalOverhead52" & column) = u.OverrideNull(d.GetParameterValue("@TotalOverhead52"), 0.0, 2)
            response("TotalVALLELOR" & column) = u.OverrideNull(d.GetParameterValue("@TotalVALLELOR"), 0.0, 2)
            response("TotalHours" & column) = u.OverrideNull(d.GetParameterValue("@TotalHours"), 0.0, 2)
            response("TotalLaborCost" & column) = u.OverrideNull(d.GetParameterValue("@TotalLaborCost"), 0.0, 2)
            response("TotalBillings" & column) = u.OverrideNull(d.GetParameterValue("@TotalBillings"), 0.0, 2)
            response("TotalOridnaryIncome" & column) = u.OverrideNull(d.GetParameterValue("@TotalOridnaryIncome"), 0.0, 2)

            ' With subtraction on, the company's inside costs for the range are stored so
            ' calcTotalLines can take them and the labor cost off overhead 51 before applying the
            ' share. With it off, both values are 0, so that subtraction changes nothing.
            If subtractCostsBeforeAllocation = 1 Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@StartDate", startDate, 0, 0)
                d.AddParameter("@EndDate", endDate, 0, 0)
                d.AddParameter("@TotalInsideCosts", SqlDbType.Money, ParameterDirection.Output)
                d.ExecNonQuery("spRptProfitByClientInsideExpenseCosts")
                response("TotalInsideCostForAllocation" & column) = u.OverrideNull(d.GetParameterValue("@TotalInsideCosts"), 0.0, 2)
                ' Copies the TotalLaborCost value written just above, so this step has to stay
                ' after the overhead procedure call.
                response("TotalLaborCostForAllocation" & column) = u.OverrideBlank(response("TotalLaborCost" & column), 0.0, "", 2)
            Else
                response("TotalInsideCostForAllocation" & column) = 0
                response("TotalLaborCostForAllocation" & column) = 0
            End If

            d.AutoCloseConnection = True

        End Sub

        Private Sub getBudget(ByVal GLCompanyKeys As String, ByVal GLBudgetKey As Long, ByVal ClientKey As Long,
                                        ByVal Month As Integer, ByVal IncludeChildren As Boolean, Optional ByVal Column As String = "")
            d.AutoCloseConnection = False

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)

            ' Keys are loaded the same way as in getColumnData: one INSERT per key after
            ' conversion to Long, with negative keys skipped.
            If GLCompanyKeys <> "" Then
                Dim list() As String = GLCompanyKeys.Split(",")
                Dim GLCompanyKey As Long

                For i = 0 To list.Length - 1
                    GLCompanyKey = u.OverrideBlank(list(i), 0, "")
                    If GLCompanyKey >= 0 Then
                        d.RemoveParameters(False)

                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & GLCompanyKey.ToString & ")", True)
                    End If
                Next
            End If

            d.RemoveParameters(False)
            d.AddParameter("@GLBudgetKey", GLBudgetKey, 0, 0)
            d.AddParameter("@ClientKey", ClientKey, 0, 0)
            d.AddParameter("@Month", Month, 0, 0)
            d.AddParameter("@AccountType", 40, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", IncludeChildren, 0, 0)
            dt = d.ExecuteDataTable("spRptProfitByClientDetailBudgetRevenue")
            If d.Populated Then addTable(dt, "Revenue" & Column, "")

            d.RemoveParameters(False)
            d.AddParameter("@GLBudgetKey", GLBudgetKey, 0, 0)
            d.AddParameter("@ClientKey", ClientKey, 0, 0)
            d.AddParameter("@Month", Month, 0, 0)
            d.AddParameter("@AccountType", 50, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", IncludeChildren, 0, 0)
            dt = d.ExecuteDataTable("spRptProfitByClientDetailBudgetOutsideCosts")
            If d.Populated Then addTable(dt, "OutsideCosts" & Column, "")

            d.RemoveParameters(False)
            d.AddParameter("@GLBudgetKey", GLBudgetKey, 0, 0)
            d.AddParameter("@ClientKey", ClientKey, 0, 0)
            d.AddParameter("@Month", Month, 0, 0)
            d.AddParameter("@AccountType", 51, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", IncludeChildren, 0, 0)
            ' The outside-costs procedure is reused with account type 51, and its rows are stored
            ' as InsideCostsDirect so they line up with the actual inside direct costs in the
            ' other columns.
            dt = d.ExecuteDataTable("spRptProfitByClientDetailBudgetOutsideCosts")
            If d.Populated Then addTable(dt, "InsideCostsDirect" & Column, "")

            d.RemoveParameters(False)
            d.AddParameter("@GLBudgetKey", GLBudgetKey, 0, 0)
            d.AddParameter("@ClientKey", ClientKey, 0, 0)
            d.AddParameter("@Month", Month, 0, 0)
            d.AddParameter("@AccountType", 41, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", IncludeChildren, 0, 0)
            ' Called as a non-query for its single @RollupValue output, which becomes
            ' OtherIncomeDirect for this column; result rows are not kept.
            d.AddParameter("@RollupValue", SqlDbType.Money, ParameterDirection.Output)
            d.ExecNonQuery("spRptProfitByClientDetailBudgetRevenue")
            response("OtherIncomeDirect" & Column) = u.OverrideNull(d.GetParameterValue("@RollupValue"), 0.0, 2)

            d.RemoveParameters(False)
            d.AddParameter("@GLBudgetKey", GLBudgetKey, 0, 0)
            d.AddParameter("@ClientKey", ClientKey, 0, 0)
            d.AddParameter("@Month", Month, 0, 0)
            d.AddParameter("@AccountType", 52, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@IncludeChildren", IncludeChildren, 0, 0)
            d.AddParameter("@RollupValue", SqlDbType.Money, ParameterDirection.Output)
            ' Same pattern with account type 52: only the rolled-up value is kept, as
            ' OtherCostsDirect.
            d.ExecNonQuery("spRptProfitByClientDetailBudgetOutsideCosts")
            response("OtherCostsDirect" & Column) = u.OverrideNull(d.GetParameterValue("@RollupValue"), 0.0, 2)

            d.AutoCloseConnection = True

        End Sub

        ''' <summary>
        ''' Returns the rows behind one clicked report cell as "DrillDownDetail". The GL company,
        ''' class and office filters arrive as comma-separated strings inside parms("options") and
        ''' are loaded into #GLCompanyKeys, #ClassKeys and #OfficeKeys, which have to exist and be
        ''' filled before spRptProfitabilityDrillDown runs on the same connection.
        ''' </summary>
        Public Function loadPandLDrillDown(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim options As ASObject = CType(parms("options"), ASObject)
            Dim GLCompanyKeys As String = u.OverrideBlank(options("GLCompanyKey"), "")
            Dim OfficeKeys As String = u.OverrideBlank(options("OfficeKey"), "")
            Dim ClassKeys As String = u.OverrideBlank(options("ClassKey"), "")

            d.AutoCloseConnection = False

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)

            If GLCompanyKeys <> "" Then
                Dim list() As String = GLCompanyKeys.Split(",")
                Dim GLCompanyKey As Long

                ' The same loading rule applies to all three lists: each entry is converted to
                ' Long, negatives are skipped, and each accepted key is one INSERT.
                For i = 0 To list.Length - 1
                    GLCompanyKey = u.OverrideBlank(list(i), 0, "")
                    If GLCompanyKey >= 0 Then
                        d.RemoveParameters(False)

                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & GLCompanyKey.ToString & ")", True)
                    End If
                Next
            End If

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)

            If ClassKeys <> "" Then
                Dim list() As String = ClassKeys.Split(",")
                Dim ClassKey As Long

                For i = 0 To list.Length - 1
                    ClassKey = u.OverrideBlank(list(i), 0, "")
                    If ClassKey >= 0 Then
                        d.RemoveParameters(False)

                        d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & ClassKey.ToString & ")", True)
                    End If
                Next
            End If

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)

            If OfficeKeys <> "" Then
                Dim list() As String = OfficeKeys.Split(",")
                Dim OfficeKey As Long

                For i = 0 To list.Length - 1
                    OfficeKey = u.OverrideBlank(list(i), 0, "")
                    If OfficeKey >= 0 Then
                        d.RemoveParameters(False)

                        d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & OfficeKey.ToString & ")", True)
                    End If
                Next
            End If

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            ' Project, client and IncludeChildren values go through DBValue, while the dates, Mode
            ' and DataField are passed on as received in options.
            d.AddParameter("@ProjectKey", u.DBValue(options("ProjectKey")), 0, 0)
            d.AddParameter("@ClientKey", u.DBValue(options("ClientKey")), 0, 0)
            d.AddParameter("@StartDate", options("StartDate"), 0, 0)
            d.AddParameter("@EndDate", options("EndDate"), 0, 0)
            d.AddParameter("@Mode", options("Mode"), 0, 0)
            d.AddParameter("@DataField", options("DataField"), 0, 0)
            d.AddParameter("@IncludeChildren", u.DBValue(options("IncludeChildren")), 0, 0)
            ' options("DetailKey") is compared numerically with -999.99. When it matches, the key
            ' itself (or -1 if blank) is sent together with @NullProjectType (1 if blank);
            ' otherwise only the key is sent, through DBValue.
            If options("DetailKey") = NULL_PROJECT_TYPE Then
                d.AddParameter("@DetailKey", u.OverrideBlank(options("DetailKey"), -1, ""), 0, 0)
                d.AddParameter("@NullProjectType", u.OverrideBlank(options("NullProjectType"), 1, ""), 0, 0)
            Else
                d.AddParameter("@DetailKey", u.DBValue(options("DetailKey")), 0, 0)
            End If
            d.AddParameter("@UserKey", userKey, 0, 0)
            dt = d.ExecuteDataTable("spRptProfitabilityDrillDown")
            If d.Populated Then addTable(dt, "DrillDownDetail", "")

            d.AutoCloseConnection = True

            Return setResponse()
        End Function

        ''' <summary>
        ''' Main report entry point. The allocation settings go into fields first because
        ''' calcTotalLines reads them while getPLTree fills the tree. The tree's top-level nodes are
        ''' then placed in data as "PLTree" together with "numColumns" and the column definitions,
        ''' and each amount column's field name (amount1, amount2 and so on) matches the keys
        ''' written on the tree nodes.
        ''' </summary>
        Public Function getReport(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then Return response

            ' parms("Allocate") is read without a default, unlike the other settings, so the
            ' request has to supply it.
            allocate = parms("Allocate")
            subtractCostsBeforeAllocation = u.OverrideBlank(parms("SubtractCostsBeforeAllocation"), 0, "")

            ' parms is saved and reassigned after getPLTree, so the column setup below reads the
            ' same request parameters.
            Dim holdParms As ASObject = parms
            Dim cols As New ArrayList
            Dim colDef As Framework.ColumnDefinition
            'call the financial profit/loss data report as we don't care about roll-ups
            Dim PandL As Array = getPLTree(parms).GLAccounts

            ' i becomes the number of data columns reported as numColumns: 1, 2, 12, 2 or 12
            ' depending on the mode.
            Dim i As Integer = 1

            parms = holdParms
            ' The first grid column shows each node's label at position 1 with width 25; every
            ' later column is added by the run mode below.
            colDef = New Framework.ColumnDefinition("Account", "label", 1, 25, Framework.ColumnDefinition.GroupTotalOperation.NONE)
            cols.Add(colDef)

            ' Each amount column names the node field it shows (amountN), its grid position and
            ' the raw date range of its data, and is followed by a "%" column showing pctN from
            ' setGLAccountPercentages. Amount and percent columns use GroupTotalOperation.SUM,
            ' while diffPct uses NONE.
            Select Case parms("RunMode")
                Case MODE_SINGLE_RANGE
                    '    now for the date range
                    Dim startDate As String = u.FormatDate(Convert.ToDateTime(parms("StartDate")), culture, 0)
                    Dim endDate As String = u.FormatDate(Convert.ToDateTime(parms("EndDate")), culture, 0)
                    Dim colHeader As String = startDate & " - " & endDate
                    colDef = New Framework.ColumnDefinition(colHeader, "amount1", 2, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                    colDef.Width = 15
                    colDef.IsClickable = True
                    ' The raw request values are stored here, not the formatted header text.
                    colDef.StartDate = parms("StartDate")
                    colDef.EndDate = parms("EndDate")
                    cols.Add(colDef)

                    'add percent col
                    colDef = New Framework.ColumnDefinition("%", "pct1", 3, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                    cols.Add(colDef)
                    i = 1
                Case MODE_COMPARATIVE
                    Dim startDateList() As String = u.OverrideBlank(parms("StartDateList")).Split(",")
                    Dim endDateList() As String = u.OverrideBlank(parms("EndDateList")).Split(",")
                    Dim startDate As String
                    Dim endDate As String
                    Dim colHeader As String
                    ' Exactly two ranges are needed; any other count leaves only the Account
                    ' column. amount1 is the first range and amount2 the second, and the
                    ' Difference column shows diff from calcDiff, which in this mode is amount2
                    ' minus amount1.
                    If startDateList.Length = 2 Then
                        startDate = u.FormatDate(Convert.ToDateTime(startDateList(0)), culture, 0)
                        endDate = u.FormatDate(Convert.ToDateTime(endDateList(0)), culture, 0)
                        colHeader = startDate & " - " & endDate
                        colDef = New Framework.ColumnDefinition(colHeader, "amount1", 2, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 1
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(0)
                        colDef.EndDate = endDateList(0)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct1", 3, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        startDate = u.FormatDate(Convert.ToDateTime(startDateList(1)), culture, 0)
                        endDate = u.FormatDate(Convert.ToDateTime(endDateList(1)), culture, 0)
                        colHeader = startDate & " - " & endDate
                        colDef = New Framework.ColumnDefinition(colHeader, "amount2", 4, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 2
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(1)
                        colDef.EndDate = endDateList(1)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct2", 5, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colDef = New Framework.ColumnDefinition("Difference", "diff", 6, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colDef = New Framework.ColumnDefinition("%", "diffPct", 7, "n2", Framework.ColumnDefinition.GroupTotalOperation.NONE)
                        cols.Add(colDef)
                    End If
                    i = 2
                Case MODE_MONTHLY_ACTUALS
                    '  Monthly Actuals Comparison
                    Dim startDateList() As String = u.OverrideBlank(parms("StartDateList")).Split(",")
                    Dim endDateList() As String = u.OverrideBlank(parms("EndDateList")).Split(",")
                    Dim colHeader As String

                    ' Exactly twelve ranges are needed. Month n gets amountN and pctN at grid
                    ' positions 2n and 2n + 1, so month 3 uses positions 6 and 7 and month 12 uses
                    ' 24 and 25.
                    If startDateList.Length = 12 Then
                        colHeader = getColHeaderString(startDateList(0), endDateList(0))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount1", 2, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 1
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(0)
                        colDef.EndDate = endDateList(0)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct1", 3, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(1), endDateList(1))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount2", 4, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 2
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(1)
                        colDef.EndDate = endDateList(1)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct2", 5, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(2), endDateList(2))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount3", 6, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 3
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(2)
                        colDef.EndDate = endDateList(2)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct3", 7, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(3), endDateList(3))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount4", 8, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 4
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(3)
                        colDef.EndDate = endDateList(3)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct4", 9, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(4), endDateList(4))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount5", 10, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 5
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(4)
                        colDef.EndDate = endDateList(4)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct5", 11, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(5), endDateList(5))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount6", 12, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 6
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(5)
                        colDef.EndDate = endDateList(5)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct6", 13, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(6), endDateList(6))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount7", 14, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 7
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(6)
                        colDef.EndDate = endDateList(6)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct7", 15, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(7), endDateList(7))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount8", 16, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 8
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(7)
                        colDef.EndDate = endDateList(7)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct8", 17, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(8), endDateList(8))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount9", 18, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 9
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(8)
                        colDef.EndDate = endDateList(8)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct9", 19, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(9), endDateList(9))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount10", 20, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 10
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(9)
                        colDef.EndDate = endDateList(9)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct10", 21, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(10), endDateList(10))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount11", 22, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 11
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(10)
                        colDef.EndDate = endDateList(10)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct11", 23, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)

                        colHeader = getColHeaderString(startDateList(11), endDateList(11))
                        colDef = New Framework.ColumnDefinition(colHeader, "amount12", 24, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 12
                        colDef.Width = 15
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(11)
                        colDef.EndDate = endDateList(11)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("%", "pct12", 25, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        cols.Add(colDef)
                    End If
                    i = 12
                ' Budget comparison: amount1 holds the actual range and amount2 the budget that
                ' getPLTree fetched into column 2. Only the actual column is clickable and carries
                ' dates. Here diff is amount1 minus amount2, actual minus budget.
                Case MODE_BUDGET
                    '  Budget Comparison
                    Dim startDate As String = u.FormatDate(Convert.ToDateTime(parms("StartDate")), culture, 0)
                    Dim endDate As String = u.FormatDate(Convert.ToDateTime(parms("EndDate")), culture, 0)
                    colDef = New Framework.ColumnDefinition("Actual", "amount1", 2, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                    colDef.DataColumnIndex = 1
                    colDef.Width = 15
                    colDef.IsClickable = True
                    colDef.StartDate = parms("StartDate")
                    colDef.EndDate = parms("EndDate")
                    cols.Add(colDef)
                    colDef = New Framework.ColumnDefinition("%", "pct1", 3, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                    cols.Add(colDef)
                    colDef = New Framework.ColumnDefinition("Budget", "amount2", 4, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                    colDef.DataColumnIndex = 2
                    colDef.Width = 15
                    cols.Add(colDef)
                    colDef = New Framework.ColumnDefinition("%", "pct2", 5, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                    cols.Add(colDef)

                    colDef = New Framework.ColumnDefinition("Difference", "diff", 6, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                    cols.Add(colDef)

                    colDef = New Framework.ColumnDefinition("%", "diffPct", 7, "n2", Framework.ColumnDefinition.GroupTotalOperation.NONE)
                    cols.Add(colDef)
                    i = 2
                ' Twelve ranges are needed. A Year Totals group comes first (totalAmt, totalBgt
                ' and totalDiff, computed in calcDiff), then for month n the actual amountN, the
                ' budget in amount(n + 12) and diffN at positions 3n + 2 to 3n + 4. Month 2 uses
                ' amount2, amount14 and diff2 at positions 8, 9 and 10.
                Case MODE_MONTHLY_BUDGET_COMPARISON
                    Dim startDateList() As String = u.OverrideBlank(parms("StartDateList")).Split(",")
                    Dim endDateList() As String = u.OverrideBlank(parms("EndDateList")).Split(",")
                    Dim startDate As String

                    If startDateList.Length = 12 Then
                        '  now for the year total
                        startDate = "Year Totals"
                        colDef = New Framework.ColumnDefinition("Actual", "totalAmt", 2, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "totalBgt", 3, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "totalDiff", 4, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(0), endDateList(0))
                        colDef = New Framework.ColumnDefinition("Actual", "amount1", 5, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 1
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(0)
                        colDef.EndDate = endDateList(0)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount13", 6, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff1", 7, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(1), endDateList(1))
                        colDef = New Framework.ColumnDefinition("Actual", "amount2", 8, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 2
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(1)
                        colDef.EndDate = endDateList(1)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount14", 9, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff2", 10, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(2), endDateList(2))
                        colDef = New Framework.ColumnDefinition("Actual", "amount3", 11, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 3
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(2)
                        colDef.EndDate = endDateList(2)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount15", 12, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff3", 13, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(3), endDateList(3))
                        colDef = New Framework.ColumnDefinition("Actual", "amount4", 14, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 4
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(3)
                        colDef.EndDate = endDateList(3)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount16", 15, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff4", 16, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(4), endDateList(4))
                        colDef = New Framework.ColumnDefinition("Actual", "amount5", 17, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 5
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(4)
                        colDef.EndDate = endDateList(4)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount17", 18, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff5", 19, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(5), endDateList(5))
                        colDef = New Framework.ColumnDefinition("Actual", "amount6", 20, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 6
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(5)
                        colDef.EndDate = endDateList(5)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount18", 21, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff6", 22, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(6), endDateList(6))
                        colDef = New Framework.ColumnDefinition("Actual", "amount7", 23, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 7
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(6)
                        colDef.EndDate = endDateList(6)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount19", 24, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff7", 25, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(7), endDateList(7))
                        colDef = New Framework.ColumnDefinition("Actual", "amount8", 26, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 8
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(7)
                        colDef.EndDate = endDateList(7)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount20", 27, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff8", 28, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(8), endDateList(8))
                        colDef = New Framework.ColumnDefinition("Actual", "amount9", 29, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 9
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(8)
                        colDef.EndDate = endDateList(8)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount21", 30, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff9", 31, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(9), endDateList(9))
                        colDef = New Framework.ColumnDefinition("Actual", "amount10", 32, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 10
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(9)
                        colDef.EndDate = endDateList(9)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount22", 33, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff10", 34, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(10), endDateList(10))
                        colDef = New Framework.ColumnDefinition("Actual", "amount11", 35, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 11
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(10)
                        colDef.EndDate = endDateList(10)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount23", 36, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff11", 37, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)

                        startDate = getColHeaderString(startDateList(11), endDateList(11))
                        colDef = New Framework.ColumnDefinition("Actual", "amount12", 38, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.DataColumnIndex = 12
                        colDef.GroupHeading = startDate
                        colDef.IsClickable = True
                        colDef.StartDate = startDateList(11)
                        colDef.EndDate = endDateList(11)
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Budget", "amount24", 39, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        colDef = New Framework.ColumnDefinition("Difference", "diff12", 40, "n2", Framework.ColumnDefinition.GroupTotalOperation.SUM)
                        colDef.GroupHeading = startDate
                        cols.Add(colDef)
                        ' Only this branch sets i here, so with a list of another length the
                        ' response reports numColumns 1.
                        i = 12
                    End If
            End Select

            ' PLTree holds the top-level account nodes with amounts, totals, percentages and
            ' differences already written by getPLTree.
            data.Add("PLTree", PandL)
            data.Add("numColumns", i)
            data.Add("columnDefinitions", cols)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Places one result table on the tree under category. Each row's ID is looked up among
        ''' category and its descendants; a missing one becomes a new child with its ID, label,
        ''' partOf link and drill-down id, and the row's Amount goes into amountN for this column.
        ''' Later columns reuse nodes created by earlier ones, so an account appears once with one
        ''' amount per column.
        ''' </summary>
        Private Sub addDataToCategory(ByVal category As Framework.GLAccountNode, ByVal dtResults As DataTable,
                                        ByVal column As Integer, Optional ByVal sumSubtotals As Boolean = False)
            ' insert the results onto the tree
            Dim node As Framework.GLAccountNode

            For Each dr As DataRow In dtResults.Rows
                ' The match compares each node's "id" field with the row ID as a string, starting
                ' with the category node itself.
                node = getGLAccountNode(category, "id", dr("ID").ToString)
                If node Is Nothing Then
                    node = New Framework.GLAccountNode
                    node.ID = dr("ID")
                    node.Label = dr("Label")
                    node("partOf") = category.ID
                    node.DrillDownAID = "common.scrFinancialProfitabilityDD"
                    node.GLAccountKey = dr("ID")
                    ' addNode keeps a trailing total row last, so new accounts appear above it.
                    addNode(category, node)
                End If
                node("amount" & column.ToString) = dr("Amount")

                ' Only nodes marked as parents get the sumSubTotals flag, and only when the option
                ' is on.
                If u.OverrideBlank(node("parent"), False, "") And sumSubtotals Then
                    node("sumSubTotals") = sumSubtotals
                End If
            Next dr
        End Sub

        ''' <summary>
        ''' Adds node as a child of parent, keeping a total row in last place. Children [Rent,
        ''' Total] become [Rent, Utilities, Total], while [Rent] becomes [Rent, Utilities]. A
        ''' Nothing parent adds nothing, and a parent without a children list first gets a new
        ''' ArrayList.
        ''' </summary>
        Private Sub addNode(ByRef parent As Framework.GLAccountNode, ByRef node As Framework.GLAccountNode)

            If parent IsNot Nothing Then

                If parent("children") Is Nothing Then parent("children") = New ArrayList
                Dim lastNode As ASObject
                Dim children As ArrayList = parent("children")
                If children.Count = 0 Then
                    children.Add(node)
                Else
                    lastNode = children(children.Count - 1)
                    If lastNode IsNot Nothing Then
                        If u.OverrideBlank(lastNode("total"), False, "") Then
                            children.Insert(children.Count - 1, node)
                        Else
                            children.Add(node)
                        End If
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Computes differences bottom-up: children first, then the node itself. A child flagged as
        ''' the total row passes its diff values up to the node. Parent nodes then get parentDiff
        ''' from their parentAmount fields, and plain account nodes that are not categories get diff
        ''' from their amount fields, with the order of subtraction set by runMode.
        ''' </summary>
        Private Sub calcDiff(ByVal node As Framework.GLAccountNode, ByVal runMode As Integer)
            If node("children") IsNot Nothing Then
                Dim children As ArrayList = node("children")

                For i = 0 To children.Count - 1
                    calcDiff(children(i), runMode)
                    ' calcDiff has already run on this child, so its diff values are ready to copy
                    ' onto the category.
                    If u.OverrideBlank(children(i)("total"), False, "") Then
                        node("categoryDiff") = children(i)("diff")
                        node("categoryDiffPct") = children(i)("diffPct")
                        If runMode = MODE_MONTHLY_BUDGET_COMPARISON Then
                            For j = 1 To 12
                                node("diff" & j.ToString) = children(i)("diff" & j.ToString)
                            Next j
                        Else
                            node("diff") = children(i)("diff")
                            node("diffPct") = children(i)("diffPct")
                        End If
                    End If
                Next
            End If
            If u.OverrideBlank(node("parent"), False, "") Then
                Select Case runMode
                    ' Comparative: later range minus earlier, as a percent of the earlier. 1,000
                    ' followed by 1,200 gives 200 and 20.
                    Case MODE_COMPARATIVE
                        node("parentAmount1") = u.OverrideBlank(node("parentAmount1"), 0, "", 2)
                        node("parentAmount2") = u.OverrideBlank(node("parentAmount2"), 0, "", 2)
                        node("parentDiff") = node("parentAmount2") - node("parentAmount1")
                        node("parentDiffPct") = calcPercentage(node("parentDiff"), node("parentAmount1"))
                    ' Monthly budget: actual minus budget for each month n, with no percentage.
                    Case MODE_MONTHLY_BUDGET_COMPARISON
                        '  Monthly Budget Comparison
                        For i = 1 To 12
                            node("parentAmount" & i.ToString) = u.OverrideBlank(node("parentAmount" & i.ToString), 0, "", 2)
                            node("parentBudget" & i.ToString) = u.OverrideBlank(node("parentBudget" & i.ToString), 0, "", 2)
                            node("parentDiff" & i.ToString) = node("parentAmount" & i.ToString) - node("parentBudget" & i.ToString)

                        Next
                    ' Budget and the remaining modes: amount1 minus amount2, as a percent of
                    ' amount2. An actual of 900 against a budget of 1,000 gives -100 and -10.
                    Case Else
                        node("parentAmount1") = u.OverrideBlank(node("parentAmount1"), 0, "", 2)
                        node("parentAmount2") = u.OverrideBlank(node("parentAmount2"), 0, "", 2)
                        node("parentDiff") = node("parentAmount1") - node("parentAmount2")
                        node("parentDiffPct") = calcPercentage(node("parentDiff"), node("parentAmount2"))
                End Select
            Else

                ' Category headings are skipped here; they get their figures from their total row
                ' in the loop above.
                If Not u.OverrideBlank(node("category"), False, "") Then
                    Select Case runMode
                        Case MODE_COMPARATIVE
                            node("amount1") = u.OverrideBlank(node("amount1"), 0, "", 2)
                            node("amount2") = u.OverrideBlank(node("amount2"), 0, "", 2)
                            node("diff") = node("amount2") - node("amount1")
                            node("diffPct") = calcPercentage(node("diff"), node("amount1"))
                        ' Months 1 to 12 hold actuals and 13 to 24 budgets, so month n is compared
                        ' with n + 12. Blanks are set to 0 first. amount3 = 500 and amount15 = 450
                        ' give diff3 = 50, and the year totals are the sums over all twelve
                        ' months.
                        Case MODE_MONTHLY_BUDGET_COMPARISON
                            '  Monthly Budget Comparison
                            node("totalAmt") = 0.0
                            node("totalBgt") = 0.0
                            node("totalDiff") = 0.0

                            For i = 1 To 12
                                node("amount" & i.ToString) = u.OverrideBlank(node("amount" & i.ToString), 0, "", 2)
                                node("totalAmt") += u.OverrideBlank(node("amount" & i.ToString), 0, "", 2)
                                node("amount" & (i + 12).ToString) = u.OverrideBlank(node("amount" & (i + 12).ToString), 0, "", 2)
                                node("totalBgt") += u.OverrideBlank(node("amount" & (i + 12).ToString), 0, "", 2)
                                node("diff" & i.ToString) = node("amount" & i.ToString) - node("amount" & (i + 12).ToString)
                            Next
                            node("totalDiff") = node("totalAmt") - node("totalBgt")
                        Case Else
                            node("amount1") = u.OverrideBlank(node("amount1"), 0, "", 2)
                            node("amount2") = u.OverrideBlank(node("amount2"), 0, "", 2)
                            node("diff") = node("amount1") - node("amount2")
                            node("diffPct") = calcPercentage(node("diff"), node("amount2"))
                    End Select
                End If
            End If

        End Sub

        ''' <summary>
        ''' Percent change with a guard on the base: 200 over 1,000 gives 20, and any numerator over
        ''' 0 gives 0.
        ''' </summary>
        Private Function calcPercentage(ByVal numerator As Double, ByVal denominator As Double) As Double
            If denominator <> 0 Then
                Return ((numerator / denominator) * 100)
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Computes the derived lines of one column after its account amounts are on the tree. The
        ''' client's share of overhead (hoursPercent) is chosen by allocate. Overhead 50 times the
        ''' share becomes AllocatedCOGS, overhead 51 times the share, adjusted for inside costs,
        ''' becomes InsideCostAllocation, and overhead 52 times the share becomes
        ''' OtherExpenseAllocated. Subtotals then give VALLELOR, OrdinaryIncome and ProfitOrLoss,
        ''' and percentages are set against pctBase. Each written line must come before the subtotal
        ''' that includes it, and gridData(0), (1) and (3) are read by position, so the tree's
        ''' top-level order matters.
        ''' </summary>
        Private Sub calcTotalLines(ByVal gridData As Array, ByVal result As ASObject,
                                   ByVal column As Integer, ByVal numColumns As Integer,
                                   Optional ByVal revOrVALLELOR As Integer = 1, Optional ByVal sumSubtotals As Boolean = False)
            ' get revenue and vallelor
            Dim columnSubString As String = ""
            ' A single-column report reads unsuffixed keys such as "ClientHours"; multi-column
            ' reports read "ClientHours1", "ClientHours2" and so on, the names written by
            ' getColumnData and getBudget.
            If numColumns > 1 Then columnSubString = column.ToString

            Dim node As Framework.GLAccountNode
            Dim hoursPercent As Double = 0.0
            Dim totAmt As Double
            ' labCost holds ClientHours, the client's hours. It is the numerator of the hours
            ' share and the value shown on the TotalHours line.
            Dim labCost As Double = u.OverrideBlank(result("ClientHours" & columnSubString), 0, "", 2)
            Dim totalBill As Double = u.OverrideBlank(result("InvoiceAmount" & columnSubString), 0, "", 2)
            Dim totInsLab As Double = 0.0

            ' Totals of the inside labor and inside expense categories; these calls also write
            ' their subtotal fields. Either stays 0 when its node is not in the tree.
            node = getGLAccountNode(gridData, "id", "AllocatedInsideLabor", sumSubtotals)
            If node IsNot Nothing Then totInsLab = setGLAccountNodeTotals(node, column, sumSubtotals)
            Dim totInsExp As Double = 0.0
            node = getGLAccountNode(gridData, "id", "AllocatedInsideExpense", sumSubtotals)
            If node IsNot Nothing Then totInsExp = setGLAccountNodeTotals(node, column, sumSubtotals)

            ' The client's share of overhead. By hours, 250 client hours over 1,000 total gives
            ' 0.25; by billings, 30,000 over 200,000 gives 0.15. A zero denominator, or any other
            ' mode, leaves 0.
            Select Case allocate
                Case ALLOCATE_HOURS
                    totAmt = u.OverrideBlank(result("TotalHours" & columnSubString), 0, "", 2)
                    If totAmt <> 0 Then
                        hoursPercent = labCost / totAmt
                    End If
                Case ALLOCATE_LABOR_COST
                    totAmt = u.OverrideBlank(result("TotalLaborCost" & columnSubString), 0, "", 2)
                    If totAmt <> 0 Then
                        hoursPercent = totInsLab / totAmt
                    End If
                Case ALLOCATE_TOTAL_BILL
                    totAmt = u.OverrideBlank(result("TotalBillings" & columnSubString), 0, "", 2)
                    If totAmt <> 0 Then
                        hoursPercent = totalBill / totAmt
                    End If
                Case Else
                    ' Do nothing
            End Select

            ' Revenue subtotal, taken from the first top-level node.
            Dim totalAmt As Double = setGLAccountNodeTotals(gridData(0), column, sumSubtotals)

            ' allocated cost of goods is outside costs * hours%
            Dim allocCogs As Double = u.OverrideBlank(result("TotalOverhead50" & columnSubString), 0, "", 2) * hoursPercent
            ' Overhead 50 of 20,000 at a 0.25 share gives 5,000 on the AllocatedCOGS line, which
            ' is then counted in the cost-of-goods subtotal below.
            setGLAccountNodeValue(gridData, "id", "AllocatedCOGS", "amount" & column.ToString, allocCogs, sumSubtotals)
            ' This total is taken only after AllocatedCOGS is written, so the allocation is
            ' included. gridData(0) is treated as revenue and gridData(1) as cost of goods. VALLELOR is
            ' their difference, e.g. 120,000 − 46,000 = 74,000.
            Dim totalCogs As Double = setGLAccountNodeTotals(gridData(1), column, sumSubtotals)
            Dim vallelor As Double = totalAmt - totalCogs
            setGLAccountNodeValue(gridData, "id", "VALLELOR", "amount" & column.ToString, vallelor, False)

            ' value was sent in as 1, which will return revenue, but if overridden to gross profit, it could be 2
            Dim pctBase As Double
            If revOrVALLELOR = 2 Then
                ' The base is held as a Double, so cents and large values are kept.
                pctBase = vallelor
            Else
                pctBase = totalAmt
            End If

            ' The returned value is replaced on the next line, but the call still writes subtotal
            ' fields into gridData(3)'s nodes before the allocation is known.
            Dim actualExpense As Double = setGLAccountNodeTotals(gridData(3), column, sumSubtotals)

            ' The client's own inside labor plus inside expense, used below when costs are not
            ' subtracted before allocation.
            actualExpense = totInsLab + totInsExp
            ' Company labor and inside costs stored by getColumnData; both are 0 unless
            ' subtractCostsBeforeAllocation was 1.
            Dim totInsideCost As Double = u.OverrideBlank(result("TotalLaborCostForAllocation" & columnSubString), 0, "", 2) + u.OverrideBlank(result("TotalInsideCostForAllocation" & columnSubString), 0, "", 2)
            Dim overheadAllocation As Double = 0.0
            ' cost to be allocated
            Dim allocInsCost As Double = 0.0
            ' With subtraction on: (overhead 51 minus company inside costs) times the share, so
            ' (100,000 - 60,000) x 0.25 = 10,000. With it off: overhead 51 times the share minus
            ' the client's inside costs, so 100,000 x 0.25 - 20,000 = 5,000, and with a share of
            ' 0, as under ALLOCATE_VALLELOR, the result is -20,000. ALLOCATE_NONE leaves 0.
            If allocate <> ALLOCATE_NONE Then
                overheadAllocation = u.OverrideBlank(result("TotalOverhead51" & columnSubString), 0, "", 2)
                If subtractCostsBeforeAllocation = 1 Then overheadAllocation -= totInsideCost
                allocInsCost = overheadAllocation * hoursPercent
                If subtractCostsBeforeAllocation = 0 Then allocInsCost -= actualExpense
            End If
            ' The same amount goes on both lines. InsideCostAllocation is written before
            ' gridData(3) is totalled again, so it is included in the displayed inside costs.
            setGLAccountNodeValue(gridData, "id", "InsideCostAllocation", "amount" & column.ToString, allocInsCost, sumSubtotals)
            setGLAccountNodeValue(gridData, "id", "TotalAllocatedInsideCosts", "amount" & column.ToString, allocInsCost, False)
            ' total inside costs as displayed
            actualExpense = setGLAccountNodeTotals(gridData(3), column, sumSubtotals)

            ' actualExpense now holds the displayed inside-cost total from gridData(3). It is
            ' taken after InsideCostAllocation is written. Ordinary income is VALLELOR minus that, e.g.
            ' 74,000 − 40,000 = 34,000.
            Dim navOrdinaryIncome As Double = vallelor - actualExpense

            setGLAccountNodeValue(gridData, "id", "OrdinaryIncome", "amount" & column.ToString, navOrdinaryIncome, False)

            ' find other income
            Dim otherIncDirect As Double = u.OverrideBlank(result("OtherIncomeDirect" & columnSubString), 0, "", 2)
            ' OtherIncome and OtherExpenseDirect take the direct figures stored by getColumnData
            ' or getBudget for this column.
            setGLAccountNodeValue(gridData, "id", "OtherIncome", "amount" & column.ToString, otherIncDirect, sumSubtotals)
            '  get other costs
            setGLAccountNodeValue(gridData, "id", "OtherExpenseDirect", "amount" & column.ToString, u.OverrideBlank(result("OtherCostsDirect" & columnSubString), 0, "", 2), sumSubtotals)
            ' allocated other expense is overhead 52 * hours%
            Dim allocAmt As Double = u.OverrideBlank(result("TotalOverhead52" & columnSubString), 0, "", 2) * hoursPercent
            ' Overhead 52 of 4,000 at a 0.25 share gives 1,000. Both other-expense lines are
            ' written before the OtherExpense subtotal below so that subtotal includes them.
            setGLAccountNodeValue(gridData, "id", "OtherExpenseAllocated", "amount" & column.ToString, allocAmt, sumSubtotals)
            Dim totalOtherExp As Double = 0.0
            node = getGLAccountNode(gridData, "id", "OtherExpense", sumSubtotals)
            If node IsNot Nothing Then totalOtherExp = setGLAccountNodeTotals(node, column, sumSubtotals)

            ' Net other income is direct other income minus the other-expense subtotal, for
            ' example 2,500 - 1,000 = 1,500. It is written both as a line and as the
            ' OtherIncomeExpense category total.
            Dim netOtherInc As Double = otherIncDirect - totalOtherExp
            setGLAccountNodeValue(gridData, "id", "NetOtherIncome", "amount" & column.ToString, netOtherInc, sumSubtotals)
            setGLAccountNodeValue(gridData, "id", "OtherIncomeExpense", "categoryTotal" & column.ToString, netOtherInc, sumSubtotals)
            '  find net P and L
            Dim netIncome As Double = vallelor - actualExpense + netOtherInc
            ' Profit or loss is VALLELOR − inside costs + net other income, e.g. 74,000 − 40,000 +
            ' 1,500 = 35,500.
            setGLAccountNodeValue(gridData, "id", "ProfitOrLoss", "amount" & column.ToString, netIncome, False)
            '  Calc inside cost percent
            Dim insideCostPercent As Double = 0.0
            If labCost <> 0 Then insideCostPercent = totInsLab / labCost

            ' set hours and percentages
            setGLAccountNodeValue(gridData, "id", "TotalHours", "amount" & column.ToString, labCost, False)
            '  pctBase holds revenue, or gross profit when 2 was passed in
            setGLAccountPercentages(gridData, pctBase, column)


            ' The overhead summary below is recorded only when column is within numColumns.
            If column > numColumns Then Return


            ' Summary of the allocation inputs for this column. Whichever total the mode divided
            ' by is stored under TotalHours, TotalLaborCost and TotalInvoice alike, and the share
            ' under all three percent keys; Revenue holds the client's InvoiceAmount and
            ' LaborHours the client's hours.
            Dim overhead As New ASObject
            overhead("OverheadAllocation") = allocInsCost
            overhead("Overhead50") = u.OverrideBlank(result("TotalOverhead50" & columnSubString), 0, "", 2)
            overhead("Overhead51") = u.OverrideBlank(result("TotalOverhead51" & columnSubString), 0, "", 2)
            overhead("Overhead52") = u.OverrideBlank(result("TotalOverhead52" & columnSubString), 0, "", 2)
            overhead("TotalHours") = totAmt
            overhead("TotalLaborCost") = totAmt
            overhead("TotalInvoice") = totAmt
            overhead("LaborHours") = labCost
            overhead("InsideLaborCost") = totInsLab
            overhead("Revenue") = totalBill
            overhead("HoursPercent") = hoursPercent
            overhead("LaborCostPercent") = hoursPercent
            overhead("InvoicePercent") = hoursPercent
            overhead("InsideExpenseCost") = totInsExp
            overhead("TotalLaborCostForAllocation") = u.OverrideBlank(result("TotalLaborCostForAllocation" & columnSubString), 0, "", 2)
            overhead("TotalInsideCostForAllocation") = u.OverrideBlank(result("TotalInsideCostForAllocation" & columnSubString), 0, "", 2)

            ' Multi-column reports keep one summary per column in an array. Column 1 starts a new
            ' list, and each later column copies the stored array and appends to it, so columns
            ' have to be processed from 1 upward. A single column stores the object itself.
            If numColumns > 1 Then
                Dim tempArray As Array
                Dim tempOverheadAllocation As ArrayList
                If column > 1 Then
                    tempArray = data("OverheadAllocation")
                    tempOverheadAllocation = New ArrayList(tempArray)
                Else
                    tempOverheadAllocation = New ArrayList
                End If
                tempOverheadAllocation.Add(overhead)
                data("OverheadAllocation") = tempOverheadAllocation.ToArray
            Else
                data.Add("OverheadAllocation", overhead)
            End If

        End Sub

        ''' <summary>
        ''' In the modes that show differences (comparative, budget and monthly budget comparison),
        ''' runs calcDiff on every top-level node once all column amounts and totals are in place.
        ''' Other modes leave the diff fields unset.
        ''' </summary>
        Private Sub finishDisplay(ByVal PandL As Array, ByVal numColumns As Integer, ByVal runMode As Integer)
            Dim i As Integer = 0
            Dim zeroValue As Boolean
            Dim resetIndex As Boolean = False

            While i < PandL.Length
                resetIndex = False
                If PandL(i).id <> "ProfitOrLoss" Then
                    If u.OverrideBlank(PandL(i)("removeIfZero"), False, "") Then
                        '  check whether all the amounts in the columns are zero
                        zeroValue = True
                        For c = 1 To numColumns
                            If PandL(i)("amount" & c.ToString) <> 0 Then
                                zeroValue = False
                                Exit For
                            End If
                        Next
                    End If
                End If
                If resetIndex Then
                    i = 0
                Else
                    i += 1
                End If
            End While

            '  finish up the diffs
            If runMode = MODE_COMPARATIVE Or runMode = MODE_BUDGET Or runMode = MODE_MONTHLY_BUDGET_COMPARISON Then
                For i = 0 To PandL.Length - 1
                    calcDiff(PandL(i), runMode)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Single-range path: reads the unsuffixed tables that getColumnData wrote with an empty
        ''' column and places each under its category: Revenue under Revenue, OutsideCosts under
        ''' DirectCOGS, InsideCostsDirect under DirectInsideCosts, InsideLabor under
        ''' AllocatedInsideLabor and InsideExpenses under AllocatedInsideExpense. Missing or empty
        ''' tables are skipped, and finishDisplay is not called, so no differences are computed.
        ''' </summary>
        Private Function getDataReturn(ByVal PandL As Array, ByVal column As Integer, ByVal runMode As Integer,
                                Optional ByVal pctCalc As Integer = 1, Optional ByVal sumSubtotals As Boolean = False) As Array

            Dim dt As DataTable = response("data")("Revenue")
            Dim node As Framework.GLAccountNode
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    node = getGLAccountNode(PandL, "id", "Revenue", sumSubtotals)
                    addDataToCategory(node, dt, column, sumSubtotals)
                End If
            End If
            dt = response("data")("OutsideCosts")
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    node = getGLAccountNode(PandL, "id", "DirectCOGS", sumSubtotals)

                    addDataToCategory(node, dt, column, sumSubtotals)
                End If
            End If
            dt = response("data")("InsideCostsDirect")
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    node = getGLAccountNode(PandL, "id", "DirectInsideCosts", sumSubtotals)

                    addDataToCategory(node, dt, column, sumSubtotals)
                End If
            End If
            dt = response("data")("InsideLabor")
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    node = getGLAccountNode(PandL, "id", "AllocatedInsideLabor", sumSubtotals)
                    addDataToCategory(node, dt, column, sumSubtotals)
                End If
            End If
            dt = response("data")("InsideExpenses")
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    node = getGLAccountNode(PandL, "id", "AllocatedInsideExpense", sumSubtotals)
                    addDataToCategory(node, dt, column, sumSubtotals)
                End If
            End If
            ' numColumns is passed as 1 so calcTotalLines reads unsuffixed totals while writing
            ' the amount1 fields.
            calcTotalLines(PandL, response, column, 1, pctCalc, sumSubtotals)
            Return PandL
        End Function

        ''' <summary>
        ''' Multi-column path: for each column c, the five tables with suffix c are placed on the
        ''' tree and calcTotalLines completes that column before the next one starts, which keeps
        ''' OverheadAllocation entries in column order. finishDisplay runs once at the end so
        ''' differences can use every column.
        ''' </summary>
        Private Function getMultiColumnDataReturn(ByVal PandL As Array, ByVal numColumns As Integer, ByVal runMode As Integer,
                                            Optional ByVal pctCalc As Integer = 1, Optional ByVal sumSubtotals As Boolean = False) As Array
            Dim node As Framework.GLAccountNode
            Dim dt As DataTable

            For c As Integer = 1 To numColumns
                dt = response("data")("Revenue" & c.ToString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        node = getGLAccountNode(PandL, "id", "Revenue", sumSubtotals)
                        addDataToCategory(node, dt, c, sumSubtotals)
                    End If
                End If
                dt = response("data")("OutsideCosts" & c.ToString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        node = getGLAccountNode(PandL, "id", "DirectCOGS", sumSubtotals)
                        addDataToCategory(node, dt, c, sumSubtotals)
                    End If
                End If
                dt = response("data")("InsideCostsDirect" & c.ToString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        node = getGLAccountNode(PandL, "id", "DirectInsideCosts", sumSubtotals)
                        addDataToCategory(node, dt, c, sumSubtotals)
                    End If
                End If
                dt = response("data")("InsideLabor" & c.ToString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        node = getGLAccountNode(PandL, "id", "AllocatedInsideLabor", sumSubtotals)
                        addDataToCategory(node, dt, c, sumSubtotals)
                    End If
                End If
                dt = response("data")("InsideExpenses" & c.ToString)
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        node = getGLAccountNode(PandL, "id", "AllocatedInsideExpense", False)
                        addDataToCategory(node, dt, c, sumSubtotals)
                    End If
                End If
                calcTotalLines(PandL, response, c, numColumns, pctCalc, sumSubtotals)
            Next c

            finishDisplay(PandL, numColumns, runMode)
            Return PandL

        End Function

        ''' <summary>
        ''' Builds the report tree. getReportTable first runs every actuals query for the run mode,
        ''' then a client-type GLProfitAndLoss tree is created for the company. Budget modes also
        ''' fetch their budget columns with getBudget, and the tree is filled column by column. The
        ''' returned tree has all amounts, totals and percentages written, and getReport takes its
        ''' GLAccounts.
        ''' </summary>
        Private Function getPLTree(ByVal parms As ASObject) As Framework.GLProfitAndLoss
            Dim dtResult As DataTable
            Dim numColumns As Integer
            Dim runMode As Integer = parms("RunMode")
            ' PctCalc 2 makes calcTotalLines use VALLELOR as the percentage base instead of
            ' revenue; a blank value means 1.
            Dim pctCalc As Integer = u.OverrideBlank(parms("PctCalc"), 1, "")
            sumSubTotalsOption = u.OverrideBlank(parms("sumSubTotals"), False, "")
            Dim MultiColumn As Boolean = False
            Dim ByClass As Boolean = False
            Dim ByOffice As Boolean = False

            ' get the actual data
            dtResult = getReportTable(parms)

            ' Created with the multi-column, by-class and by-office options all False.
            Dim plTree As New Framework.GLProfitAndLoss(Framework.GLProfitAndLoss.ProfitAndLossType.CLIENT,
                                                         companyKey, MultiColumn, ByClass, ByOffice)

            ' Flags only top-level parent nodes; nested parents get the flag when the tree helpers
            ' visit them with sumSubtotals on.
            If sumSubTotalsOption Then
                updateSubSumGLAccountNode(plTree.GLAccounts)
            End If

            Select Case runMode
                Case MODE_SINGLE_RANGE
                    numColumns = 1
                    ' The value 1 is passed as the column number, so single-range amounts go into
                    ' amount1.
                    getDataReturn(plTree.GLAccounts, numColumns, runMode, pctCalc, sumSubTotalsOption)
                Case MODE_COMPARATIVE
                    numColumns = 2
                    getMultiColumnDataReturn(plTree.GLAccounts, numColumns, runMode, pctCalc, sumSubTotalsOption)
                Case MODE_MONTHLY_ACTUALS
                    numColumns = 12
                    getMultiColumnDataReturn(plTree.GLAccounts, numColumns, runMode, pctCalc, sumSubTotalsOption)
                ' getReportTable has already fetched actual months 1 to 12; budget month c goes
                ' into column c + 12, so all 24 columns are filled before the tree is built.
                Case MODE_MONTHLY_BUDGET_COMPARISON
                    Dim GLCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")
                    Dim GLCompanyNames As String = u.OverrideBlank(parms("GLCompanyNames"), "")
                    Dim GLBudgetKey As Long = u.OverrideBlank(parms("GLBudgetKey"), 0, "")
                    Dim ClientKey As Long = u.OverrideBlank(parms("ClientKey"), 0, "")
                    Dim IncludeChildren As Boolean = u.OverrideBlank(parms("IncludeChildren"), False, "")
                    Dim BudgetMonthKey As Long = u.OverrideNull(parms("BudgetMonthKey"), 1)
                    numColumns = 24
                    For c As Integer = 1 To 12
                        getBudget(GLCompanyKeys, GLBudgetKey, ClientKey, c, IncludeChildren, (c + 12).ToString)
                        BudgetMonthKey += 1
                        If BudgetMonthKey > 12 Then BudgetMonthKey = 1
                    Next c
                    getMultiColumnDataReturn(plTree.GLAccounts, numColumns, runMode, pctCalc, sumSubTotalsOption)
                Case MODE_BUDGET
                    Dim GLCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")
                    Dim GLCompanyNames As String = u.OverrideBlank(parms("GLCompanyNames"), "")
                    Dim GLBudgetKey As Long = u.OverrideBlank(parms("GLBudgetKey"), 0, "")
                    Dim ClientKey As Long = u.OverrideBlank(parms("ClientKey"), 0, "")
                    Dim IncludeChildren As Boolean = u.OverrideBlank(parms("IncludeChildren"), False, "")
                    ' BudgetMonthKey is turned into a position counted from the FirstMonth
                    ' preference. With FirstMonth 4, key 6 gives 6 - 4 + 1 = 3 and key 2 gives 12
                    ' - 4 + 2 + 1 = 11; -1 or 0 gives -1.
                    Dim BudgetMonthKey As Long = u.OverrideNull(parms("BudgetMonthKey"), -1)
                    Dim monthBudget As Integer
                    If BudgetMonthKey = -1 Or BudgetMonthKey = 0 Then
                        monthBudget = -1
                    ElseIf BudgetMonthKey >= u.OverrideBlank(f.GetPreference(companyKey, "FirstMonth"), 1, "") Then
                        monthBudget = BudgetMonthKey - u.OverrideBlank(f.GetPreference(companyKey, "FirstMonth"), 1, "") + 1
                    Else
                        monthBudget = 12 - u.OverrideBlank(f.GetPreference(companyKey, "FirstMonth"), 1, "") + BudgetMonthKey + 1
                    End If

                    numColumns = 2
                    ' The budget goes into column 2, next to the actuals that getReportTable
                    ' fetched into column 1.
                    getBudget(GLCompanyKeys, GLBudgetKey, ClientKey, monthBudget, IncludeChildren, CStr(numColumns))
                    getMultiColumnDataReturn(plTree.GLAccounts, numColumns, runMode, pctCalc, sumSubTotalsOption)
                    finishDisplay(plTree.GLAccounts, numColumns, runMode)
            End Select

            Return plTree
        End Function

        ''' <summary>
        ''' Runs the data queries for the run mode, with values read from parms. A single range
        ''' writes unsuffixed results. Comparative, monthly actuals and monthly budget comparison
        ''' split the date lists into numbered columns. Budget mode wraps its one range in
        ''' single-element arrays so the actuals land in column 1 beside budget column 2. The
        ''' returned table is whatever dt holds afterwards.
        ''' </summary>
        Private Function getReportTable(ByVal request As ASObject) As DataTable
            Dim GLCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")
            Dim GLCompanyNames As String = u.OverrideBlank(parms("GLCompanyNames"), "")
            Dim ClientKey As Long = u.OverrideBlank(parms("ClientKey"), 0, "")
            Dim startDate As String = u.OverrideBlank(parms("StartDate"))
            Dim endDate As String = u.OverrideBlank(parms("EndDate"))
            Dim allocateBy As Short = u.OverrideBlank(parms("Allocate"), 0, "")
            Dim Detail As Short = u.OverrideBlank(parms("Detail"), 0, "")
            Dim IncludeChildren As Boolean = u.OverrideBlank(parms("IncludeChildren"), False, "")
            Dim StartDates As String = u.OverrideBlank(parms("StartDateList"))
            Dim EndDates As String = u.OverrideBlank(parms("EndDateList"))
            Select Case CInt(u.OverrideBlank(parms("RunMode")))
                Case MODE_SINGLE_RANGE
                    getColumnData(GLCompanyKeys, ClientKey, startDate, endDate, allocateBy, Detail, IncludeChildren, "")
                Case MODE_COMPARATIVE, MODE_MONTHLY_ACTUALS, MODE_MONTHLY_BUDGET_COMPARISON

                    Dim startList() As String = StartDates.Split(",")
                    Dim endList() As String = EndDates.Split(",")

                    getMultiColumnData(GLCompanyKeys, ClientKey, startList, endList, allocateBy, Detail, IncludeChildren)
                Case MODE_BUDGET
                    Dim startList() As String = {startDate}
                    Dim endList() As String = {endDate}
                    getMultiColumnData(GLCompanyKeys, ClientKey, startList, endList, allocateBy, Detail, IncludeChildren)
            End Select
            Return dt
        End Function

        ''' <summary>
        ''' Formats both dates with the request culture and joins them as "start - end"; both
        ''' strings have to parse with Convert.ToDateTime.
        ''' </summary>
        Private Function getColHeaderString(ByVal startDate As String, ByVal endDate As String) As String
            startDate = u.FormatDate(Convert.ToDateTime(startDate), culture, 0)
            endDate = u.FormatDate(Convert.ToDateTime(endDate), culture, 0)
            Return startDate & " - " & endDate
        End Function

        ''' <summary>
        ''' Checks node itself first, then searches its children with the array overload without
        ''' setting any sumSubTotals flags.
        ''' </summary>
        Private Function getGLAccountNode(ByVal node As Framework.GLAccountNode, ByVal Entity As String,
                                        ByVal Value As Object) As Framework.GLAccountNode
            If node(Entity) = Value Then
                Return node
            Else
                If node.children.Length > 0 Then
                    Dim retNode As Framework.GLAccountNode = getGLAccountNode(node.children, Entity, Value, False)
                    If retNode IsNot Nothing Then Return retNode
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Depth-first search in array order that returns the first node whose Entity field equals
        ''' Value, or Nothing when none does. With sumSubtotals on, a matching node marked as parent
        ''' is flagged with sumSubTotals before it is returned.
        ''' </summary>
        Private Function getGLAccountNode(ByRef GLAccounts As Array, ByVal Entity As String,
                                          ByVal Value As Object, Optional ByVal sumSubtotals As Boolean = False) As Framework.GLAccountNode

            For Each node As Framework.GLAccountNode In GLAccounts
                If node(Entity) = Value Then
                    If u.OverrideBlank(node("parent"), False, "") And sumSubtotals Then
                        node("sumSubTotals") = sumSubtotals
                    End If
                    Return node
                Else
                    If node.children.Length > 0 Then

                        Dim retNode As Framework.GLAccountNode = getGLAccountNode(node.children, Entity, Value, sumSubtotals)
                        If retNode IsNot Nothing Then

                            If u.OverrideBlank(retNode("parent"), False, "") And sumSubtotals Then
                                retNode("sumSubTotals") = sumSubtotals
                            End If
                            Return retNode
                        End If
                    End If
                End If
            Next node

            Return Nothing
        End Function

        ''' <summary>
        ''' Sets sumSubTotals to the current option on top-level parent nodes only, without
        ''' recursion; the return value is always Nothing.
        ''' </summary>
        Private Function updateSubSumGLAccountNode(ByRef GLAccounts As Array) As Framework.GLAccountNode

            For Each node As Framework.GLAccountNode In GLAccounts
                If u.OverrideBlank(node("parent"), False, "") Then
                    node("sumSubTotals") = sumSubTotalsOption
                End If
            Next node

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns a node's total for one column and writes subtotal fields as it goes. Children
        ''' are summed recursively until a total row is reached; that row receives the running sum,
        ''' and the node gets the same sum as categoryTotal. Children of 100 and 50 followed by a
        ''' total row give the total row 150, categoryTotal 150 and a return value of 150. A parent
        ''' node stores parentTotal and returns the sum, and a node that is not a parent and has no
        ''' total row returns its own amountN, or 0 when blank.
        ''' </summary>
        Private Function setGLAccountNodeTotals(ByRef node As Framework.GLAccountNode, ByVal Column As Integer,
                                                Optional ByVal sumSubtotals As Boolean = False) As Double
            Dim totalAmt As Double = 0.0
            Dim chldTotal As Double = 0.0
            Dim totRow As Boolean = False
            Dim i As Integer = 0

            If node.children.Length > 0 Then
                For Each child As Framework.GLAccountNode In node.children
                    If child.Total Then
                        totRow = True
                        ' Only children before the total row are counted, which is why addNode
                        ' keeps the total row last.
                        child("amount" & Column.ToString) = totalAmt
                        node("categoryTotal" & Column.ToString) = totalAmt

                    Else
                        chldTotal = setGLAccountNodeTotals(child, Column, sumSubtotals)

                        If chldTotal <> 0 Then
                            ' hasAmounts marks a node once any child total is non-zero in any
                            ' column processed so far; it is never cleared here.
                            node("hasAmounts") = True
                        End If
                        totalAmt += chldTotal
                    End If
                Next
            End If

            If node.Parent Then
                node("parentTotal" & Column.ToString) = totalAmt
                If sumSubtotals Then node("sumSubTotals") = sumSubtotals
            Else
                If Not totRow Then
                    Return u.OverrideBlank(node("amount" & Column.ToString), 0, "", 2)
                End If
            End If

            Return totalAmt
        End Function

        ''' <summary>
        ''' Finds a node by field value and sets one field on it; when no node matches, nothing is
        ''' written.
        ''' </summary>
        Private Sub setGLAccountNodeValue(ByRef GLAccounts As Array, ByVal Entity As String,
                                        ByVal EntityKey As Object, ByVal ValueKey As String,
                                        ByVal Value As Object, Optional ByVal sumSubtotals As Boolean = False)

            Dim node As Framework.GLAccountNode = getGLAccountNode(GLAccounts, Entity, EntityKey, sumSubtotals)
            If node IsNot Nothing Then node(ValueKey) = Value
        End Sub
        ''' <summary>
        ''' Percentages use the revenue or VALLELOR base passed in. A category with 30,000 against
        ''' 120,000 gets 25. SafeDiv returns 0 when the base is 0.
        ''' </summary>
        Private Sub setGLAccountPercentages(ByRef GLAccounts As Array, ByVal RevOrVALLELOR As Double, ByVal Column As Integer)
            For Each node As Framework.GLAccountNode In GLAccounts

                ' The numerator depends on the kind of node: categories use categoryTotal, parent
                ' nodes use parentTotal, and other nodes use their own amountN. Each result lands
                ' in pctN, which the % grid columns display.
                If node.Category Then
                    node("categoryPct" & Column.ToString) = u.SafeDiv(u.OverrideBlank(node("categoryTotal" & Column.ToString), 0, "", 2), RevOrVALLELOR, 0.0) * 100
                    node("pct" & Column.ToString) = u.SafeDiv(u.OverrideBlank(node("categoryTotal" & Column.ToString), 0, "", 2), RevOrVALLELOR, 0.0) * 100
                Else

                    If node.Parent Then
                        node("parentPct" & Column.ToString) = u.SafeDiv(u.OverrideBlank(node("parentTotal" & Column.ToString), 0, "", 2), RevOrVALLELOR, 0.0) * 100
                        node("pct" & Column.ToString) = u.SafeDiv(u.OverrideBlank(node("parentTotal" & Column.ToString), 0, "", 2), RevOrVALLELOR, 0.0) * 100
                    Else
                        node("pct" & Column.ToString) = u.SafeDiv(u.OverrideBlank(node("amount" & Column.ToString), 0, "", 2), RevOrVALLELOR, 0.0) * 100
                    End If
                End If

                ' Recurses so nodes at every level get percentages against the same base.
                If node.children.Length > 0 Then
                    setGLAccountPercentages(node.children, RevOrVALLELOR, Column)
                End If
            Next node
        End Sub

    End Class

End Namespace
