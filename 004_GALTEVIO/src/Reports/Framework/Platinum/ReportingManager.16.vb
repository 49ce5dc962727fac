' Builds the working data for a multi-company profit-by-client report on one open database
' session. The method reads filter choices from rptOptions and loads the chosen GL company, class
' and office keys into session temp tables. It then creates #tRpt with its fixed, calculated and
' custom columns and seeds it with one row per client that has qualifying transactions. Next it
' runs spRptProfitByClientMulti on that session and records a readable line for each active filter
' through addCondDisplay. Last, it deletes #tRpt rows that fail the parent client, owner, sales
' person, manager and company type filters. ToSafeKeyList cleans each comma-separated key list
' before it is spliced into SQL text.
Imports com.TheSilentGroup.Fluorine
Imports System.Text


Namespace Reports.Framework.Platinum

   Partial Public Class ReportingManager
      Inherits GALTEVIO.Framework.RemoteObjectHandler
      ''' <summary>
      ''' Data-access object for every statement in the method, so the temp tables created here live
      ''' in its session and stay visible to later commands only while its connection stays open.
      ''' </summary>
      Private cn As GALTEVIO.Framework.DAL = d

#Region "< ProfitByClient Methods >"
      ''' <summary>
      ''' A negative ReturnValue after creating #tRpt, after the seed insert or after the procedure
      ''' stops the method after appendError. The post-procedure deletes therefore run only when all
      ''' three succeed.
      ''' </summary>
      Private Sub selectClientPLMultiData()
         Dim msg As String
         Dim maxRecords As Long
         ' Starts at 1 and drops to 0 once any parent client filter is chosen; it is sent to the
         ' procedure as @IncludeOther.
         Dim includeOther As Short = 1
         Dim x As New GALTEVIO.Framework.Functions
         Dim startDate As String = DBSafe(rptOptions("StartDate"))
         Dim endDate As String = DBSafe(rptOptions("EndDate"))
         Dim client As String = DBSafe(rptOptions("client"))
         ' -1 marks no parent client chosen, 0 asks for clients with a blank parent, and a
         ' positive value names one parent; the display and delete steps below branch on these
         ' three cases.
         Dim parentClientKey As Long = OverrideBlank(rptOptions("ParentClientKey"), -1, "")
         Dim salesPersonKey As Long = OverrideBlank(rptOptions("SalesPersonKey"), -1, "")
         Dim accountManagerKey As Long = OverrideBlank(rptOptions("AccountManagerKey"), -1, "")
         Dim projectManagerKey As Long = OverrideBlank(rptOptions("ProjectManagerKey"), -1, "")
         Dim companyOwnerKey As Long = OverrideBlank(rptOptions("CompanyOwnerKey"), -1, "")
         Dim GLBudgetKey As Long = OverrideBlank(rptOptions("GLBudgetKey"), -1, "")
         Dim GLBudgetMonthKey As Integer = OverrideBlank(rptOptions("BudgetMonthKey"), -1, "")
         ' Defaults to 1 and is listed as a condition only when greater than one.
         Dim GLBudgetMonthCount As Integer = OverrideBlank(rptOptions("BudgetMonthCount"), 1, "")
         Dim userKey As Long = OverrideBlank(rptOptions("UserKey"), 0, "")
         Dim companyTypeKey As Long = OverrideBlank(rptOptions("CompanyTypeKey"), 0, "")
         Dim subtractCostsBeforeAllocation As Integer = OverrideBlank(rptOptions("SubtractCostsBeforeAllocation"), 0, "")
         Dim GLCompanyKeysList As String = OverrideBlank(rptOptions("GLCompanyKeys"), "")
         Dim officeList As String = OverrideBlank(rptOptions("OfficeKeys"), "")
         Dim classList As String = OverrideBlank(rptOptions("ClassKeys"), "")
         Dim includeAllBudgetClients As Integer = OverrideBlank(rptOptions("IncludeAllBudgetClients"), 0, "")
         Dim parentCompanyKeysList As String = OverrideBlank(rptOptions("ParentClientKeys"), "")
         ' Values below 5 make the Allocate text appear in the condition list.
         Dim allocateBy As Long = OverrideBlank(rptOptions("AllocateKey"), 0, "")
         Dim allocate As String = DBSafe(rptOptions("Allocate"))
         Dim restrictGLCompany As Boolean = restrictToGLCompany(cn, userKey)
         Dim parentCompaniesFormatted As String = ""
         Dim glCompaniesFormatted As String = ""
         Dim officeNames As String = ""
         Dim classNames As String = ""
         ' Column list for the user-facing query: identity columns plus sums of the numeric
         ' columns, with null GL company and office keys shown as 0. userGroupBy must name every
         ' non-aggregated column so the sums roll up to one row per client, GL company and office.
         userFields = New String() {"ClientKey", "Client", "ClientID", "ClientName", "isnull(GLCompanyKey, 0) as GLCompanyKey", "isnull(OfficeKey, 0) as OfficeKey", _
            "sum(LaborGross) as LaborGross", "sum(TotalOverhead) as TotalOverhead", "sum(TotalVALLELOR) as TotalVALLELOR", _
            "sum(TotalHours) as TotalHours", "sum(TotalLaborCost) as TotalLaborCost", "sum(TotalInvoice) as TotalInvoice", _
            "sum(VALLELORPercent) as VALLELORPercent", "sum(HoursPercent) as HoursPercent", "sum(LaborCostPercent) as LaborCostPercent", _
            "sum(InvoicePercent) as InvoicePercent", "sum(InvoiceAmount) as InvoiceAmount", _
            "sum(Overhead50) as Overhead50", "sum(Overhead51) as Overhead51", "sum(Overhead52) as Overhead52", _
            "sum(InsideLaborCost) as InsideLaborCost", "sum(InsideExpenseCost) as InsideExpenseCost", _
            "sum(LaborHours) as LaborHours", "sum(Revenue) as Revenue", _
            "sum(TotalLaborCostForAllocation) as TotalLaborCostForAllocation", "sum(TotalInsideCostForAllocation) as TotalInsideCostForAllocation"}
         userGroupBy = New String() {"ClientKey", "Client", "ClientID", "ClientName", "GLCompanyKey", "OfficeKey"}

         ' Turns the parent key list into display text, e.g. '3,7' gives the two company names
         ' each followed by ', ', and the last two characters are then cut off.
         If parentCompanyKeysList.Length > 0 Then
            ' format the company list
            Dim thisArray() As String = parentCompanyKeysList.Split(",")
            For i As Integer = 0 To thisArray.Length - 1
               parentCompaniesFormatted = parentCompaniesFormatted & x.GetCompanyName(CLng(thisArray(i))) & ", "
            Next
            parentCompaniesFormatted = parentCompaniesFormatted.Substring(0, parentCompaniesFormatted.Length - 2)
         End If

         ' build a temp table of gl companies to filter on
         cn.RemoveParameters(False)
         ' Keeps the connection open between statements; SQL Server drops a # temp table when its
         ' session ends, so closing here would lose #GLCompanyKeys, #ClassKeys, #OfficeKeys and
         ' #tRpt before the procedure and the deletes use them.
         cn.AutoCloseConnection = False
         ' Created even when no GL companies are chosen, so the table exists for the rest of the
         ' session either way.
         cn.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
         If GLCompanyKeysList <> "" Then
            ' save gl companies into the temp table
            Dim thisArray() As String = GLCompanyKeysList.Split(",")
            Dim intGLCompany As Long
            For i As Integer = 0 To thisArray.Length - 1
               ' only add it to the display array and the where clause if it is NOT blank
               intGLCompany = OverrideBlank(thisArray(i), 0, "")
               ' Each item maps three ways: a positive key is inserted and named, 0 only adds 'Is
               ' Blank' to the display, and a negative value is dropped. For '0,12' the table gets
               ' 12, the display reads 'Is Blank, ' plus the name of 12, and the WHERE clause
               ' below uses IN (0,12) so transactions with no GL company still match.
               If intGLCompany > 0 Then
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & intGLCompany.ToString & ")", True)
                  glCompaniesFormatted = glCompaniesFormatted & x.GetGLCompanyName(CLng(thisArray(i))) & ", "
               ElseIf intGLCompany = 0 Then
                  glCompaniesFormatted = glCompaniesFormatted & "Is Blank, "
               End If
            Next
            ' The length check avoids a negative Substring length when every item was negative and
            ' nothing was appended.
            If glCompaniesFormatted.Length > 0 Then glCompaniesFormatted = glCompaniesFormatted.Substring(0, glCompaniesFormatted.Length - 2)
         End If

         ' build a temp table of Classes to filter on
         cn.RemoveParameters(False)
         cn.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
         If classList <> "" Then
            ' save classes into the temp table
            Dim thisArray() As String = classList.Split(",")
            Dim intClassKey As Long
            For i As Integer = 0 To thisArray.Length - 1
               ' only add it to the display array and the where clause if it is NOT blank
               intClassKey = OverrideBlank(thisArray(i), 0, "")
               ' Same three-way handling as the GL company loop: positive keys go into #ClassKeys,
               ' 0 shows as 'Is Blank', negatives are skipped.
               If intClassKey > 0 Then
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & intClassKey.ToString & ")", True)
                  classNames = classNames & x.GetClassName(CLng(thisArray(i))) & ", "
               ElseIf intClassKey = 0 Then
                  classNames = classNames & "Is Blank, "
               End If
            Next
            If classNames.Length > 0 Then classNames = classNames.Substring(0, classNames.Length - 2)
         End If

         ' build a temp table of office's to filter on
         cn.RemoveParameters(False)
         cn.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)
         If officeList <> "" Then
            ' save offices into the temp table
            Dim thisArray() As String = officeList.Split(",")
            Dim intOfficeKey As Long
            For i As Integer = 0 To thisArray.Length - 1
               ' only add it to the display array and the where clause if it is NOT blank
               intOfficeKey = OverrideBlank(thisArray(i), 0, "")
               ' Same three-way handling again, for #OfficeKeys and the office display text.
               If intOfficeKey > 0 Then
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & intOfficeKey.ToString & ")", True)
                  officeNames = officeNames & x.GetOfficeName(CLng(thisArray(i))) & ", "
               ElseIf intOfficeKey = 0 Then
                  officeNames = officeNames & "Is Blank, "
               End If
            Next
            If officeNames.Length > 0 Then officeNames = officeNames.Substring(0, officeNames.Length - 2)
         End If

         ' Clears parameters left from the inserts and reasserts the open connection before #tRpt
         ' is built.
         cn.RemoveParameters(False)
         cn.AutoCloseConnection = False
         ' create the temp table
         ' custom fields are added to this table because this stored procedure does not fill the table that is created.
         ' the custom fields then need to exist so that we can update them later
         sql = New StringBuilder
         ' The delete filters below read ClientKey, AccountManagerKey, ProjectManagerKey and
         ' CompanyTypeKey from this table, so renaming those columns breaks them.
         sql.Append("create table #tRpt (")
         sql.Append("ClientKey int null")
         sql.Append(",Client nvarchar(275) null")
         sql.Append(",ClientID varchar(75) null")
         sql.Append(",ClientName nvarchar(200) null")
         sql.Append(",CompanyTypeKey int null")
         sql.Append(",CompanyTypeName nvarchar(50) null")
         sql.Append(",AccountManagerKey int null")
         sql.Append(",AccountManager nvarchar(250) null")
         sql.Append(",ProjectManagerKey int null")
         sql.Append(",ProjectManager nvarchar(250) null")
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

         ' Both helpers append more column definitions to the same builder, so they must run after
         ' the fixed columns and before the closing parenthesis.
         addTempTableCalcFields(sql)
         addTempTableCustomFields(sql)

         sql.Append(")")
         cn.ExecNonQuery(CommandType.Text, sql.ToString, True)

         ' Stopping here keeps the seed insert and the procedure from running against a #tRpt that
         ' was never created.
         If cn.ReturnValue < 0 Then
            appendError("The report could not be run, error: " & cn.ReturnValue, "row", "", "")
            Exit Sub
         End If

         sqlSelect = New StringBuilder
         sqlFrom = New StringBuilder
         sqlWhere = New StringBuilder
         sqlGroupBy = New StringBuilder

         ' The restrict clause follows WHERE directly and is followed by AND, so it must be a
         ' complete predicate on its own.
         restrictWhereClause = buildRestrictClause(rptDef, parms("restrictOptions"))

         ' Seeds one row per client through DISTINCT; every other #tRpt column stays null at this
         ' point.
         sqlSelect.Append("insert #tRpt (ClientKey)")
         sqlSelect.Append(" select distinct t.ClientKey ")

         sqlFrom.Append(" from tTransaction t (nolock) inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey ")
         sqlWhere.Append(" where " & restrictWhereClause)
         sqlWhere.Append(" and t.TransactionDate >= @StartDate and t.TransactionDate <= @EndDate")
         ' Only transactions in the date range, on GL accounts of the listed types belonging to
         ' companyKey, with a positive client and a zero or null Overhead flag, qualify.
         sqlWhere.Append(" and gl.AccountType in (40, 41, 50, 51, 52)")
         sqlWhere.Append(" and gl.CompanyKey = " & companyKey)
         sqlWhere.Append(" and isnull(t.ClientKey, 0) > 0")
         sqlWhere.Append(" and ISNULL(t.Overhead, 0) = 0")

         ' ISNULL(...,0) lets a 0 in the list match transactions with no key, in line with the 'Is
         ' Blank' display entries; ToSafeKeyList drops anything non-numeric before it reaches the
         ' SQL text.
         If GLCompanyKeysList.Length > 0 Then sqlWhere.Append(" and ISNULL(t.GLCompanyKey, 0) IN (" & ToSafeKeyList(GLCompanyKeysList) & ")")
         If officeList.Length > 0 Then sqlWhere.Append(" and ISNULL(t.OfficeKey, 0) IN (" & ToSafeKeyList(officeList) & ")")
         If classList.Length > 0 Then sqlWhere.Append(" and ISNULL(t.ClassKey, 0) IN (" & ToSafeKeyList(classList) & ")")

         ' tCompany is joined only when this filter needs it, keeping the seed query to
         ' transactions and GL accounts otherwise.
         If parentCompanyKeysList.Length > 0 Then
            sqlFrom.Append(" inner join tCompany c (nolock) on t.ClientKey = c.CompanyKey ")
            sqlWhere.Append(" and ISNULL(c.ParentCompanyKey, 0) IN (" & ToSafeKeyList(parentCompanyKeysList) & ")")
         End If

         ' if the user has chosen a client group then process
         If (parentClientKey > -1) Then
            ' if any company other than NO CLIENT then
            val = parentClientKey
            If (val > -1) Then
               includeOther = 0
            End If
         Else
            If parentCompanyKeysList.Length > 0 Then
               includeOther = 0
            End If
         End If

         ' Splitting an empty string yields one empty item, so the inner check is what stops a
         ' lookup when no GL company was chosen. The logo is set only for exactly one company,
         ' e.g. '5' but not '5,6'.
         Dim arrCompanies() As String = GLCompanyKeysList.Split(",")
         If arrCompanies.Length = 1 Then
            If arrCompanies(0) <> "" Then
               Dim drGLCompany As System.Data.DataRow = x.GetGLCompanyRow(CLng(arrCompanies(0)))
               If Not IsNothing(drGLCompany) Then
                  glCompanyLogo = OverrideNull(drGLCompany("ReportLogo"), "")
               End If
            End If
         End If

         ' The longer timeout is set before the seed insert and the procedure call that follow.
         cn.CommandTimeOut = 300
         cn.RemoveParameters(False)
         ' Dates are bound as SmallDateTime parameters while key lists are spliced into the text,
         ' which is why those lists pass through ToSafeKeyList.
         cn.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate, 0, 0)
         cn.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate, 0, 0)
         Dim sqlExec As String = sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString
         cn.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, True)

         If cn.ReturnValue < 0 Then
            appendError("The report could not be run, error: " & cn.ReturnValue, "row", "", "")
            Exit Sub
         End If

         ' if we're not allocating by period, then display the allocate by condition
         If allocateBy < 5 Then
            addCondDisplay("Allocated By = " & allocate)
         End If

         ' display the date range condition if resctricting the date range 

         If startDate > #1/2/1900# Then addCondDisplay("Start Date = " & FormatDate(startDate, culture, 0))
         If endDate < #1/1/2079# Then addCondDisplay("End Date = " & FormatDate(endDate, culture, 0))

         If glCompaniesFormatted.Length > 0 Then addCondDisplay("Company = " & glCompaniesFormatted)
         ' 0 shows nothing, -1 shows the no-client text, and a positive key shows the type name;
         ' the same value drives the company type delete at the end.
         If companyTypeKey > 0 Then
            addCondDisplay("Company Type = " & x.GetCompanyTypeName(companyTypeKey))
         ElseIf companyTypeKey = -1 Then
            addCondDisplay("Company Type = - NONE - No Client Specified")
         End If
         If companyOwnerKey > 0 Then addCondDisplay("Company Owner = " & x.GetUserName(companyOwnerKey))
         If salesPersonKey > 0 Then addCondDisplay("Sales Person = " & x.GetUserName(salesPersonKey))
         If accountManagerKey > 0 Then addCondDisplay("Account Manager = " & x.GetUserName(accountManagerKey))
         If projectManagerKey > 0 Then addCondDisplay("Project Manager = " & x.GetUserName(projectManagerKey))
         If officeNames.Length > 0 Then addCondDisplay("Office = " & officeNames)

         ' A parent list takes precedence over the single key; with no list, -1 adds no line.
         If parentCompanyKeysList.Length > 0 Then
            addCondDisplay("Parent Client = " & parentCompaniesFormatted)          ' spurce data should already be formatted to when the user picked the items
         Else
            Select Case parentClientKey
               Case 0
                  addCondDisplay("Parent Client Is blank")
               Case Is > 0
                  addCondDisplay("Parent Client = " & x.GetCompanyName(parentClientKey))
            End Select
         End If

         If classNames.Length > 0 Then addCondDisplay("Class = " & classNames)

         If GLBudgetKey > 0 Then addCondDisplay("Labor Budget = " & x.GetGLBudgetName(GLBudgetKey))
         ' MonthName takes 1 to 12; the -1 default skips this line.
         If GLBudgetMonthKey > 0 Then addCondDisplay("Month = " & MonthName(GLBudgetMonthKey, False))
         If GLBudgetMonthCount > 1 Then addCondDisplay("Number Of Months = " & GLBudgetMonthCount.ToString)
         ' Unlike the other conditions, this one is always listed, as Yes or No.
         If subtractCostsBeforeAllocation = 1 Then
            addCondDisplay("Subtract Costs Before Allocation = Yes")
         Else
            addCondDisplay("Subtract Costs Before Allocation = No")
         End If

         ' RemoveParameters cleared the earlier date parameters, so both dates are bound again
         ' with every procedure argument.
         cn.RemoveParameters(False)
         cn.AddParameter("@CompanyKey", companyKey, 0, 0)
         cn.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate, 0, 0)
         cn.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate, 0, 0)
         cn.AddParameter("@AllocateBy", SqlDbType.SmallInt, 16, allocateBy, 0, 0)
         cn.AddParameter("@IncludeOther", SqlDbType.TinyInt, 16, includeOther, 0, 0)
         cn.AddParameter("@UserKey", userKey, 0, 0)
         cn.AddParameter("@GLBudgetKey", GLBudgetKey, 0, 0)
         cn.AddParameter("@GLBudgetMonth", DBValue(GLBudgetMonthKey, -1), 0, 0)
         cn.AddParameter("@GLBudgetMonthCount", GLBudgetMonthCount, 0, 0)
         cn.AddParameter("@SubtractCostsBeforeAllocation", subtractCostsBeforeAllocation, 0, 0)
         cn.AddParameter("@IncludeAllBudgetClients", includeAllBudgetClients, 0, 0)
         cn.ExecNonQuery("spRptProfitByClientMulti")

         If cn.ReturnValue < 0 Then
            ' A ReturnValue of -100 or lower carries the record limit as its negative, e.g. -5000
            ' gives maxRecords 5000 for the message, and the client label falls back to 'client'
            ' when no client option was given.
            If cn.ReturnValue <= -100 Then                ' if too many records then show message and parameter to change
               maxRecords = cn.ReturnValue * -1
               If Len(client) = 0 Then
                  client = "client"
               Else
                  client = LCase(client)
               End If
               msg = tooManyRecordsMsg(client, "#tRpt", maxRecords)
               If Len(msg) > 0 Then
                  appendError(msg, "row", "", "")
               End If
            Else
               appendError("The report could Not be run, error: " & cn.ReturnValue, "row", "", "")    ' else show generic error message
            End If
            ' Leaving here also skips every delete filter below.
            Exit Sub
         End If

         '' delete all records that are NOT the selected parent client or children of the selected parent client
         If (parentClientKey > -1) Then
            val = parentClientKey
            If (val > -1) Then
               sql = New StringBuilder
               With sql
                  .Append("DELETE #tRpt")
                  ' Removes rows with no client first, since the later deletes join on tCompany
                  ' and cannot reach them.
                  .Append(" WHERE ISNULL(#tRpt.ClientKey, 0) = 0")
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, .ToString, True)
               End With

               ' delete any other parent companies
               sql = New StringBuilder
               With sql
                  .Append("DELETE #tRpt")
                  ' A FROM with a WHERE join acts as an inner join, so rows whose ClientKey has no
                  ' tCompany row are left alone by this and the next delete.
                  .Append(" FROM tCompany c (nolock)")
                  .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                  .Append(" AND #tRpt.ClientKey <> " & val)
                  .Append(" AND c.ParentCompany = 1 ")
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, .ToString, True)
               End With

               ' delete any companies that are not children of the selected parent
               sql = New StringBuilder
               With sql
                  .Append("DELETE #tRpt")
                  .Append(" FROM tCompany c (nolock)")
                  .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                  .Append(" AND ISNULL(c.ParentCompanyKey, 0) <> " & val)
                  .Append(" AND c.ParentCompany = 0 ")            ' if not a parent company then
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, .ToString, True)
               End With
            End If
         Else
            ' Same three steps for a list of parents: for '12,40', companies 12 and 40 stay if
            ' flagged as parents, other parents go, and only children of 12 or 40 remain.
            If parentCompanyKeysList.Length > 0 Then
               sql = New StringBuilder
               With sql
                  .Append("DELETE #tRpt")
                  .Append(" WHERE ISNULL(#tRpt.ClientKey, 0) = 0")
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, .ToString, True)
               End With

               ' delete any other parent companies
               sql = New StringBuilder
               With sql
                  .Append("DELETE #tRpt")
                  .Append(" FROM tCompany c (nolock)")
                  .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                  .Append(" AND #tRpt.ClientKey not in (" & ToSafeKeyList(parentCompanyKeysList) & ")")
                  .Append(" AND c.ParentCompany = 1 ")
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, .ToString, True)
               End With

               ' delete any companies that are not children of the selected parents
               sql = New StringBuilder
               With sql
                  .Append("DELETE #tRpt")
                  .Append(" FROM tCompany c (nolock)")
                  .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
                  .Append(" AND ISNULL(c.ParentCompanyKey, 0) not in (" & ToSafeKeyList(parentCompanyKeysList) & ")")
                  .Append(" AND c.ParentCompany = 0 ")            ' if not a parent company then
                  cn.RemoveParameters(False)
                  cn.ExecNonQuery(CommandType.Text, .ToString, True)
               End With
            End If
         End If

         ' if an owner is selected then delete all other owners
         If (companyOwnerKey > 0) Then
            val = companyOwnerKey
            sql = New StringBuilder
            With sql
               .Append("DELETE #tRpt")
               .Append(" FROM tCompany c (nolock)")
               .Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
               .Append(" AND ISNULL(c.ContactOwnerKey, 0) <> " & val)
               cn.RemoveParameters(False)
               cn.ExecNonQuery(CommandType.Text, .ToString, True)
            End With
         End If

         ' if a sales person is selected then delete all other sales persons
         If (salesPersonKey > 0) Then
            val = salesPersonKey
            sql = New StringBuilder
            With sql
               .Append("DELETE #tRpt")
               .Append(" FROM #tRpt")
               ' Unlike the owner filter, the LEFT OUTER JOIN makes a client with no tCompany row
               ' read as SalesPersonKey 0, so such a row is deleted too.
               .Append(" LEFT OUTER JOIN tCompany c (nolock) ON #tRpt.ClientKey = c.CompanyKey")
               .Append(" WHERE ISNULL(c.SalesPersonKey, 0) <> " & val)
               cn.RemoveParameters(False)
               cn.ExecNonQuery(CommandType.Text, .ToString, True)
            End With
         End If


         ' if an account manager is selected then delete all other account managers
         If (accountManagerKey > 0) Then
            val = accountManagerKey
            sql = New StringBuilder
            With sql
               .Append("DELETE #tRpt")
               ' Reads #tRpt's own column, which the seed insert left null, so only values written
               ' into #tRpt afterwards count; a row still null reads as 0 and is deleted.
               .Append(" WHERE ISNULL(#tRpt.AccountManagerKey, 0) <> " & val)
               cn.RemoveParameters(False)
               cn.ExecNonQuery(CommandType.Text, .ToString, True)
            End With
         End If

         ' if a project manager is selected then delete all other project managers
         If (projectManagerKey > 0) Then
            val = projectManagerKey
            sql = New StringBuilder
            With sql
               .Append("DELETE #tRpt")
               ' Same rule as the account manager filter, applied to ProjectManagerKey.
               .Append(" WHERE ISNULL(#tRpt.ProjectManagerKey, 0) <> " & val)
               cn.RemoveParameters(False)
               cn.ExecNonQuery(CommandType.Text, .ToString, True)
            End With
         End If

         ' if an company type is selected then delete all other company types
         val = companyTypeKey
         ' Any nonzero value filters, including -1; with -1 only rows whose CompanyTypeKey is
         ' exactly -1 survive, since null reads as 0.
         If val <> 0 Then
            sql = New StringBuilder
            With sql
               .Append("DELETE #tRpt")
               .Append(" WHERE ISNULL(#tRpt.CompanyTypeKey, 0) <> " & val)
               cn.RemoveParameters(False)
               cn.ExecNonQuery(CommandType.Text, .ToString, True)
            End With
         End If
      End Sub

      ' keeps only the numeric keys of a comma separated key list
      Private Shared Function ToSafeKeyList(ByVal keyList As String) As String
         Dim keys As New List(Of String)
         Dim key As Long
         ' Long.TryParse accepts surrounding spaces and a sign and ToString normalises each key,
         ' so '12, x,007' becomes '12,7'; an empty or fully invalid list returns an empty string.
         For Each item As String In keyList.Split(","c)
            If Long.TryParse(item, key) Then keys.Add(key.ToString)
         Next
         Return String.Join(",", keys)
      End Function
#End Region

   End Class

End Namespace
