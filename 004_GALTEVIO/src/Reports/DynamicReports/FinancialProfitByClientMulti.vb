' Runs the "Profitability By Client (Multi)" dynamic report. run creates the #tRpt temp table and
' seeds it with one row per client that has matching transactions in the date range. It then
' creates single-key temp tables and calls spRptProfitByClientMulti. Afterwards it deletes or
' rewrites #tRpt rows for the parent client, sales person, GL company, office and company type
' options. runPlatinum handles a remoting request: it checks the user's report right, copies the
' request parameters into an options object, and passes it with condition XML, report-definition
' XML and a handle to this class to Services.runDynamicReport. All statements in run share one
' connection, which is kept open between commands.
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Xml

Namespace Reports.DynamicReports
''' <summary>
''' Report class whose run override is driven by the reports framework; runPlatinum builds the
''' request that ends up calling it.
''' </summary>
Public Class FinancialProfitByClientMulti
    Inherits GALTEVIO.Reports.Framework.DynamicReportBase


#Region "New Report Framework"

    ''' <summary>
    ''' Executes every step in order on the one DAL. After each major statement, a negative
    ''' d.ReturnValue is turned into a report error and ends the run, so later steps never see a
    ''' half-built #tRpt.
    ''' </summary>
    Public Overrides Sub run(ByRef rptSvc As GALTEVIO.Reports.Framework.Services, ByRef d As GALTEVIO.Framework.DAL)
        Dim rtrn As Long
        Dim errMsg As String
        ' Passed as @IncludeOther; it stays 1 unless a parent client is chosen, which clears it to
        ' 0.
        Dim includeOther As Short = 1
        Dim dynamicConditions As New System.Text.StringBuilder
        Dim startDate As String = u.DBSafe(rptSvc.rptOptions.Item("startDate"))
        Dim endDate As String = u.DBSafe(rptSvc.rptOptions.Item("endDate"))
        Dim client As String = u.DBSafe(rptSvc.rptOptions.Item("client"))
        ' Key options use -1 for "no filter", 0 for "blank" and a positive value for one record,
        ' as the Select Case blocks below show.
        Dim GLCompanyKey As Long = u.OverrideBlank(rptSvc.rptOptions.Item("GLCompanyKey"), -1, "")
        Dim officeKey As Long = u.OverrideBlank(rptSvc.rptOptions.Item("officeKey"), -1, "")
        Dim parentClientKey As Long = u.OverrideBlank(rptSvc.rptOptions.Item("parentClientKey"), -1, "")
        Dim salesPersonKey As Long = u.OverrideBlank(rptSvc.rptOptions.Item("salesPersonKey"), -1, "")
        Dim glBudgetKey As Long = u.OverrideBlank(rptSvc.rptOptions.Item("glBudgetKey"), -1, "")
        Dim glBudgetMonth As Integer = u.OverrideBlank(rptSvc.rptOptions.Item("glBudgetMonth"), -1, "")
        ' The user key defaults to 0, not -1; it feeds the GL company access check and the
        ' @UserKey parameter.
        Dim parentUserKey As Long = u.OverrideBlank(rptSvc.rptOptions.Item("userKey"), 0, "")
        Dim classKey As Long = u.OverrideBlank(rptSvc.rptOptions.Item("classKey"), -1, "")
        Dim companyTypeKey As Long = u.OverrideBlank(rptSvc.rptOptions.Item("CompanyTypeKey"), -1, "")
        ' Sent unchanged as @SubtractCostsBeforeAllocation.
        Dim beforeAlloc As Integer = u.OverrideBlank(rptSvc.rptOptions.Item("SubtractCostsBeforeAllocation"), 0, "")
        ' Read once here and reused by both GL company branches of the filter below.
        Dim restrictGLCompany As Boolean = restrictToGLCompany(d, parentUserKey)

        ' var to format GL Company Name
        Dim selectedGLCompany As String = ""

        'default user fields
        rptSvc.userFields = New [String]() {"ClientKey", "Client", "ClientID", "ClientName", "isnull(GLCompanyKey, 0) as GLCompanyKey", "isnull(OfficeKey, 0) as OfficeKey",
                                            "sum(TotalOverhead) as TotalOverhead", "sum(TotalVALLELOR) as TotalVALLELOR", "sum(TotalHours) as TotalHours",
                                            "sum(TotalLaborCost) as TotalLaborCost", "sum(TotalInvoice) as TotalInvoice", "sum(VALLELORPercent) as VALLELORPercent",
                                            "sum(HoursPercent) as HoursPercent", "sum(LaborCostPercent) as LaborCostPercent", "sum(InvoicePercent) as InvoicePercent",
                                            "sum(InvoiceAmount) as InvoiceAmount", "sum(Overhead50) as Overhead50", "sum(Overhead51) as Overhead51", "sum(Overhead52) as Overhead52",
                                            "sum(InsideLaborCost) as InsideLaborCost", "sum(InsideExpenseCost) as InsideExpenseCost", "sum(LaborHours) as LaborHours",
                                            "sum(Revenue) as Revenue", "sum(TotalLaborCostForAllocation) as TotalLaborCostForAllocation", "sum(TotalInsideCostForAllocation) as TotalInsideCostForAllocation"}

        'default user group by fields
        rptSvc.userGroupBy = New [String]() {"ClientKey", "Client", "ClientID", "ClientName", "GLCompanyKey", "OfficeKey"}

        d.RemoveParameters(False)
        ' Temp tables named with # live only as long as the session that created them. Keeping the
        ' connection open lets #tRpt and the key tables survive across the separate commands and
        ' the stored procedure call.
        d.AutoCloseConnection = False

        sql = New System.Text.StringBuilder
        ' Every column is nullable, so the seed insert below can fill only ClientKey and leave the
        ' rest for later statements.
        sql.Append("create table #tRpt (")
        sql.Append("ClientKey int null")
        sql.Append(",Client nvarchar(250) null")
        sql.Append(",ClientID varchar(50) null")
        sql.Append(",ClientName nvarchar(200) null")
        sql.Append(",CompanyTypeKey int null")
        sql.Append(",CompanyTypeName varchar(50) null")
        sql.Append(",AccountManagerKey int null")
        sql.Append(",AccountManager nvarchar(250) null")
        sql.Append(",ContactOwnerKey int null")
        sql.Append(",CompanyOwner nvarchar(250) null")
        sql.Append(",GLCompanyKey int null")
        sql.Append(",GLCompanyName nvarchar(500) null")
        sql.Append(",OfficeKey int null")
        sql.Append(",OfficeName nvarchar(200) null")
        sql.Append(",ParentClientKey int null")
        sql.Append(",ParentClient nvarchar(250) null")
        sql.Append(",ParentClientDivision varchar(300) null")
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
        sql.Append(",BudgetedRevenue decimal(24,4) null")
        sql.Append(",BudgetedCOGS decimal(24,4) null")
        sql.Append(",BudgetedExpense decimal(24,4) null")
        sql.Append(",SalesPerson nvarchar(300) null")
        sql.Append(",TotalLaborCostForAllocation decimal(24,4) null")
        sql.Append(",TotalInsideCostForAllocation decimal(24,4) null")
        sql.Append(",LaborGross money null")
        sql.Append(",General_CustomFieldKey int null")
        ' Extra calculated columns are appended before the closing parenthesis, so this call must
        ' stay between the last column and the ")".
        rptSvc.addTempTableCalcFields(sql)
        sql.Append(")")
        d.ExecNonQuery(CommandType.Text, sql.ToString, True)
        If d.ReturnValue < 0 Then
            rptSvc.appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
            Return
        End If

#Region "Build Condition Clauses"

        ' The seed statement is assembled from separate select, from, where and group by parts,
        ' then joined at execution.
        sqlSelect = New System.Text.StringBuilder
        sqlFrom = New System.Text.StringBuilder
        sqlWhere = New System.Text.StringBuilder
        sqlGroupBy = New System.Text.StringBuilder

        sqlSelect.Append("insert #tRpt (ClientKey)")
        ' DISTINCT gives one #tRpt row per client, however many transactions that client has.
        sqlSelect.Append(" select distinct t.ClientKey ")

        sqlFrom.Append(" from tTransaction t (nolock) inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey ")

        ' The restriction clause comes first so every later condition can start with "and". When
        ' called through runPlatinum, it is the company key filter on t.
        sqlWhere.Append(" where " & rptSvc.restrictWhereClause)
        ' Both ends are inclusive, so transactions dated exactly on the start or end date are
        ' counted.
        sqlWhere.Append(" and t.TransactionDate >= '" & startDate & "' and t.TransactionDate <= '" & endDate & "'")
        sqlWhere.Append(" and gl.AccountType in (40, 41, 50, 51, 52)")
        sqlWhere.Append(" and gl.CompanyKey = " & rptSvc.companyKey)
        ' Transactions with a null or zero client are skipped, so no blank client row is seeded.
        sqlWhere.Append(" and isnull(t.ClientKey, 0) > 0 ")
        ' A null Overhead flag counts as 0, so only transactions explicitly flagged as overhead
        ' are left out.
        sqlWhere.Append(" And ISNULL(t.Overhead, 0) = 0")

        ' -1 adds no company filter except the user's access list; 0 matches only untagged
        ' transactions; a positive key matches that company.
        val = GLCompanyKey
        Select Case val
            Case -1
                If restrictGLCompany Then
                    ' With no company chosen, a restricted user sees only companies listed for
                    ' them. Untagged transactions become 0 and pass only if 0 is listed.
                    sqlWhere.Append(" AND ISNULL(t.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & parentUserKey & ")")
                End If

            Case 0
                sqlWhere.Append(" and t.GLCompanyKey is null")
            Case Is > 0
                ' ISNULL maps untagged rows to 0, which can never equal a positive key, so they
                ' drop out.
                sqlWhere.Append(" and isnull(t.GLCompanyKey, 0) = " & val)
                If restrictGLCompany Then
                    sqlWhere.Append(" AND ISNULL(t.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & parentUserKey & ")")
                End If

                ' Looks up the chosen company's name and logo, for the condition text and the
                ' report header.
                Dim row As DataRow = f.GetGLCompanyRow(GLCompanyKey)
                selectedGLCompany = u.OverrideNull(row("GLCompanyName"), "")
                rptSvc.glCompanyLogo = u.OverrideNull(row("ReportLogo"), "")
        End Select

        ' Only 0 and positive keys add a clause; -1 leaves the office unfiltered.
        val = officeKey
        Select Case val
            Case Is = 0
                sqlWhere.Append(" and t.OfficeKey is null")
            Case Is > 0
                sqlWhere.Append(" and isnull(t.OfficeKey, 0) = " & val)
        End Select

        val = parentClientKey
        ' A parent client is applied after the stored procedure by deleting rows, not in this
        ' WHERE; here it only switches @IncludeOther off.
        If val > -1 Then includeOther = 0

        val = classKey
        ' Unlike office and GL company, class 0 uses ISNULL, so it matches both null and zero
        ' class keys.
        If classKey <> -1 Then
            sqlWhere.Append(" and ISNULL(t.ClassKey, 0) = " & val)
        End If

        d.CommandTimeOut = 300
        d.RemoveParameters(False)
        Dim strSQLCommand As String
        strSQLCommand = sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString
        ' sqlGroupBy is never appended to, so this runs the select, from and where parts only;
        ' DISTINCT already removes duplicate clients.
        d.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, True)
        If d.ReturnValue < 0 Then
            rptSvc.appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
            Return
        End If

        'set dynamic report conditions for display on report
        If rptSvc.getConditionValueDS("Allocate", 0) < 5 Then dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Allocated By = " & f.GetAllocatedByName(rptSvc.getConditionValueDS("Allocate", 0)))
        ' Each condition is added with a leading ", " only once text exists. For example, start
        ' and end dates plus an office give "Start Date = ..., End Date = ..., Office = ...".
        ' Dates at or outside these bounds are not listed.
        If startDate > New Date(1900, 1, 2) Then dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Start Date = " & u.FormatDate(startDate, rptSvc.culture, 0))
        If endDate < New Date(2079, 1, 1) Then dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "End Date = " & u.FormatDate(endDate, rptSvc.culture, 0))
        ' The display text follows the same -1, 0 and positive meaning used by the filters, so the
        ' text matches what was applied.
        Select Case officeKey
            Case 0
                dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Office is blank")
            Case Is > 0
                dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Office = " & f.GetOfficeName(officeKey))
        End Select
        ' Reuses the name read when the filter was built instead of looking it up again.
        Select Case GLCompanyKey
            Case 0
                dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Company is blank")
            Case Is > 0
                dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Company = " & selectedGLCompany)
        End Select
        ' A parent client of 0 shows as blank. The row removal further down then deletes every
        ' parent-company row and keeps only children with no parent.
        Select Case parentClientKey
            Case 0
                dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Parent Client is blank")
            Case Is > 0
                dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Parent Client = " & f.GetCompanyName(parentClientKey))
        End Select
        ' Sales person and labor budget are listed only for positive keys; 0 and -1 add nothing.
        If salesPersonKey > 0 Then dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Sales Person = " & f.GetUserName(salesPersonKey))
        Select Case classKey
            Case 0
                dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Class is blank")
            Case Is > 0
                dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Class = " & f.GetClassName(classKey))
        End Select
        If glBudgetKey > 0 Then dynamicConditions.Append(IIf(dynamicConditions.Length > 0, ", ", "") & "Labor Budget = " & f.GetGLBudgetName(glBudgetKey))
        ' Stored on the service so the report can show the conditions that were used.
        rptSvc.dynamicConditions = dynamicConditions.ToString

#End Region

        'create temp table to hold GLCOmpanyKeys if any were selected
        d.RemoveParameters(False)
        ' The table is always created, so it exists whether or not a key is inserted.
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
        ' If companyKeys < 0, no values will be inserted into #GLCompanyKeys
        If GLCompanyKey >= 0 Then
            d.RemoveParameters(False)
            ' The option carries a single key, so the table holds at most one row. A key of 0 is
            ' inserted as a real value.
            d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & CStr(GLCompanyKey) & ")", True)
        End If

        'create temp table to hold classkeys if any were selected
        d.RemoveParameters(False)
        ' Same pattern as the GL company table: always created, and given one row only for a class
        ' of 0 or more.
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
        ' If classKeys < 0, no values will be inserted into #classKeys
        If classKey >= 0 Then
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & CStr(classKey) & ")", True)
        End If

        'create temp table to hold officeKeys if any were selected
        d.RemoveParameters(False)
        ' Same pattern for the office key.
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)
        ' If officeKeys < 0, no values will be inserted into #officeKeys
        If officeKey >= 0 Then
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & CStr(officeKey) & ")", True)
        End If

        ' Parameters are cleared so nothing left over from the single-key inserts goes along with
        ' the procedure call.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", rptSvc.companyKey, 0, 0)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate, 0, 0)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate, 0, 0)
        ' The "Allocate" condition is the one written by getCurrentConditionValues and is also
        ' used for the "Allocated By" text.
        d.AddParameter("@AllocateBy", SqlDbType.SmallInt, 16, u.DBValue(rptSvc.getConditionValueDS("Allocate", 0)), 0, 0)
        d.AddParameter("@IncludeOther", SqlDbType.TinyInt, 16, includeOther, 0, 0)
        d.AddParameter("@UserKey", parentUserKey, 0, 0)
        d.AddParameter("@GLBudgetKey", glBudgetKey, 0, 0)
        d.AddParameter("@GLBudgetMonth", u.DBValue(glBudgetMonth, -1), 0, 0)
        d.AddParameter("@SubtractCostsBeforeAllocation", beforeAlloc, 0, 0)
        ' The procedure runs on the same open connection, after #tRpt and the key tables already
        ' exist.
        d.ExecNonQuery("spRptProfitByClientMulti")
        If d.ReturnValue < 0 Then
            ' A return value of -100 or lower is read as a row-count limit. For example, -2500
            ' gives rtrn = 2500, which is passed with the client label to tooManyRecordsMsg.
            If d.ReturnValue <= -100 Then
                rtrn = d.ReturnValue * -1
                ' A blank client label falls back to "client"; otherwise it is lowercased for the
                ' message.
                If Len(client) = 0 Then client = "client" Else client = LCase(client)
                errMsg = rptSvc.tooManyRecordsMsg(client, "#tRpt", rtrn)
                ' The message is appended only if it is not empty, but the run stops either way.
                If Len(errMsg) > 0 Then rptSvc.appendError(errMsg, "row", "", "")
                Return
            End If
            rptSvc.appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
            Return
        Else
            ' remove clients outside the selected parent client
            val = parentClientKey
            ' Keeps only the selected parent client and its children. For example, with
            ' parentClientKey 12, client 12 and children whose ParentCompanyKey is 12 stay, while
            ' parent 7 and children of 7 are deleted.
            If val > -1 Then
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    ' Rows without a client are removed first, because the company joins below
                    ' cannot match them.
                    .Append(" WHERE ISNULL(#tRpt.ClientKey, 0) = 0")
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, .ToString, True)
                End With

                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM tCompany c (nolock)")
                    .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                    .Append(" AND #tRpt.ClientKey <> " & val)
                    ' Deletes every parent company except the selected one. Rows with no matching
                    ' tCompany record are not touched by this inner join.
                    .Append(" AND c.ParentCompany = 1 ")
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, .ToString, True)
                End With

                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM tCompany c (nolock)")
                    .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                    .Append(" AND ISNULL(c.ParentCompanyKey, 0) <> " & val)
                    ' Deletes children attached to a different parent, or to none, since a null
                    ' parent becomes 0.
                    .Append(" AND c.ParentCompany = 0 ")
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, .ToString, True)
                End With
            End If

            'remove non-selected sales people
            If salesPersonKey > 0 Then
                val = salesPersonKey
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" FROM #tRpt")
                    ' A LEFT JOIN means a client with no company record gets SalesPersonKey 0 and
                    ' is also deleted.
                    .Append(" LEFT OUTER JOIN tCompany c (nolock) ON #tRpt.ClientKey = c.CompanyKey")
                    .Append(" WHERE ISNULL(c.SalesPersonKey, 0) <> " & val)
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, .ToString, True)
                End With
            End If

            ' set all GLCompanyKeys to the selected GL Company key
            val = GLCompanyKey
            sql = New System.Text.StringBuilder
            With sql
                ' Every row gets the selected key, even -1. Grouping by GLCompanyKey then yields
                ' one group per client, whatever values the procedure wrote.
                .Append("UPDATE #tRpt SET GLCompanyKey = " & val)
                d.ExecNonQuery(CommandType.Text, .ToString, True)
            End With

            ' set all Office Keys to the selected Office key
            val = officeKey
            sql = New System.Text.StringBuilder
            With sql
                ' Same overwrite for office, so OfficeKey in the grouping does not split a
                ' client's rows.
                .Append("UPDATE #tRpt SET OfficeKey = " & val)
                d.ExecNonQuery(CommandType.Text, .ToString, True)
            End With

            ' remove non-selected company types
            val = companyTypeKey
            ' Type 0 keeps rows whose CompanyTypeKey is null or zero; positive values keep only
            ' that type.
            If val > -1 Then
                sql = New System.Text.StringBuilder
                With sql
                    .Append("DELETE #tRpt")
                    .Append(" WHERE ISNULL(#tRpt.CompanyTypeKey, 0) <> " & val)
                    d.RemoveParameters(False)
                    d.ExecNonQuery(CommandType.Text, .ToString, True)
                End With
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Stops with the prepared response if initialisation fails, and with access denied if the user
    ''' lacks the "usereports" right. Only then is the remote report request built.
    ''' </summary>
    Public Function runPlatinum(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        If Not MyBase.hasRight("usereports", True) Then Return MyBase.setResponseAccessDenied()

        Dim options As New ASObject

        ' Options are copied key by key from the request parameters. run reads them by these
        ' names, so "CompanyTypeKey" must keep its capital C here even though the request
        ' parameter is "companyTypeKey".
        options.Add("officeKey", parms.Item("officeKey"))
        options.Add("classKey", parms.Item("classKey"))
        options.Add("parentClientKey", parms.Item("parentClientKey"))
        options.Add("endDate", parms.Item("endDate"))
        options.Add("client", parms.Item("client"))
        ' The user key comes from the current session, not the request, so the GL company access
        ' check applies to the caller.
        options.Add("userKey", userKey)
        options.Add("glBudgetMonth", parms.Item("glBudgetMonth"))
        options.Add("glBudgetKey", parms.Item("glBudgetKey"))
        options.Add("startDate", parms.Item("startDate"))
        options.Add("salesPersonKey", parms.Item("salesPersonKey"))
        options.Add("GLCompanyKey", parms.Item("GLCompanyKey"))
        options.Add("CompanyTypeKey", parms.Item("companyTypeKey"))


        Dim svc As New GALTEVIO.Reports.Framework.Services

        Dim rRequest As GALTEVIO.Framework.RemoteObjectRequest = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        rRequest.clearParams()
        rRequest.addParam("reportKey", -1)
        rRequest.addParam("reportID", "FinancialProfitByClientMulti")
        rRequest.addParam("exportType", parms.Item("exportType"))
        ' Becomes the first condition of the seed WHERE in run, limiting transactions to the
        ' caller's company.
        rRequest.addParam("restrictWhereClause", "t.CompanyKey = " & companyKey.ToString)
        ' The raw "allocate" parameter is wrapped in condition XML under dsField "Allocate", the
        ' name run reads back.
        rRequest.addParam("currConditions", getCurrentConditionValues(CStr(parms.Item("allocate"))))
        rRequest.addParam("currentReport", getCurrentReport())
        rRequest.addParam("defaultFields", getDefaultFields())
        rRequest.addParam("advancedOptions", getAdvancedOptions())
        rRequest.addParam("options", options)
        Dim rHandle As System.Runtime.Remoting.ObjectHandle
        ' Activator.CreateInstance with an assembly name and a type name returns an ObjectHandle
        ' for this report class from the "WJRpt" assembly. The service uses that handle to run it.
        rHandle = Activator.CreateInstance("WJRpt", "GALTEVIO.Reports.DynamicReports.FinancialProfitByClientMulti")

        Return svc.runDynamicReport(rRequest, rHandle)


    End Function

    ''' <summary>
    ''' Returns True only when the preference value is exactly 1. Any other value, including the 0
    ''' from ISNULL, means no restriction.
    ''' </summary>
    Private Function restrictToGLCompany(ByRef d As GALTEVIO.Framework.DAL, ByVal userKey As Long) As Boolean

        Dim sql As String
        sql = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        sql += " from tUser u (nolock) "
        ' The preference row is taken from the user's owner company when set, otherwise from the
        ' user's own company.
        sql += " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        sql = sql & " Where u.UserKey = " & userKey

        Dim value As Integer
        d.RemoveParameters(False)
        value = d.ExecScalar(System.Data.CommandType.Text, sql)

        If value = 1 Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Fixed presentation settings for the report. The user and security group arrays are left as
    ''' Nothing and the selections empty, and the report is marked not private.
    ''' </summary>
    Private Function getAdvancedOptions() As ASObject
        Dim o As New ASObject

        Dim users() As [Array] = Nothing
        Dim availableSecurityGroups() As [Array] = Nothing

        o.Add("title", "Profitability By Client (Multi)")
        o.Add("titleAlignment", "1")
        o.Add("subTitle", "")
        o.Add("subTitleAlignment", "1")
        o.Add("orientation", "0")
        o.Add("userKey", userKey)
        o.Add("privateReport", "0")
        o.Add("groupBy", "0")
        o.Add("showConditions", "1")
        o.Add("reportGroupKey", "0")
        o.Add("users", users)
        o.Add("availableSecurityGroups", availableSecurityGroups)
        o.Add("selectedSecurityGroups", "")
        o.Add("selectedSecurityGroupsDisplay", "")
        o.Add("name", "Profitability By Client (Multi)")
        o.Add("lockedColumns", "0")
        o.Add("autoExpandGroups", 1)

        Return o
    End Function


    ''' <summary>
    ''' For an input of "2" this builds &lt;FinancialProfitByClientMulti
    ''' LastRun="-1"&gt;&lt;r-1&gt;&lt;condition dsField="Allocate"
    ''' value="2"/&gt;&lt;/r-1&gt;&lt;/FinancialProfitByClientMulti&gt;.
    ''' </summary>
    Private Function getCurrentConditionValues(ByVal value As String) As XmlDocument
        Dim x As New XmlDocument
        Dim rptElem As XmlElement = x.CreateElement("FinancialProfitByClientMulti")
        Dim repAttr As XmlAttribute = x.CreateAttribute("LastRun")
        repAttr.Value = CStr(-1)
        rptElem.Attributes.Append(repAttr)

        Dim rElem As XmlElement = x.CreateElement("r-1")
        Dim cElem As XmlElement = x.CreateElement("condition")

        Dim dsAttr As XmlAttribute = x.CreateAttribute("dsField")
        dsAttr.Value = "Allocate"
        Dim vAttr As XmlAttribute = x.CreateAttribute("value")
        vAttr.Value = value
        cElem.Attributes.Append(dsAttr)
        cElem.Attributes.Append(vAttr)
        rElem.AppendChild(cElem)
        rptElem.AppendChild(rElem)
        x.AppendChild(rptElem)

        Return x
    End Function


    ''' <summary>
    ''' Loads the report definition file from the web application's reports folder. This needs a
    ''' current HTTP context, and XmlDocument.Load throws if the file cannot be read.
    ''' </summary>
    Private Function getCurrentReport() As XmlDocument
        Dim currentReport As New XmlDocument
        Dim path As String = System.Web.HttpContext.Current.Server.MapPath("~\reports\dynamicreports\ProfitByClientMulti.xml")
        currentReport.Load(path)
        Return currentReport
    End Function

    ''' <summary>
    ''' Loads the definition a second time, deep-imports the first child of its first node into a
    ''' new document, and wraps it in a defaultFields element. ImportNode is needed because nodes
    ''' cannot move directly between XmlDocuments.
    ''' </summary>
    Private Function getDefaultFields() As XmlDocument

        Dim xDoc As XmlDocument = getCurrentReport()
        Dim defaultFields As New XmlDocument
        Dim xNode As XmlNode = xDoc.FirstChild.FirstChild
        Dim defFields As XmlElement = defaultFields.CreateElement("defaultFields")
        Dim newNode As XmlNode = defaultFields.ImportNode(xNode, True)
        defFields.AppendChild(newNode)
        defaultFields.AppendChild(defFields)

        Return defaultFields

    End Function



End Class
End Namespace
