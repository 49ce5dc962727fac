' Builds the data for a multi-company project profit-and-loss report inside the shared
' ReportingManager state, keyed by project or, on request, by campaign. It creates the session
' temp table #tRpt, fills it with project/client pairs taken from GL transactions, and records a
' readable summary of the chosen filters in dynamicConditions. It then runs
' spRptProfitByProjectMulti against that table and deletes the rows that fail the project, client,
' campaign, division, product, manager, sales person and closed filters. For a campaign rollup it
' finally runs spRptProfitByCampaignMulti. Every step uses one open connection so #tRpt stays
' visible, and the steps must run in this order because each step reads what the previous one left
' in the table.
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework.AppConstants
Imports WJAPP.Framework.db

Namespace WJAPP.Framework.Reporting
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Projects"

    ''' <summary>
    ''' Reads its filters from rptOptions and leaves its results in shared fields: userFields,
    ''' userGroupBy, dynamicConditions, glCompanyLogo and the rows of #tRpt. rollupToCampaign is an
    ''' Object that the If tests convert to Boolean. A failed step adds a message through
    ''' appendError and exits early, so callers must check the error collection before reading
    ''' #tRpt.
    ''' </summary>
    Private Sub selectProjectPLMultiData(Optional rollupToCampaign As Object = False)

        Dim rowCount As Long, errMsg As String
        ' Tells the stored procedure whether to include other income and expenses. It starts at 2
        ' when no relevant filter is chosen, and the filter checks below overwrite it with 0 or 1.
        Dim includeOther As Short = 2
        Dim sb As New System.Text.StringBuilder
        Dim funcs As New GALTEVIO.Framework.Functions
        ' These date strings are spliced into SQL literals, sent as SmallDateTime parameters and
        ' parsed with CDate for the footnote, so they must be valid dates.
        Dim startDate As String = DBSafe(rptOptions("StartDate"))
        Dim endDate As String = DBSafe(rptOptions("EndDate"))
        ' In the filter keys, -1 (the OverrideBlank fallback) generally means no filter, 0 means
        ' "blank" (a null key, matched via ISNULL(...,0)) and a positive value selects that key.
        ' For example, OfficeKey 0 keeps only transactions with no office, and OfficeKey 7 keeps
        ' only office 7.
        Dim parmGLCompanyKey As Long = OverrideBlank(rptOptions("GLCompanyKey"), -1, "")
        Dim parmOfficeKey As Long = OverrideBlank(rptOptions("OfficeKey"), -1, "")
        Dim parmParentClientKey As Long = OverrideBlank(rptOptions("ParentClientKey"), -1, "")
        Dim parmProjectTypeKey As Long = OverrideBlank(rptOptions("ProjectTypeKey"), -1, "")
        Dim parmProjectStatusKey As Long = OverrideBlank(rptOptions("ProjectStatusKey"), -1, "")
        Dim parmClientKey As Long = OverrideBlank(rptOptions("ClientKey"), -1, "")
        Dim parmCampaignKey As Long = OverrideBlank(rptOptions("CampaignKey"), -1, "")
        Dim parmDivisionKey As Long = OverrideBlank(rptOptions("ClientDivisionKey"), -1, "")
        Dim parmProductKey As Long = OverrideBlank(rptOptions("ClientProductKey"), -1, "")
        Dim parmAccountManagerKey As Long = OverrideBlank(rptOptions("AccountManagerKey"), -1, "")
        Dim parmSalesPersonKey As Long = OverrideBlank(rptOptions("SalesPersonKey"), -1, "")
        ' The closed filter compares against p.Closed below: 0 keeps open projects, 1 keeps closed
        ' ones, and -1 leaves both.
        Dim parmProjectClosedKey As Integer = OverrideBlank(rptOptions("ProjectClosed"), -1, "")
        Dim userKey As Long = OverrideBlank(rptOptions("UserKey"), 0, "")
        Dim allocateKey As Long = OverrideBlank(rptOptions("AllocateKey"), 0, "")
        ' Used only when no GL company is chosen (-1), to limit transactions to the GL companies
        ' this user may access.
        Dim restrictByGLCompany As Boolean = restrictToGLCompany(db, userKey)
        Dim glCompanyName As String = ""

        ' Set report user fields.
        If rollupToCampaign Then
            ' These are SQL column expressions and group-by keys. In rollup mode CampaignKey
            ' replaces ProjectKey, so the amounts of every project in one campaign (with the same
            ' client, GL company and office) add into a single row.
            userFields = New String() {"CampaignKey", "ClientKey", "GLCompanyKey", "OfficeKey",
                                   "sum(CurrentTotalBudget) as CurrentTotalBudget",
                                   "sum(TotalOverhead) as TotalOverhead",
                                   "sum(TotalVALLELOR) as TotalVALLELOR",
                                   "sum(TotalHours) as TotalHours",
                                   "sum(TotalLaborCost) as TotalLaborCost",
                                   "sum(TotalInvoice) as TotalInvoice",
                                   "sum(VALLELORPercent) as VALLELORPercent",
                                   "sum(HoursPercent) as HoursPercent",
                                   "sum(LaborCostPercent) as LaborCostPercent",
                                   "sum(InvoicePercent) as InvoicePercent",
                                   "sum(InvoiceAmount) as InvoiceAmount",
                                   "sum(Overhead50) as Overhead50",
                                   "sum(Overhead51) as Overhead51",
                                   "sum(Overhead52) as Overhead52",
                                   "sum(InsideLaborCost) as InsideLaborCost",
                                   "sum(InsideExpenseCost) as InsideExpenseCost"}
            ' Must list the same non-aggregated keys as the first four entries of userFields, or a
            ' grouped select over them would be invalid.
            userGroupBy = New String() {"CampaignKey", "ClientKey", "GLCompanyKey", "OfficeKey"}
        Else
            ' Project-level version: the same sums, grouped by ProjectKey, so each project keeps
            ' its own row.
            userFields = New String() {"ProjectKey", "ClientKey", "GLCompanyKey", "OfficeKey",
                                   "sum(CurrentTotalBudget) as CurrentTotalBudget",
                                   "sum(TotalOverhead) as TotalOverhead",
                                   "sum(TotalVALLELOR) as TotalVALLELOR",
                                   "sum(TotalHours) as TotalHours",
                                   "sum(TotalLaborCost) as TotalLaborCost",
                                   "sum(TotalInvoice) as TotalInvoice",
                                   "sum(VALLELORPercent) as VALLELORPercent",
                                   "sum(HoursPercent) as HoursPercent",
                                   "sum(LaborCostPercent) as LaborCostPercent",
                                   "sum(InvoicePercent) as InvoicePercent",
                                   "sum(InvoiceAmount) as InvoiceAmount",
                                   "sum(Overhead50) as Overhead50",
                                   "sum(Overhead51) as Overhead51",
                                   "sum(Overhead52) as Overhead52",
                                   "sum(InsideLaborCost) as InsideLaborCost",
                                   "sum(InsideExpenseCost) as InsideExpenseCost"}
            userGroupBy = New String() {"ProjectKey", "ClientKey", "GLCompanyKey", "OfficeKey"}
        End If

        ' Clears parameters left over from earlier commands so the text commands below run without
        ' stray parameters.
        db.RemoveParameters(False)
        ' #tRpt is a local temp table that exists only on the connection that created it. The
        ' connection must stay open through the inserts, the stored procedures and the deletes, or
        ' later statements would not find the table.
        db.AutoCloseConnection = False ' leave needing to do a conn close

        '' Initialize temp tables.
        sql = New System.Text.StringBuilder
        ' Every column is nullable because the insert below fills only ProjectKey and ClientKey
        ' and leaves the remaining columns empty.
        sql.Append("create table #tRpt (")
        sql.Append("ProjectKey int null")
        sql.Append(",Project varchar(150) null")
        sql.Append(",ProjectTypeName varchar(100) null")
        sql.Append(",ProjectStatusName varchar(200) null")
        sql.Append(",RetainerName varchar(200) null")
        sql.Append(",GLCompanyKey int null")
        sql.Append(",GLCompanyName varchar(500) null")
        sql.Append(",OfficeKey int null")
        sql.Append(",OfficeName varchar(200) null")
        sql.Append(",ClassKey int null")
        sql.Append(",ClassID varchar(50) null")
        sql.Append(",ClassName varchar(200) null")
        sql.Append(",CampaignKey int null")
        sql.Append(",CampaignID varchar(50) null")
        sql.Append(",CampaignName varchar(200) null")
        sql.Append(",CampaignSegmentName varchar(500) null")
        sql.Append(",ParentClient varchar(250) null")
        sql.Append(",ParentClientDivision varchar(300) null")
        sql.Append(",ClientKey int null")
        sql.Append(",Client varchar(250) null")
        sql.Append(",DivisionName varchar(300) null")
        sql.Append(",ProductName varchar(300) null")
        sql.Append(",AccountManager varchar(200) null")
        sql.Append(",CompanyOwner varchar(200) null")
        sql.Append(",CurrentBudgetHours decimal(24,4) null")
        sql.Append(",CurrentBudgetLaborNet money null")
        sql.Append(",CurrentBudgetLaborGross money null")
        sql.Append(",CurrentBudgetExpenseNet money null")
        sql.Append(",CurrentBudgetExpenseGross money null")
        sql.Append(",CurrentBudgetContingency money null")
        sql.Append(",CurrentTotalBudget money null")
        sql.Append(",CurrentTotalBudgetCont money null")
        sql.Append(",Revenue decimal(24,4) null")
        sql.Append(",RevenuePercent decimal(24,4) null")
        sql.Append(",OutsideCostsDirect decimal(24,4) null")
        sql.Append(",OutsideCostsAllocated decimal(24,4) null")
        sql.Append(",OutsideCosts decimal(24,4) null")
        sql.Append(",OutsideCostsPercentRevenue decimal(24,4) null")
        sql.Append(",OutsideCostsPercentCost decimal(24,4) null")
        sql.Append(",AdjustedGrossIncome decimal(24,4) null")
        sql.Append(",AdjustedGrossIncomePercentRevenue decimal(24,4) null")
        sql.Append(",InsideCostsDirect decimal(24,4) null")
        sql.Append(",LaborHours decimal(24,4) null")
        sql.Append(",InsideLaborCost decimal(24,4) null")
        sql.Append(",InsideLaborCostPercentRevenue decimal(24,4) null")
        sql.Append(",InsideLaborCostPercentVALLELOR decimal(24,4) null")
        sql.Append(",InsideExpenseCost decimal(24,4) null")
        sql.Append(",InsideExpenseCostPercentRevenue decimal(24,4) null")
        sql.Append(",InsideExpenseCostPercentVALLELOR decimal(24,4) null")
        sql.Append(",TotalInsideCosts decimal(24,4) null")
        sql.Append(",TotalInsideCostsPercentRevenue decimal(24,4) null")
        sql.Append(",TotalInsideCostsPercentVALLELOR decimal(24,4) null")
        sql.Append(",OverheadAllocation decimal(24,4) null")
        sql.Append(",OverheadAllocationPercentRevenue decimal(24,4) null")
        sql.Append(",OverheadAllocationPercentVALLELOR decimal(24,4) null")
        sql.Append(",OrdinaryIncome decimal(24,4) null")
        sql.Append(",OrdinaryIncomePercentRevenue decimal(24,4) null")
        sql.Append(",OrdinaryIncomePercentVALLELOR decimal(24,4) null")
        sql.Append(",OtherIncomeDirect decimal(24,4) null")
        sql.Append(",OtherCostsDirect decimal(24,4) null")
        sql.Append(",OtherCostsAllocated decimal(24,4) null")
        sql.Append(",OtherCosts decimal(24,4) null")
        sql.Append(",NetProfit decimal(24,4) null")
        sql.Append(",NetProfitPercentRevenue decimal(24,4) null")
        sql.Append(",NetProfitPercentVALLELOR decimal(24,4) null")
        ' Campaign Rollup fields.
        sql.Append(",TotalOverhead decimal(24,4) null")
        sql.Append(",TotalVALLELOR decimal(24,4) null")
        sql.Append(",TotalHours decimal(24,4) null")
        sql.Append(",TotalLaborCost decimal(24,4) null")
        sql.Append(",TotalInvoice decimal(24,4) null")
        sql.Append(",VALLELORPercent decimal(24,4) null")
        sql.Append(",HoursPercent decimal(24,4) null")
        sql.Append(",LaborCostPercent decimal(24,4) null")
        sql.Append(",InvoicePercent decimal(24,4) null")
        sql.Append(",InvoiceAmount decimal(24,4) null")
        sql.Append(",Overhead50 decimal(24,4) null")
        sql.Append(",Overhead51 decimal(24,4) null")
        sql.Append(",Overhead52 decimal(24,4) null")
        ' Lets addTempTableCalcFields append its own column definitions to this same create
        ' statement, before the closing parenthesis.
        addTempTableCalcFields(sql)
        sql.Append(")")
        db.ExecNonQuery(CommandType.Text, sql.ToString, False)
        ' A negative ReturnValue means the table was not created, so nothing after this can run.
        If db.ReturnValue < 0 Then
            appendError("The report could not be run, error: " & db.ReturnValue, "row", "", "")
            Return
        End If

        sqlSelect = New System.Text.StringBuilder
        sqlFrom = New System.Text.StringBuilder
        sqlWhere = New System.Text.StringBuilder
        sqlGroupBy = New System.Text.StringBuilder
        ' The restriction clause opens the WHERE, and every later condition joins it with "and".
        restrictWhereClause = buildRestrictClause(rptDef, parms("restrictOptions"))

        ' Populate temp table
        sqlSelect.Append("insert #tRpt (ProjectKey, ClientKey)")
        ' Grouping by ProjectKey and ClientKey inserts one row per project/client pair, however
        ' many transactions that pair has.
        sqlSelect.Append(" select t.ProjectKey, t.ClientKey")

        ' The join to tGLAccount lets the query filter on account type and owning company.
        sqlFrom.Append(" from tTransaction t (nolock) inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey")

        sqlWhere.Append(" where " & restrictWhereClause)
        ' Both ends of the range are inclusive.
        sqlWhere.Append(" and t.TransactionDate >= '" & startDate & "' and t.TransactionDate <= '" _
            & endDate & "'")

        'account type
        sqlWhere.Append(" and gl.AccountType in (40, 41, 50, 51, 52)")
        'company
        sqlWhere.Append(" and gl.CompanyKey = " & companyKey)

        'exclude overhead allocations
        sqlWhere.Append(" and ISNULL(t.Overhead, 0) = 0")
        'exclude transactions that are not related to projects
        sqlWhere.Append(" and isnull(t.ProjectKey, 0) > 0")

        ' val is a shared field reused as the scratch value for each filter below. Here -1 applies
        ' the user-access restriction only when restrictByGLCompany is set, 0 keeps transactions
        ' with no GL company, and a positive key keeps that company.
        val = parmGLCompanyKey
        Select Case val
            Case -1
                ' The subquery reads tUserGLCompanyAccess with this user's key. ISNULL maps a null
                ' company to 0, so null-company transactions pass only if that table holds a 0 for
                ' the user.
                If restrictByGLCompany Then sqlWhere.Append(" AND ISNULL(t.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")")

            Case 0
                sqlWhere.Append(" and t.GLCompanyKey is null")

            ' A specific company also loads its name and logo: the name goes into the footnote and
            ' the logo into the shared glCompanyLogo.
            Case Is > 0
                sqlWhere.Append(" and isnull(t.GLCompanyKey, 0) = " & val)

                'Get GL Company data.
                Dim drGLCompany As DataRow = funcs.GetGLCompanyRow(parmGLCompanyKey)
                glCompanyName = OverrideNull(drGLCompany("GLCompanyName"), "")
                glCompanyLogo = OverrideNull(drGLCompany("ReportLogo"), "")
        End Select

        ' There is no -1 case, so an unset office adds no condition.
        val = parmOfficeKey
        Select Case val
            Case 0
                sqlWhere.Append(" and t.OfficeKey is null")
            Case Is > 0
                sqlWhere.Append(" and isnull(t.OfficeKey, 0) = " & val)

        End Select

        'If ProjectType is NOT ALL then do not include other income and expenses
        'If ProjectStatus is NOT ALL then do not include other income and expenses
        'If client is given then include other income and expenses
        'If user picks Campaign D do not include other income and expenses (campaign rollup)
        'If user picks  Division do not include other income and expenses because campaign level (roll up default)
        'If user picks Product do not include other income and expenses because campaign level (roll up default)
        'If user picks AccountManager do not include other income and expenses because campaign level (roll up default)

        val = parmProjectTypeKey
        ' Order matters because each later check overwrites includeOther. For example,
        ' ProjectTypeKey 5 with ClientKey 7 first sets 0, and the client check then sets 1. Adding
        ' CampaignKey 3 resets it to 0. A status of -1 (all active) is not > -1, so it leaves the
        ' value alone.
        Select Case val
            Case Is > -1
                includeOther = 0
        End Select

        val = parmProjectStatusKey
        Select Case val
            Case Is > -1
                includeOther = 0
        End Select

        ' A parent client of 0 or more sets 1. ClientKey is checked only when no parent client is
        ' chosen, and then only a positive key sets 1.
        val = parmParentClientKey
        Select Case val
            Case Is > -1
                includeOther = 1
            Case Else
                val = parmClientKey
                Select Case val
                    Case Is > 0
                        includeOther = 1
                End Select
        End Select

        ' Campaign, division, product and account manager filters come last, so any of them forces
        ' 0 regardless of the client choice.
        val = parmCampaignKey
        Select Case val
            Case Is > -1
                includeOther = 0
        End Select
        val = parmDivisionKey
        Select Case val
            Case Is > -1
                includeOther = 0
        End Select
        val = parmProductKey
        Select Case val
            Case Is > -1
                includeOther = 0
        End Select
        val = parmAccountManagerKey
        Select Case val
            Case Is > -1
                includeOther = 0
        End Select

        'group by the project.
        sqlGroupBy.Append(" group by t.ProjectKey, t.ClientKey")

        ' The timeout is raised before the insert, which scans transactions across the whole date
        ' range.
        db.CommandTimeOut = 300
        db.RemoveParameters(False)
        ' The four builders are joined in SELECT, FROM, WHERE, GROUP BY order to form one insert
        ' statement.
        db.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, False)
        If db.ReturnValue < 0 Then
            appendError("The report could not be run, error: " & db.ReturnValue, "row", "", "")
            Return
        End If

        'Accumulate Select Criteria for report footnote

        'Allocate
        If allocateKey < 5 Then
            ' The footnote text builds up in sb. Each entry is prefixed with ", " once sb is
            ' non-empty, so the first entry has no leading separator.
            sb.Append(IIf(sb.Length > 0, ", ", "") & "Allocated By = " & funcs.GetAllocatedByName(getConditionValueDS("Allocate", 0)))
        End If
        'Start Date
        If CDate(startDate) > #1/2/1900# Then
            ' Start dates at or before 1/2/1900 are treated as open-ended and left out of the
            ' footnote.
            sb.Append(IIf(sb.Length > 0, ", ", "") & "Start Date = " & FormatDate(startDate, culture, 0))
        End If
        'End Date
        If CDate(endDate) < #1/1/2079# Then
            ' End dates at or after 1/1/2079, near the upper limit of SmallDateTime, are likewise
            ' left out.
            sb.Append(IIf(sb.Length > 0, ", ", "") & "End Date = " & FormatDate(endDate, culture, 0))
        End If
        ' Reuses the name fetched in the GL company filter above. A value of -1 adds no footnote
        ' text.
        Select Case parmGLCompanyKey
            Case 0
                sb.Append(IIf(sb.Length > 0, ", ", "") & "Company is blank")
            Case Is > 0
                sb.Append(IIf(sb.Length > 0, ", ", "") & "Company = " & glCompanyName)
        End Select
        Select Case parmOfficeKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Office is blank")
            Case Is > 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Office = " & funcs.GetOfficeName(parmOfficeKey))
        End Select
        Select Case parmProjectTypeKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Project Type is blank")
            Case Is > 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Project Type = " & funcs.GetProjectTypeName(parmProjectTypeKey))
        End Select
        Select Case parmProjectStatusKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Project Status is blank")
            ' Unlike the other filters, the status filter describes -1 and -2 because the delete
            ' step treats them as "active only" and "inactive only", not as "all".
            Case -1 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Project Status all active")
            Case -2 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Project Status all inactive")
            Case Is > 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Project Status = " & funcs.GetProjectStatus(parmProjectStatusKey, False))
        End Select


        Select Case parmParentClientKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Parent Client is blank")
            Case Is > 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Parent Client = " & funcs.GetCompanyName(parmParentClientKey))
        End Select

        Select Case parmCampaignKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Campaign is blank")
            Case Is > 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Campaign = " & funcs.GetCampaignName(parmCampaignKey))
        End Select
        Select Case parmDivisionKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Division is blank")
            Case Is > 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Division = " & funcs.GetClientDivisionName(parmDivisionKey))
        End Select
        Select Case parmProductKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Product is blank")
            Case Is > 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Product = " & funcs.GetClientProductName(parmProductKey))
        End Select
        Select Case parmAccountManagerKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Account Manager is blank")
            Case Is > 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Account Manager = " & funcs.GetUserName(parmAccountManagerKey))
        End Select
        ' A sales person appears in the footnote only for a positive key, although the delete step
        ' also filters on 0.
        If parmSalesPersonKey > 0 Then sb.Append(IIf(sb.Length > 0, ", ", "") & "Sales Person = " & funcs.GetUserName(parmSalesPersonKey))

        Select Case parmProjectClosedKey
            Case 0 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Project is Open")
            Case 1 : sb.Append(IIf(sb.Length > 0, ", ", "") & "Project is Closed")
        End Select

        'Store in global.
        dynamicConditions = sb.ToString

        ''2. Fill in the data elements based on user selection.

        'Save sp parameters used for this report.

        db.RemoveParameters(False)
        ' The procedure receives only the company, date, allocation, include-other and user
        ' settings. The remaining filters are applied afterwards by deleting rows from #tRpt on
        ' the same connection.
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        db.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(parmGLCompanyKey, -1), 0, 0)
        db.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(parmOfficeKey, -1), 0, 0)
        db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate, 0, 0)
        db.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate, 0, 0)
        db.AddParameter("@AllocateBy", SqlDbType.SmallInt, 16, allocateKey, 0, 0)
        ' Passes the 0/1/2 value worked out from the filter checks above.
        db.AddParameter("@IncludeOther", SqlDbType.TinyInt, 16, includeOther, 0, 0)
        db.AddParameter("@UserKey", userKey, 0, 0)
        ' Runs the stored procedure with the parameters just added.
        db.ExecNonQuery("spRptProfitByProjectMulti")

        'Validate the report results. If there was an error that should be shown to the user,
        'it is appended to the Errors collection in the base class so that msg appears on the screen
        If db.ReturnValue < 0 Then
            ' Return values from -1 to -99 are plain error codes. Values of -100 or lower carry a
            ' row count as their negation; for example, -250 gives rowCount 250 for the
            ' too-many-records message, which is shown only if non-empty.
            If db.ReturnValue > -100 Then
                appendError("The report could not be run, error: " & db.ReturnValue, "row", "", "")
            Else
                rowCount = db.ReturnValue * -1
                errMsg = tooManyRecordsMsg("project", "#tRpt", rowCount)
                If Len(errMsg) > 0 Then appendError(errMsg, "row", "", "")
            End If
            Return
        End If

        '3.    Delete unwanted data.

        'Only save tRpt data that matches chosen project type
        val = parmProjectTypeKey
        ' In each DELETE ... FROM below, a #tRpt row is removed only when it joins to the other
        ' table and fails the filter, so rows without a matching tProject or tCompany row survive.
        ' ISNULL(...,0) lets a key of 0 select projects whose value is null.
        Select Case val
            Case Is > -1
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM tProject p (nolock)")
                    .Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
                    .Append(" AND ISNULL(p.ProjectTypeKey, 0) <> " & val)

                End With
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)
        End Select

        'Only save tRpt data that matches chosen project status
        val = parmProjectStatusKey
        Select Case val
            ' Covers -2, -1, 0 and positive keys, so the default of -1 still drops inactive
            ' projects. Only -3 or lower skips the status filter.
            Case Is > -3
                sql = New System.Text.StringBuilder
                Select Case val
                    ' Keeps active projects: rows whose project is inactive or has a null Active
                    ' flag are deleted.
                    Case -1 '-1 active status
                        With sql
                            .Append("DELETE #tRpt")
                            .Append(" FROM tProject p (nolock)")
                            .Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
                            .Append(" AND ISNULL(p.Active, 0) = 0")

                        End With
                        db.ExecNonQuery(CommandType.Text, sql.ToString, False)
                    ' Keeps inactive projects: rows whose project has Active = 1 are deleted.
                    Case -2 'inactive status
                        With sql
                            .Append("DELETE #tRpt")
                            .Append(" FROM tProject p (nolock)")
                            .Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
                            .Append(" AND ISNULL(p.Active, 0) = 1")

                        End With
                        db.ExecNonQuery(CommandType.Text, sql.ToString, False)

                    ' A key of 0 keeps projects with no status, and a positive key keeps that
                    ' status.
                    Case Else ' chosen project status breakdown
                        With sql
                            .Append("DELETE #tRpt")
                            .Append(" FROM tProject p (nolock)")
                            .Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
                            .Append(" AND ISNULL(p.ProjectStatusKey, 0) <> " & val)

                        End With
                        db.ExecNonQuery(CommandType.Text, sql.ToString, False)
                End Select
        End Select

        ' A parent client filter (key 0 or more) keeps the parent's own rows and those of its
        ' child companies. For example, with parent 10, client 10 (a parent company) stays, client
        ' 11 whose ParentCompanyKey is 10 stays, client 12 under parent 20 is deleted, and parent
        ' company 20 is deleted.
        val = parmParentClientKey
        Select Case val
            Case Is > -1

                '3b. Remove all the tRpt records that do not have child clients listed as ParentClientKey
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    ' Step 3b drops rows with no client first, since they cannot belong to any
                    ' parent.
                    .Append(" WHERE ISNULL(#tRpt.ClientKey, 0) = 0")

                End With
                db.RemoveParameters(False)
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)

                '3c. if the Parent Client is selected then remove records where ClientKey <> ParentClient (from tCompany)
                sql = New System.Text.StringBuilder
                ' Step 3c removes clients that are themselves parent companies, other than the
                ' selected one.
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM tCompany c (nolock)")
                    .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                    .Append(" AND #tRpt.ClientKey <> " & val)
                    .Append(" AND c.ParentCompany = 1 ")
                End With
                db.RemoveParameters(False)
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)

                '3d. if the Parent Client is selected then remove records where ClientKey from the tRpt
                'that are not in the tCompany (where ParentCompanyKey = ParentClientKey)
                sql = New System.Text.StringBuilder
                ' Step 3d removes non-parent clients whose ParentCompanyKey differs from the
                ' selected parent. A null key is read as 0.
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM tCompany c (nolock)")
                    .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                    .Append(" AND ISNULL(c.ParentCompanyKey, 0) <> " & val)
                    .Append(" AND c.ParentCompany = 0 ")
                End With
                db.RemoveParameters(False)
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)

                'Only save tRpt data that matches chosen client.
                val = parmClientKey
                ' Inside the parent branch, a chosen client narrows the rows further to that one
                ' client.
                Select Case val
                    Case Is > -1

                        sql = New System.Text.StringBuilder
                        With sql
                            .Append("DELETE #tRpt")
                            .Append(" WHERE ISNULL(#tRpt.ClientKey, 0) <> " & val)

                        End With
                        db.ExecNonQuery(CommandType.Text, sql.ToString, False)
                End Select

            Case Else
                val = parmClientKey
                Select Case val
                    Case Is > -1
                        Select Case val
                            ' ClientKey 0 means "blank client": only rows with no client key are
                            ' kept.
                            Case Is = 0

                                'if client is null then remove all records in #tRpt which have a client key
                                sql = New System.Text.StringBuilder
                                With sql
                                    .Append("DELETE #tRpt")
                                    .Append(" WHERE ISNULL(#tRpt.ClientKey, 0) >  0 ")

                                End With
                                db.ExecNonQuery(CommandType.Text, sql.ToString, False)

                            ' A positive ClientKey keeps only that client's rows.
                            Case Else
                                'Only save tRpt data that matches chosen client.

                                sql = New System.Text.StringBuilder
                                With sql
                                    .Append("DELETE #tRpt")
                                    .Append(" WHERE ISNULL(#tRpt.ClientKey, 0) <> " & val)

                                End With
                                db.ExecNonQuery(CommandType.Text, sql.ToString, False)
                        End Select
                End Select

        End Select

        'Only save tRpt data that matches chosen campaign.
        val = parmCampaignKey
        ' Compares the project's campaign, with a null campaign read as 0, so key 0 keeps projects
        ' without a campaign.
        Select Case val
            Case Is > -1
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM tProject p (nolock)")
                    .Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
                    .Append(" AND ISNULL(p.CampaignKey, 0) <> " & val)

                End With
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)
        End Select

        'Only save tRpt data that matches chosen ClientDivision
        val = parmDivisionKey
        ' Written as DELETE ... FROM #tRpt INNER JOIN, which removes the same rows as the FROM
        ' tProject form above: only rows with a project row whose division differs.
        Select Case val
            Case Is > -1
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM #tRpt")
                    .Append(" INNER JOIN tProject p (nolock) ON #tRpt.ProjectKey = p.ProjectKey")
                    .Append(" WHERE ISNULL(p.ClientDivisionKey, 0) <> " & val)

                End With
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)
        End Select

        'Only save tRpt data that matches chosen Client Product
        val = parmProductKey
        ' Same join pattern as the division filter, applied to the project's client product.
        Select Case val
            Case Is > -1
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM #tRpt")
                    .Append(" INNER JOIN tProject p (nolock) ON #tRpt.ProjectKey = p.ProjectKey")
                    .Append(" WHERE ISNULL(p.ClientProductKey, 0) <> " & val)

                End With
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)
        End Select

        'Only save tRpt data that matches chosen Account Manager
        val = parmAccountManagerKey
        ' Compares p.AccountManager against the chosen key, with a null manager read as 0.
        Select Case val
            Case Is > -1
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM tProject p (nolock)")
                    .Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
                    .Append(" AND ISNULL(p.AccountManager, 0) <> " & val)

                End With
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)
        End Select


        'Only save tRpt data that matches chosen Sales Person
        val = parmSalesPersonKey
        ' The LEFT OUTER JOIN makes rows with no client, or whose client has no sales person,
        ' compare as 0. A positive key therefore deletes those rows too, and key 0 keeps only
        ' them.
        Select Case val
            Case Is > -1
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM #tRpt")
                    .Append(" LEFT OUTER JOIN tCompany c (nolock) ON #tRpt.ClientKey = c.CompanyKey")
                    .Append(" WHERE ISNULL(c.SalesPersonKey, 0) <> " & val)

                End With
                db.RemoveParameters(False)
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)
        End Select

        'Only save tRpt data that matches chosen Closed Status
        val = parmProjectClosedKey
        ' Applies the open/closed choice to p.Closed, with a null flag read as open (0).
        Select Case val
            Case Is > -1
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM tProject p (nolock)")
                    .Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
                    .Append(" AND ISNULL(p.Closed, 0) <> " & val)

                End With
                db.ExecNonQuery(CommandType.Text, sql.ToString, False)
        End Select


        ' Rollup runs a second procedure on the already filtered #tRpt on the same connection,
        ' passing the parent client and client keys as given, including -1.
        If rollupToCampaign Then
            'Save sp parameters used for this report.
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@ParentClientKey", parmParentClientKey, 0, 0)
            db.AddParameter("@ClientKey", parmClientKey, 0, 0)
            db.ExecNonQuery("spRptProfitByCampaignMulti")

        End If
    End Sub

#End Region

End Class
End Namespace
