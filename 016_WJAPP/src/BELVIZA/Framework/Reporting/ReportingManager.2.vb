' Builds the data for a multi-client profit-and-loss report in a session temp table, #tRpt. First
' it reads the filters from rptOptions and creates the table. Next it inserts one row per client
' that has matching transactions, writes a readable summary of the chosen filters into
' dynamicConditions, and runs spRptProfitByClientMulti. Last it prunes rows by parent client,
' sales person and company type, and stamps the chosen company and office keys on every row. Each
' stage runs only when the previous ReturnValue is not negative; failures are reported through
' appendError, not thrown.
Imports System.Text
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.Reporting
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler
#Region "Global Variables"



#End Region
#Region "Client Select"
    ''' <summary>
    ''' Keys read as -1 mean "no filter". Each later stage is nested in the previous success branch,
    ''' so an early failure leaves #tRpt partly filled and adds one error row.
    ''' </summary>
    Private Sub selectClientPLMultiData()
        Dim returnMax As Long
        Dim msg As String
        ' Set to 0 once a parent client is chosen, then passed to the procedure as @IncludeOther.
        Dim bIncludeOther As Short = 1
        ' Each append adds ", " only when the builder already has text. With AllocateKey 2,
        ' Allocate "Hours" and OfficeKey 0, it builds "Allocated By = Hours, Office is blank".
        Dim otherIncludes As New StringBuilder

        Dim f As New GALTEVIO.Framework.Functions
        Dim startDate As String = DBSafe(rptOptions("StartDate"))
        Dim endDate As String = DBSafe(rptOptions("EndDate"))
        Dim client As String = DBSafe(rptOptions("client"))
        ' -1 from OverrideBlank is the no-filter value. The Select Case blocks below add nothing
        ' for -1, match null for 0, and match the exact key for values above 0. UserKey and
        ' AllocateKey default to 0 instead.
        Dim GLCompanyKey As Long = OverrideBlank(rptOptions("GLCompanyKey"), -1)
        Dim OfficeKey As Long = OverrideBlank(rptOptions("OfficeKey"), -1)
        Dim ParentClientKey As Long = OverrideBlank(rptOptions("ParentClientKey"), -1)
        Dim SalesPersonKey As Long = OverrideBlank(rptOptions("SalesPersonKey"), -1)
        Dim GLBudgetKey As Long = OverrideBlank(rptOptions("GLBudgetKey"), -1)
        Dim GLBudgetMonth As Integer = OverrideBlank(rptOptions("GLBudgetMonth"), -1)
        Dim UserKey As Long = OverrideBlank(rptOptions("UserKey"), 0)
        Dim ClassKey As Long = OverrideBlank(rptOptions("ClassKey"), -1)
        Dim iCompanyTypeKey As Long = OverrideBlank(rptOptions("CompanyTypeKey"), -1)
        Dim AllocateKey As Long = OverrideBlank(rptOptions("AllocateKey"), 0)
        Dim sAllocate As String = DBSafe(rptOptions("Allocate"))

        ' Checked only when GLCompanyKey is -1, to limit an unfiltered run to the user's GL
        ' companies.
        Dim bRestrictToUserGLCompanyAccess As Boolean = restrictToGLCompany(d, UserKey)

        Dim sGLCompanyName As String = ""
        Dim objGLCompany As DataRow

        ' Money and percentage columns are wrapped in sum(). Every plain column must also appear
        ' in userGroupBy, or the grouped query is invalid SQL.
        userFields = New String() {"ClientKey", "Client", "ClientID", "ClientName" _
                , "isnull(GLCompanyKey, 0) as GLCompanyKey" _
                , "isnull(OfficeKey, 0) as OfficeKey" _
                , "sum(TotalOverhead) as TotalOverhead" _
                , "sum(TotalVALLELOR) as TotalVALLELOR" _
                , "sum(TotalHours) as TotalHours" _
                , "sum(TotalLaborCost) as TotalLaborCost" _
                , "sum(TotalInvoice) as TotalInvoice" _
                , "sum(VALLELORPercent) as VALLELORPercent" _
                , "sum(HoursPercent) as HoursPercent" _
                , "sum(LaborCostPercent) as LaborCostPercent" _
                , "sum(InvoicePercent) as InvoicePercent" _
                , "sum(InvoiceAmount) as InvoiceAmount" _
                , "sum(Overhead50) as Overhead50" _
                , "sum(Overhead51) as Overhead51" _
                , "sum(Overhead52) as Overhead52" _
                , "sum(InsideLaborCost) as InsideLaborCost" _
                , "sum(InsideExpenseCost) as InsideExpenseCost" _
                , "sum(LaborHours) as LaborHours" _
                , "sum(Revenue) as Revenue" _
            }
        ' Lists the non-aggregated columns of userFields; keep the two arrays in step when adding
        ' columns.
        userGroupBy = New String() {"ClientKey", "Client", "ClientID", "ClientName", "GLCompanyKey", "OfficeKey"}

        'get the report data
        d.RemoveParameters()
        ' #tRpt is a session-scoped temp table, so every later statement must run in the session
        ' that created it. This setting is changed before the table is created.
        d.AutoCloseConnection = False

        sql = New StringBuilder
        ' Every column is nullable because the first insert fills only ClientKey. Later statements
        ' here use ClientKey, CompanyTypeKey, GLCompanyKey and OfficeKey by name.
        sql.Append("create table #tRpt (")
        sql.Append("ClientKey int null")
        sql.Append(",Client varchar(250) null")
        sql.Append(",ClientID varchar(50) null")
        sql.Append(",ClientName varchar(200) null")
        sql.Append(",CompanyTypeKey int null")
        sql.Append(",CompanyTypeName varchar(50) null")
        sql.Append(",AccountManagerKey int null")
        sql.Append(",AccountManager varchar(250) null")
        sql.Append(",ContactOwnerKey int null")
        sql.Append(",CompanyOwner varchar(250) null")
        sql.Append(",GLCompanyKey int null")
        sql.Append(",GLCompanyName varchar(500) null")
        sql.Append(",OfficeKey int null")
        sql.Append(",OfficeName varchar(200) null")
        sql.Append(",ParentClientKey int null")
        sql.Append(",ParentClient varchar(250) null")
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

        'Temp columns
        addTempTableCalcFields(sql)

        sql.Append(")")
        d.ExecNonQuery(CommandType.Text, sql.ToString)
        ' A negative ReturnValue is treated as failure; the error is reported and nothing else
        ' runs.
        If d.ReturnValue < 0 Then
            Me.appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row")
        Else
            sqlSelect = New StringBuilder
            sqlFrom = New StringBuilder
            sqlWhere = New StringBuilder
            sqlGroupBy = New StringBuilder

            'set the where clause used to restrict the data
            restrictWhereClause = buildRestrictClause(rptDef, parms("restrictOptions"))

            ' Only distinct client keys are inserted, giving one row per client; the other columns
            ' are left null here.
            sqlSelect.Append("insert #tRpt (ClientKey)")
            sqlSelect.Append(" select distinct t.ClientKey")

            sqlFrom.Append(" from tTransaction t (nolock) inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey ")

            ' restrictWhereClause comes first so that each literal clause after it can start with
            ' " and".
            sqlWhere.Append(" where " & restrictWhereClause)
            sqlWhere.Append(" and t.TransactionDate >= @StartDate and t.TransactionDate <= @EndDate")
            sqlWhere.Append(" and gl.AccountType in (40, 41, 50, 51, 52)")
            sqlWhere.Append(" and gl.CompanyKey = " & companyKey)
            ' Drops transactions with no client or with a nonzero Overhead flag; a null flag
            ' counts as 0 and is kept.
            sqlWhere.Append(" and isnull(t.ClientKey, 0) > 0 and ISNULL(t.Overhead, 0) = 0")

            val = GLCompanyKey

            ' For -1 with access restriction, ISNULL maps a null company to 0, so it matches only
            ' if 0 is in the user's access list. For 0, only null companies match. For a positive
            ' key, the company's name and logo are also loaded for the report header.
            Select Case val
                Case -1
                    'If we are restricting to the GLCompanies that the user has access to then add the sql to limit.
                    If bRestrictToUserGLCompanyAccess Then sqlWhere.Append(" AND ISNULL(t.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & UserKey & ")")
                Case 0
                    sqlWhere.Append(" and t.GLCompanyKey is null")
                Case Is > 0
                    sqlWhere.Append(" and isnull(t.GLCompanyKey, 0) = " & val)
                    objGLCompany = f.GetGLCompanyRow(GLCompanyKey)
                    sGLCompanyName = OverrideNull(objGLCompany("GLCompanyName"), "")
                    glCompanyLogo = OverrideNull(objGLCompany("ReportLogo"), "")
            End Select

            val = OfficeKey

            ' There is no -1 case, so an unset office adds no clause.
            Select Case val
                Case 0
                    sqlWhere.Append(" and t.OfficeKey is null")
                Case Is > 0
                    sqlWhere.Append(" and isnull(t.OfficeKey, 0) = " & val)
            End Select

            val = ParentClientKey
            ' A parent client adds no SQL filter here. It only clears bIncludeOther; the actual
            ' pruning happens after the procedure runs.
            If val > -1 Then bIncludeOther = 0
            val = ClassKey

            ' Any value other than -1, including 0, filters by class. As with company and
            ' office, a class key of 0 matches null.
            If ClassKey <> -1 Then sqlWhere.Append(" and isnull(t.ClassKey, 0) = " & val)

            ' The timeout is raised before both the client insert and the procedure call.
            d.CommandTimeOut = 300

            ' Only the two dates are bound as parameters; every other filter value is concatenated
            ' into the SQL text.
            d.RemoveParameters()
            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate)
            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate)

            Dim statement As String = sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString

            d.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString)

            If d.ReturnValue < 0 Then
                Me.appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row")
            Else
                ' Allocation is described only for keys below 5. For example, AllocateKey 5 with
                ' any Allocate text adds nothing.
                If AllocateKey < 5 Then otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Allocated By = " & sAllocate)
                ' The bounds 1/1/1900 and 1/1/2079 count as unset, so an open-ended range
                ' describes only the end that was set.
                If startDate > #1/1/1900# Then otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Start Date = " & FormatDate(startDate, culture))
                If endDate < #1/1/2079# Then otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "End Date = " & FormatDate(endDate, culture))

                'Other selections.
                Select Case OfficeKey
                    Case 0
                        otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Office is blank")
                    Case Is > 0
                        otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Office = " & f.GetOfficeName(OfficeKey))
                End Select

                Select Case GLCompanyKey
                    Case 0
                        otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Company is blank")
                    Case Is > 0
                        otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Company = " & sGLCompanyName)
                End Select

                Select Case ParentClientKey
                    Case 0
                        otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Parent Client is blank")
                    Case Is > 0
                        otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Parent Client = " & f.GetCompanyName(ParentClientKey))
                End Select

                If SalesPersonKey > 0 Then otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Sales Person = " & f.GetUserName(SalesPersonKey))

                Select Case ClassKey
                    Case 0
                        otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Class is blank")
                    Case Is > 0
                        otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Class = " & f.GetClassName(ClassKey))
                End Select

                If GLBudgetKey > 0 Then otherIncludes.Append(IIf(otherIncludes.Length > 0, ", ", "") & "Labor Budget = " & f.GetGLBudgetName(GLBudgetKey))


                ' Stores the finished filter description in a shared field for use outside this
                ' method.
                dynamicConditions = otherIncludes.ToString
                d.RemoveParameters()

                ' GLCompanyKey, OfficeKey, ClassKey and GLBudgetMonth go through DBValue with -1,
                ' the same no-filter value used above. The dates are bound again because the
                ' parameters were cleared.
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(GLCompanyKey, -1))
                d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(OfficeKey, -1))
                d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(ClassKey, -1))
                d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate)
                d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate)
                d.AddParameter("@AllocateBy", SqlDbType.SmallInt, 16, AllocateKey)
                d.AddParameter("@IncludeOther", SqlDbType.TinyInt, 16, bIncludeOther)
                d.AddParameter("@UserKey", UserKey)
                d.AddParameter("@GLBudgetKey", GLBudgetKey)
                d.AddParameter("@GLBudgetMonth", DBValue(GLBudgetMonth, -1))

                ' The branch below depends on the return value of this call.
                d.ExecNonQuery("spRptProfitByClientMulti")

                If d.ReturnValue < 0 Then
                    ' A value of -100 or lower reports too many records, with the count given as
                    ' the negated value. For example, -250 gives returnMax 250.
                    If d.ReturnValue <= -100 Then
                        returnMax = d.ReturnValue * -1
                        ' A blank client label becomes "client"; any other label is lowercased
                        ' before it goes into the message.
                        If Len(client) = 0 Then
                            client = "client"
                        Else
                            client = LCase(client)
                        End If

                        msg = tooManyRecordsMsg(client, "#tRpt", returnMax)
                        If Len(msg) > 0 Then appendError(msg, "row")
                    Else
                        appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row")
                    End If
                Else
                    val = ParentClientKey
                    ' The three deletes keep only the chosen parent and its children. With val 12:
                    ' client 12 (a parent) stays; client 30 with ParentCompanyKey 12 stays; client
                    ' 31 with ParentCompanyKey 7 is removed; another parent, 40, is removed.
                    If val > -1 Then
                        'If we are doing a specific parent client then we aren't interested in other parent clients.
                        sql = New StringBuilder
                        With sql
                            ' Removes rows with a null or zero client, matching the cleared
                            ' bIncludeOther flag.
                            .Append("DELETE #tRpt")
                            .Append(" WHERE ISNULL(#tRpt.ClientKey, 0) = 0")
                        End With

                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, sql.ToString)

                        sql = New StringBuilder
                        With sql
                            ' Inner-joins to tCompany, so rows whose ClientKey has no company
                            ' record survive both this delete and the next one.
                            .Append("DELETE #tRpt")
                            .Append(" FROM tCompany c (nolock)")
                            .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                            .Append(" AND #tRpt.ClientKey <> " & val)
                            .Append(" AND c.ParentCompany = 1 ")
                        End With

                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, sql.ToString)

                        sql = New StringBuilder
                        With sql
                            .Append("DELETE #tRpt")
                            .Append(" FROM tCompany c (nolock)")
                            .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                            ' ISNULL makes a child with no parent key compare as 0, so it is
                            ' removed whenever val is above 0.
                            .Append(" AND ISNULL(c.ParentCompanyKey, 0) <> " & val)
                            .Append(" AND c.ParentCompany = 0 ")
                        End With

                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, sql.ToString)
                    End If

                    'Restrict to client's SalesPerson if a SalesPerson is selected.
                    If SalesPersonKey > 0 Then
                        val = SalesPersonKey
                        sql = New StringBuilder
                        With sql
                            .Append("DELETE #tRpt")
                            .Append(" FROM #tRpt")
                            ' With the LEFT OUTER JOIN, a row with no company record has a null
                            ' SalesPersonKey, which becomes 0 and so differs from val. Those rows
                            ' are deleted too.
                            .Append(" LEFT OUTER JOIN tCompany c (nolock) ON #tRpt.ClientKey = c.CompanyKey")
                            .Append(" WHERE ISNULL(c.SalesPersonKey, 0) <> " & val)
                        End With

                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, sql.ToString)
                    End If

                    'Now add the company key.
                    val = GLCompanyKey
                    sql = New StringBuilder
                    With sql
                        ' Every remaining row gets the option value, including -1 when no company
                        ' was chosen, so the grouping columns are the same on every row.
                        .Append("UPDATE #tRpt SET GLCompanyKey = " & val)
                    End With

                    d.ExecNonQuery(CommandType.Text, sql.ToString)

                    'Now add the office key
                    val = OfficeKey
                    sql = New StringBuilder
                    With sql
                        ' Same as the company key: every row gets the option value, -1 when no
                        ' office was chosen.
                        .Append("UPDATE #tRpt SET OfficeKey = " & val)
                    End With

                    d.ExecNonQuery(CommandType.Text, sql.ToString)

                    'Now restrict to company type.
                    val = iCompanyTypeKey
                    ' Only positive type keys filter here; 0 and -1 leave the table unchanged.
                    If val > 0 Then
                        sql = New StringBuilder
                        With sql
                            .Append("DELETE #tRpt")
                            ' ISNULL makes rows with a null CompanyTypeKey compare as 0, so they
                            ' are removed whenever a type is chosen.
                            .Append(" WHERE ISNULL(#tRpt.CompanyTypeKey, 0) <> " & val)
                        End With

                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, sql.ToString)
                    End If
                End If
            End If
        End If
    End Sub

#End Region
End Class
End Namespace
