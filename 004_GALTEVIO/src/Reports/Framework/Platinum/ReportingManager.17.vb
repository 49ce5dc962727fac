' Builds the data for the multi-company current budget and profit by project report inside a SQL
' Server session, optionally rolled up to campaigns. It creates the #tRpt temp table and seeds it
' with one row per project and client from GL transactions that match the date, account type, GL
' company, office, project type and status filters. It fills the #GLCompanyKeys, #ClassKeys and
' #OfficeKeys side tables, then calls spRptProfitByProjectMulti, and spRptProfitByCampaignMulti
' for rollups, to complete the rows. Finally it deletes #tRpt rows that fail the remaining
' filters. Every step shares the db connection and the sql builder fields, so the order of the
' steps matters.
Imports GALTEVIO.Reports.Framework
Imports System.Text
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web.HttpUtility
Imports GALTEVIO.Framework.Enumerations
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Classes



Namespace Reports.Framework.Platinum

	Partial Public Class ReportingManager
		Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Current Budget and Profit by Project MULTI- Calcs on Server "
		''' <summary>
		''' Leaves its results in #tRpt and in the class-level userFields, userGroupBy and condition
		''' display lines, and returns nothing. rollupToCampaign is typed Object but is tested as a
		''' Boolean; when true, the grouping key becomes CampaignKey instead of ProjectKey and
		''' campaign budget and profit columns are added to #tRpt. On any failing step it records an
		''' error through appendError and exits early, which leaves whatever temp tables were
		''' already created.
		''' </summary>
		Private Sub selectProjectPLMultiData(Optional ByVal rollupToCampaign As Object = False)
			' Receives the positive row count when the project procedure reports too many records
			' (a return value of -100 or below).
			Dim tmpError As Int64
			Dim tmpErrorMsg As String
			' Passed to the procedure as @IncludeOther. It starts at 2 and is overwritten by the
			' filter checks below in a fixed order, so the last matching check wins. For example,
			' project types "3|4" with parentClientKey -1 and clientKey 7 first set it to 0, then
			' the client check sets it to 1; adding a division key of 5 sets it back to 0.
			Dim includeOther As Int16 = 2
			Dim sqlTemp As New StringBuilder
			Dim f As New GALTEVIO.Framework.Functions

			'Report Parameters 
			Dim startDate As String = DBSafe(rptOptions.Item("StartDate"))
			' Both dates are later concatenated into SQL literals, passed as SmallDateTime
			' parameters and parsed with CDate, so they must be parseable date strings.
			Dim endDate As String = DBSafe(rptOptions.Item("EndDate"))
			Dim glCompanyKey As Int64 = OverrideBlank(rptOptions.Item("GLCompanyKey"), -1, "")
			Dim glCompanyKeys As String = OverrideBlank(rptOptions.Item("GLCompanyKeys"), "")
			Dim glCompanyNames As String = OverrideBlank(rptOptions.Item("GLCompanyNames"), "")
			' Across these keys, -1 means no filter, 0 means the value must be blank and a
			' positive value selects that key. The checks below follow this scheme, except
			' companyTypeKey and allocateKey, which default to 0.
			Dim officeKey As Int64 = OverrideBlank(rptOptions.Item("OfficeKey"), -1, "")
			Dim classKey As Int64 = OverrideBlank(rptOptions.Item("ClassKey"), -1, "")
			Dim parentClientKey As Int64 = OverrideBlank(rptOptions.Item("ParentClientKey"), -1, "")
			Dim clientKey As Int64 = OverrideBlank(rptOptions.Item("ClientKey"), -1, "")
			Dim campaignKey As Int64 = OverrideBlank(rptOptions.Item("CampaignKey"), -1, "")
			Dim campaignKeys As String = OverrideBlank(rptOptions.Item("CampaignKeys"), "")
			Dim campaignNames As String = OverrideBlank(rptOptions.Item("CampaignNames"), "")
			Dim divisionKey As Int64 = OverrideBlank(rptOptions.Item("ClientDivisionKey"), -1, "")
			Dim productKey As Int64 = OverrideBlank(rptOptions.Item("ClientProductKey"), -1, "")
			Dim accountManagerKey As Int64 = OverrideBlank(rptOptions.Item("AccountManagerKey"), -1, "")
			Dim projectManagerKey As Int64 = OverrideBlank(rptOptions.Item("ProjectManagerKey"), -1, "")
			Dim salesPersonKey As Int64 = OverrideBlank(rptOptions.Item("SalesPersonKey"), -1, "")
			' -1 applies no filter; 0 keeps only open projects and 1 keeps only closed projects,
			' matching the 0 or 1 compared against p.Closed.
			Dim projectClosed As Integer = CType(OverrideBlank(rptOptions.Item("ProjectClosed"), -1, ""), Int32)
			Dim campaignActive As Integer = CType(OverrideBlank(rptOptions.Item("CampaignActive"), -1, ""), Int32)
			Dim userKey As Int64 = OverrideBlank(rptOptions.Item("UserKey"), 0, "")
			Dim projectStatusKey As String = OverrideBlank(rptOptions.Item("ProjectStatusKey"), "")
			Dim projectTypeKey As String = OverrideBlank(rptOptions.Item("ProjectTypeKey"), "")
			Dim projectTypeName As String = OverrideBlank(rptOptions.Item("ProjectTypeName"), "")
			Dim subtractCostsBeforeAllocation As Integer = CType(OverrideBlank(rptOptions.Item("SubtractCostsBeforeAllocation"), 0, ""), Int32)
			Dim companyTypeKey As Int64 = OverrideBlank(rptOptions.Item("CompanyTypeKey"), 0, "")
			Dim allocateKey As Int64 = OverrideBlank(rptOptions.Item("AllocateKey"), 0, "")


			' Consulted only when no explicit GL company list is given. It then restricts the seed
			' rows to GL companies that the user can access.
			Dim restrictToGLCo As Boolean = restrictToGLCompany(db, userKey)
			Dim glWhere As String = ""
			If rollupToCampaign Then
				' The two field lists are identical except for the leading key. Everything else is
				' summed, so in campaign mode all projects of a campaign within the same client,
				' GL company and office collapse into one row.
				userFields = {"CampaignKey", "ClientKey", "GLCompanyKey", "OfficeKey", "sum(LaborGross) as LaborGross", "sum(CurrentTotalBudget) as CurrentTotalBudget", "sum(TotalOverhead) as TotalOverhead", "sum(TotalVALLELOR) as TotalVALLELOR", "sum(TotalHours) as TotalHours", "sum(TotalLaborCost) as TotalLaborCost", "sum(TotalInvoice) as TotalInvoice", "sum(VALLELORPercent) as VALLELORPercent", "sum(HoursPercent) as HoursPercent", "sum(LaborCostPercent) as LaborCostPercent", "sum(InvoicePercent) as InvoicePercent", "sum(InvoiceAmount) as InvoiceAmount", "sum(Overhead50) as Overhead50", "sum(Overhead51) as Overhead51", "sum(Overhead52) as Overhead52", "sum(InsideLaborCost) as InsideLaborCost", "sum(InsideExpenseCost) as InsideExpenseCost", "sum(TotalLaborCostForAllocation) As TotalLaborCostForAllocation", "sum(TotalInsideCostForAllocation) As TotalInsideCostForAllocation", "sum(LaborHours) as LaborHours"}
				userGroupBy = {"CampaignKey", "ClientKey", "GLCompanyKey", "OfficeKey"}
			Else
				userFields = {"ProjectKey", "ClientKey", "GLCompanyKey", "OfficeKey", "sum(LaborGross) as LaborGross", "sum(CurrentTotalBudget) as CurrentTotalBudget", "sum(TotalOverhead) as TotalOverhead", "sum(TotalVALLELOR) as TotalVALLELOR", "sum(TotalHours) as TotalHours", "sum(TotalLaborCost) as TotalLaborCost", "sum(TotalInvoice) as TotalInvoice", "sum(VALLELORPercent) as VALLELORPercent", "sum(HoursPercent) as HoursPercent", "sum(LaborCostPercent) as LaborCostPercent", "sum(InvoicePercent) as InvoicePercent", "sum(InvoiceAmount) as InvoiceAmount", "sum(Overhead50) as Overhead50", "sum(Overhead51) as Overhead51", "sum(Overhead52) as Overhead52", "sum(InsideLaborCost) as InsideLaborCost", "sum(InsideExpenseCost) as InsideExpenseCost", "sum(TotalLaborCostForAllocation) As TotalLaborCostForAllocation", "sum(TotalInsideCostForAllocation) As TotalInsideCostForAllocation", "sum(LaborHours) as LaborHours"}
				userGroupBy = {"ProjectKey", "ClientKey", "GLCompanyKey", "OfficeKey"}
			End If
			db.RemoveParameters(False)
			' Keeps the connection open between calls. SQL Server drops # temp tables when the
			' session ends, so #tRpt and the key tables must survive across the many separate
			' ExecNonQuery calls and the stored procedures below.
			db.AutoCloseConnection = False

			' Create the report's temporary table
			sql = New StringBuilder()
			sql.Append("create table #tRpt (")
			' ProjectKey is the only column without a leading comma. Every later column, including
			' those appended by the helper methods, must start with ",".
			sql.Append("ProjectKey int null")
			'Project Table
			sql.Append(",Project nvarchar(150) null")
			sql.Append(",ProjectTypeName nvarchar(100) null")
			sql.Append(",ProjectStatusName varchar(200) null")
			sql.Append(",RetainerName varchar(200) null")
			'GLCompany Table
			sql.Append(",GLCompanyKey int null")
			sql.Append(",GLCompanyName nvarchar(500) null")
			'Office Table
			sql.Append(",OfficeKey int null")
			sql.Append(",OfficeName nvarchar(200) null")
			'Company (Client) Table
			sql.Append(",CompanyTypeKey int null")
			sql.Append(",CompanyTypeName varchar(50) null")
			'Class Table
			sql.Append(",ClassKey int null")
			sql.Append(",ClassID varchar(50) null")
			sql.Append(",ClassName nvarchar(200) null")
			'Campaign Table
			sql.Append(",CampaignKey int null")
			sql.Append(",CampaignID varchar(50) null")
			sql.Append(",CampaignName nvarchar(200) null")
			sql.Append(",CampaignAccountManager nvarchar(300) null")
			sql.Append(",CampaignSegmentName varchar(500) null")
			'Parent Company (Client) Table
			sql.Append(",ParentClient nvarchar(250) null")
			'Client Table
			sql.Append(",ParentClientDivision varchar(300) null")
			sql.Append(",ClientKey int null")
			sql.Append(",Client nvarchar(275) null")
			sql.Append(",ClientID nvarchar(75) null")
			sql.Append(",ClientName nvarchar(200) null")
			'Division Table
			sql.Append(",DivisionName varchar(300) null")
			'Product Table
			sql.Append(",ProductName varchar(300) null")
			'Users Table
			sql.Append(",AccountManager nvarchar(200) null")
			sql.Append(",ProjectManager nvarchar(200) null")
			sql.Append(",CompanyOwner nvarchar(200) null")
			sql.Append(",PrimaryContact nvarchar(200) null")

			'Budget Amounts
			sql.Append(",CurrentBudgetHours decimal(24,4) null")
			sql.Append(",CurrentBudgetLaborNet money null")
			sql.Append(",CurrentBudgetLaborGross money null")
			sql.Append(",CurrentBudgetExpenseNet money null")
			sql.Append(",CurrentBudgetExpenseGross money null")
			sql.Append(",CurrentBudgetContingency money null")
			sql.Append(",CurrentTotalBudget money null")
			sql.Append(",CurrentTotalBudgetCont money null")
			sql.Append(",CurrentTotalBudgetNoTax money null")

			'Report calcs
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

			sql.Append(",TotalOverhead decimal(24,4) null") 'used for Overhead allocation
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

			sql.Append(",General_CustomFieldKey int null")
			sql.Append(",Campaign_CustomFieldKey int null")
			sql.Append(",Company_CustomFieldKey int null")
			sql.Append(",ProjectStatusKey varchar(500) null")
			sql.Append(",SalesPerson nvarchar(300) null")
			sql.Append(",ProjectName nvarchar(100) null")
			sql.Append(",ProjectNumber varchar(100) null")
			sql.Append(",ClientProjectNumber varchar(200) null")
			sql.Append(",TotalLaborCostForAllocation decimal(24,4) null")
			sql.Append(",TotalInsideCostForAllocation decimal(24,4) null")
			sql.Append(",LaborGross money null")
			sql.Append(",PrevYearTotalGross money null")
			sql.Append(",CurrYearTotalGross money null")
			sql.Append(",CurrYearTotalGrossWOrders money null")
			'campaign use
			If rollupToCampaign Then
				'Budgets
				sql.Append(",CampaignBudgetHours decimal(24,4) null")
				sql.Append(",CampaignBudgetLaborNet money null")
				sql.Append(",CampaignBudgetLaborGross money null")
				sql.Append(",CampaignBudgetExpenseNet money null")
				sql.Append(",CampaignBudgetExpenseGross money null")
				sql.Append(",CampaignBudgetContingency money null")
				sql.Append(",CampaignTotalBudget money null")
				sql.Append(",CampaignTotalBudgetCont money null")
				'VALLELOR
				sql.Append(",CampaignRevenue decimal(24,4) null")
				sql.Append(",TotalRevenue decimal(24,4) null")
				sql.Append(",CampaignVALLELOR decimal(24,4) null")
				sql.Append(",TotalCampaignProjectVALLELOR decimal(24,4) null")
				sql.Append(",CampaignOrdinaryIncome decimal(24,4) null")
				sql.Append(",TotalOrdinaryIncome decimal(24,4) null")
				sql.Append(",CampaignNetProfit decimal(24,4) null")
				sql.Append(",TotalNetProfit decimal(24,4) null")
				sql.Append(",CampaignNetProfitPercentRevenue decimal(24,4) null")
				sql.Append(",CampaignNetProfitPercentVALLELOR decimal(24,4) null")
				sql.Append(",TotalNetProfitPercentRevenue decimal(24,4) null")
				sql.Append(",TotalNetProfitPercentVALLELOR decimal(24,4) null")
			End If
			' The helpers append more column definitions, so they must run after the built-in
			' columns and before the closing parenthesis is appended.
			addTempTableCalcFields(sql)
			addTempTableCustomFields(sql)
			sql.Append(")")
			db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			' A negative ReturnValue is treated as failure throughout this method. Stopping here
			' matters because every later statement depends on #tRpt existing.
			If db.ReturnValue < 0 Then
				MyBase.appendError("The report could not be run, error: " & db.ReturnValue, "row", "", "")
				Exit Sub
			End If

			' These are shared class-level builders, so they are recreated here to drop any text
			' left from an earlier report on the same instance.
			sqlSelect = New StringBuilder
			sqlFrom = New StringBuilder
			sqlWhere = New StringBuilder
			sqlGroupBy = New StringBuilder

			'Create the select statements needed to populate the report's temporary table.
			'The Project key is needed to pull the information we need for the 
			'stored procedures (labor hours and labor costs).
			restrictWhereClause = buildRestrictClause(rptDef, parms.Item("restrictOptions"))
			' Only keys, status and company type are inserted here. The other #tRpt columns start
			' as NULL and are populated by the stored procedures.
			sqlSelect.Append("insert #tRpt (ProjectKey, ClientKey, ProjectStatusKey, CompanyTypeKey)")
			' A transaction's own client wins; the project's client is used only when the
			' transaction has none. The same expression is repeated in the join and the GROUP BY
			' so that all three agree.
			sqlSelect.Append(" select t.ProjectKey, ISNULL(t.ClientKey, p.ClientKey) AS ClientKey, " & " p.ProjectStatusKey, " & "c.CompanyTypeKey")
			sqlFrom.Append(" from tTransaction t (nolock) inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey")
			sqlFrom.Append(" inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey")
			sqlFrom.Append(" left outer join  tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey " & "")
			sqlFrom.Append(" left outer join  tCompany c (nolock) on ISNULL(t.ClientKey, p.ClientKey) = c.CompanyKey")
			sqlWhere.Append(" where " & restrictWhereClause)
			sqlWhere.Append(" And t.TransactionDate >= '" & startDate & "' and t.TransactionDate <= '" & endDate & "'")
			' Only transactions posted to GL accounts of these account types are seeded, and only
			' for the current company.
			sqlWhere.Append(" and gl.AccountType in (40, 41, 50, 51, 52)")
			sqlWhere.Append(" and gl.CompanyKey = " & companyKey)
			' Keeps transactions whose Overhead flag is 0 or NULL.
			sqlWhere.Append(" and ISNULL(t.Overhead, 0) = 0")

			'GL Company restriction
			If glCompanyKeys.Length > 0 Then
				glCompanyKeys = Replace(glCompanyKeys, "|", ",")
				' Turns the pipe-separated list into a comma list and keeps only digits and
				' commas. For example, "3|15" becomes "3,15", which can be placed directly inside
				' the IN (...) clause.
				glCompanyKeys = New String(glCompanyKeys.Where(Function(ch) (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c).ToArray())
				sqlWhere.Append(" AND ISNULL(t.GLCompanyKey, 0) in (" & glCompanyKeys & ")")

				Dim arKeys() As String = glCompanyKeys.Split(",")
				' Each list element is converted to Int64 by the For Each. The loop stops at the
				' first GL company in list order that has a non-empty ReportLogo, so that logo is
				' the one kept in glCompanyLogo.
				For Each glCoKey As Int64 In arKeys
					If glCoKey >= 0 Then
						Dim drGLCo As DataRow = f.GetGLCompanyRow(glCoKey)
						If Not IsNothing(drGLCo) Then
							glCompanyLogo = OverrideNull(drGLCo.Item("ReportLogo"), "")
							If glCompanyLogo.Length > 0 Then Exit For
						End If
					End If
				Next
			Else
				If restrictToGLCo Then
					' The inner join drops every transaction whose GLCompanyKey is not in the
					' user's access list, including transactions with a NULL GLCompanyKey.
					sqlFrom.Append(" INNER JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") glcAcc ON glcAcc.JoinGLCompanyKey = " & "t.GLCompanyKey ")
				End If
			End If

			'Office Restriction
			val = officeKey
			' -1 falls through both cases and adds no office condition.
			Select Case val
				Case 0   'Office is blank
					sqlWhere.Append(" and t.OfficeKey is null")
				Case Is > 0
					sqlWhere.Append(" and isnull(t.OfficeKey, 0) = " & val)
			End Select

			'Project Type Key
			If projectTypeKey.Length > 0 Then
				includeOther = 0
				' Cleaned the same way as the GL company list. The cleaned string is also reused
				' later for the condition text and the delete filter.
				projectTypeKey = Replace(projectTypeKey, "|", ",")
				projectTypeKey = New String(projectTypeKey.Where(Function(ch) (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c).ToArray())
				sqlWhere.Append(" and isnull(p.ProjectTypeKey, 0) in (" & projectTypeKey & ")")
			End If

			'Project Status Key
			If projectStatusKey.Length > 0 Then
				includeOther = 0
				projectStatusKey = Replace(projectStatusKey, "|", ",")
				projectStatusKey = New String(projectStatusKey.Where(Function(ch) (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c).ToArray())
				sqlWhere.Append(" and isnull(p.ProjectStatusKey, 0) in (" & projectStatusKey & ")")
			End If

			'Parent Client restrictions
			val = parentClientKey
			' Checked only when no parent client is chosen: a parent client of 0 or more sets 1,
			' and otherwise only a positive client key does.
			If val > -1 Then
				includeOther = 1
			Else
				val = clientKey
				If val > 0 Then includeOther = 1
			End If

			'Client restrictions - Campaign takes precedence over all other client data!
			If campaignKeys.Length > 0 Then
				' Clearing campaignKey makes the list take over. The single-campaign condition
				' display and the single-campaign delete below are then skipped.
				campaignKey = -1
				includeOther = 0
				campaignKeys = Replace(campaignKeys, "|", ",")
				campaignKeys = New String(campaignKeys.Where(Function(ch) (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c).ToArray())
			Else
				val = campaignKey
				If val > 0 Then includeOther = 0
			End If

			'Division Restriction
			val = divisionKey
			If val > -1 Then includeOther = 0

			'Product Restriction
			val = productKey
			If val > -1 Then includeOther = 0

			'Account Managert Restriction
			val = accountManagerKey
			If val > -1 Then includeOther = 0

			'Project Manager Restriction
			val = projectManagerKey
			If val > -1 Then includeOther = 0

			'CampaignActive handled below since we're filtering after the table has been populated

			sqlGroupBy.Append(" group by t.ProjectKey, ISNULL(t.ClientKey, p.ClientKey), p.ProjectStatusKey, " & "c.CompanyTypeKey")

			' Raises the command timeout to 600 before the heavy insert.
			db.CommandTimeOut = 600
			db.RemoveParameters(False)
			db.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, True)
			If db.ReturnValue < 0 Then
				MyBase.appendError("The report could not be run, error: " & db.ReturnValue, "row", "", "")
				Exit Sub
			End If

			'Add filter details
			If allocateKey < 5 Then addCondDisplay("Allocated By = " & f.GetAllocatedByName(allocateKey))
			' Dates at or beyond the fixed bounds in the code are treated as open-ended and are
			' not shown in the header.
			If CDate(startDate) > #1/2/1900# Then addCondDisplay("Start Date = " & FormatDate(startDate, CInt(culture), 0))
			If CDate(endDate) < #1/1/2079# Then addCondDisplay("End Date = " & FormatDate(endDate, CInt(culture), 0))
			If glCompanyKeys.Length > 0 Then addCondDisplay("Company = " & glCompanyNames)
			If campaignKeys.Length > 0 Then addCondDisplay("Campaign = " & campaignNames)

			Select Case officeKey
				Case 0
					addCondDisplay("Office is blank")
				Case Is > 0
					addCondDisplay("Office = " & f.GetOfficeName(officeKey))
			End Select

			' Exactly "0" reads as blank. Any other non-empty list is shown by name: each key is
			' looked up, ", " is appended, and the final two characters are trimmed, so "3,15"
			' shows as "Name3, Name15".
			Select Case projectTypeKey
				Case "0"
					addCondDisplay("Project Type is blank")
				Case Is <> ""
					Dim typeKeys() As String = projectTypeKey.Split(",")
					Dim typeNames As String = String.Empty
					For Each typeKey As String In typeKeys
						typeNames = typeNames & f.GetProjectTypeName(typeKey) & ", "
					Next
					typeNames = typeNames.Substring(0, typeNames.Length - 2)
					addCondDisplay("Project Type = " & typeNames)
			End Select

			' Same handling as project type. Note that a list such as "0,4" takes the name path,
			' not the blank text.
			Select Case projectStatusKey
				Case "0"
					addCondDisplay("Project Status is blank")
				Case Is <> ""
					Dim statusKeys() As String = projectStatusKey.Split(",")
					Dim statusNames As String = String.Empty
					For Each statusKey As String In statusKeys
						statusNames = statusNames & f.GetStatusName(statusKey) & ", "
					Next
					statusNames = statusNames.Substring(0, statusNames.Length - 2)
					addCondDisplay("Project Status = " & statusNames)
			End Select

			Select Case parentClientKey
				Case 0
					addCondDisplay("Parent Client is blank")
				Case Is > 0
					addCondDisplay("Parent Client = " & f.GetCompanyName(parentClientKey))
			End Select

			Select Case campaignKey
				Case 0
					addCondDisplay("Campaign is blank")
				Case Is > 0
					addCondDisplay("Campaign = " & f.GetCampaignName(campaignKey))
			End Select

			Select Case divisionKey
				Case 0
					addCondDisplay("Division is blank")
				Case Is > 0
					addCondDisplay("Division = " & f.GetClientDivisionName(divisionKey))
			End Select

			Select Case productKey
				Case 0
					addCondDisplay("Product is blank")
				Case Is > 0
					addCondDisplay("Product = " & f.GetClientProductName(productKey))
			End Select

			Select Case accountManagerKey
				Case 0
					addCondDisplay("Account Manager is blank")
				Case Is > 0
					addCondDisplay("Account Manager = " & f.GetUserName(accountManagerKey))
			End Select

			Select Case projectManagerKey
				Case 0
					addCondDisplay("Project Manager is blank")
				Case Is > 0
					addCondDisplay("Project Manager = " & f.GetUserName(projectManagerKey))
			End Select

			If salesPersonKey > 0 Then addCondDisplay("Sales Person = " & f.GetUserName(salesPersonKey))

			Select Case projectClosed
				Case 0
					addCondDisplay("Project is Open")
				Case 1
					addCondDisplay("Project is Closed")
			End Select

			Select Case campaignActive
				Case 0
					addCondDisplay("Campaign is not Active")
				Case 1
					addCondDisplay("Campaign is Active")
			End Select

			' Every run shows one of these two lines, because the option defaults to 0.
			If subtractCostsBeforeAllocation = 1 Then addCondDisplay("Subtract Costs Before Allocation = Yes") Else addCondDisplay("Subtract Costs Before Allocation = No")
			db.RemoveParameters(False)
			' Always created, even when empty, so the procedure can read the table. Each key from
			' the cleaned list is inserted as its own row.
			db.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
			If glCompanyKeys <> "" Then
				Dim arKeys() As String = glCompanyKeys.Split(",")
				Dim coKey As Int64
				For inx As Integer = 0 To arKeys.Length - 1
					coKey = OverrideBlank(arKeys(inx), 0, "")
					If coKey >= 0 Then
						db.RemoveParameters(False)
						db.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & coKey.ToString & ")", True)
					End If
				Next
			End If

			db.RemoveParameters(False)
			' The class key reaches the procedures only through this table; it is not part of the
			' seed insert's WHERE clause.
			db.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
			If classKey >= 0 Then
				db.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & classKey.ToString & ")", True)
			End If

			'This will hold a list of offices to be passed to the temp stored procedures
			db.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)
			' When officeKey is -1 the table stays empty. Office 0 inserts a 0 row, which
			' corresponds to the "office is blank" case used in the seed filter.
			If officeKey >= 0 Then
				db.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & officeKey.ToString & ")", True)
			End If

			'This proc contains the true-up labor logic pulled out of the legacy P/L report.
			db.RemoveParameters(False)
			' These parameters replace any left on db by RemoveParameters. The procedure also
			' reads #tRpt and the # key tables, which are visible to it because it runs on the
			' same session.
			db.AddParameter("@CompanyKey", companyKey, 0, 0)
			db.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(officeKey, -1), 0, 0)
			db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate, 0, 0)
			db.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate, 0, 0)
			db.AddParameter("@AllocateBy", SqlDbType.SmallInt, 16, allocateKey, 0, 0)
			db.AddParameter("@IncludeOther", SqlDbType.TinyInt, 16, includeOther, 0, 0)
			db.AddParameter("@UserKey", userKey, 0, 0)
			db.AddParameter("@SubtractCostsBeforeAllocation", subtractCostsBeforeAllocation, 0, 0)

			'This proc is the one that populates the labor costs into the #tRpt temp table
			'using the restrictions passed in to narrow the selection.
			db.ExecNonQuery("spRptProfitByProjectMulti")
			If db.ReturnValue < 0 Then
				' Return values of -100 or below carry a row count. For example, -250 becomes 250
				' and is passed to tooManyRecordsMsg, which is shown only if it produces text; -1
				' to -99 get the generic message.
				If db.ReturnValue <= -100 Then
					tmpError = db.ReturnValue * -1
					tmpErrorMsg = tooManyRecordsMsg("project", "#tRpt", tmpError)
					If Len(tmpErrorMsg) > 0 Then MyBase.appendError(tmpErrorMsg, "row", "", "")
				Else
					MyBase.appendError("The report could not be run, error: " & db.ReturnValue, "row", "", "")
				End If
				Exit Sub
			End If
			' The campaign procedure gets a fresh parameter set that includes the parent client
			' and client keys.
			If rollupToCampaign Then
				db.RemoveParameters(False)
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
				db.AddParameter("@UserKey", userKey, 0, 0)
				db.AddParameter("@ParentClientKey", parentClientKey, 0, 0)
				db.AddParameter("@ClientKey", clientKey, 0, 0)
				db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate, 0, 0)
				db.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate, 0, 0)

				db.ExecNonQuery("spRptProfitByCampaignMulti")

				'Add account manager restriction here.. since it's personnel data.
				val = accountManagerKey

				' In rollup mode the account manager is matched against the campaign's AE. Rows
				' without a matching campaign escape this delete, and the project-level account
				' manager delete below still applies as well.
				If val > -1 Then
					sql = New StringBuilder()
					With sql
						.Append("DELETE #tRpt")
						.Append(" FROM tCampaign c (nolock)")
						.Append(" WHERE #tRpt.CampaignKey = c.CampaignKey")
						.Append(" And ISNULL(c.AEKey, 0) <> " & val)
					End With
					db.RemoveParameters(False)
					db.ExecNonQuery(CommandType.Text, sql.ToString, True)
				End If
			End If

			'Now, remove all of the records based on the various restrictions on the report options.
			'We need to create a _WHERE_ clause for the temp table based on all the restrictions
			'selected on the report.  Projects in both companies show up in the report so we need to 
			'do some removal of the items we don't want to show up in the report.
			sql = New StringBuilder()
			'Remove GLCompany
			If glCompanyKeys.Length > 0 Then
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					' The seed filtered on the transaction's GL company; this second pass also
					' removes rows whose project belongs to a GL company outside the list.
					.Append(" AND ISNULL(p.GLCompanyKey, 0) NOT IN (" & glCompanyKeys & ")")
				End With
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

			sql = New StringBuilder()
			'Project Type Key
			If projectTypeKey.Length > 0 Then
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" AND ISNULL(p.ProjectTypeKey, 0) NOT IN (" & projectTypeKey & ")")
				End With
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

			sql = New StringBuilder()
			'Project Status Key
			If projectStatusKey.Length > 0 Then
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" AND ISNULL(p.ProjectStatusKey, 0) NOT IN (" & projectStatusKey & ")")
				End With
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

			'Client Division Key
			val = divisionKey
			' The inner join to tProject means only rows with a known project are tested. A
			' division of 0 keeps projects without a division.
			If val > -1 Then
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM #tRpt")
					.Append(" INNER JOIN tProject p (nolock) On #tRpt.ProjectKey = p.ProjectKey")
					.Append(" WHERE ISNULL(p.ClientDivisionKey, 0) <> " & val)
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If


			'Client Product Key
			val = productKey
			If val > -1 Then
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM #tRpt")
					.Append(" INNER JOIN tProject p (nolock) On #tRpt.ProjectKey = p.ProjectKey")
					.Append(" WHERE ISNULL(p.ClientProductKey, 0) <> " & val)
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

			'Project Account Manager Key
			val = accountManagerKey
			' Applies in both modes, comparing against the project's AccountManager.
			If val > -1 Then
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" And ISNULL(p.AccountManager, 0) <> " & val)
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

			'Project Project Manager Key
			val = projectManagerKey
			If val > -1 Then
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" And ISNULL(p.ProjectManager, 0) <> " & val)
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

			'Sales Person
			val = salesPersonKey
			' The filter is on the client's sales person; rows without a client count as having
			' none. A key of 0 keeps only clients with no sales person, although the
			' header lists the sales person only for keys above 0.
			If val > -1 Then
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM #tRpt")
					.Append(" LEFT OUTER JOIN tCompany c (nolock) ON #tRpt.ClientKey = c.CompanyKey")
					.Append(" WHERE ISNULL(c.SalesPersonKey, 0) <> " & val)
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If


			'Project Status
			val = projectClosed
			If val > -1 Then
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" And ISNULL(p.Closed, 0) <> " & val)
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

			'Company type
			val = companyTypeKey
			' Uses the CompanyTypeKey captured during the seed insert, so no join is needed. 0
			' means no filter here, unlike the -1 convention of the other keys.
			If val <> 0 Then
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					.Append(" WHERE ISNULL(#tRpt.CompanyTypeKey, 0) <> " & val)
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If
			val = parentClientKey

			' With a parent client chosen, three deletes leave that parent and its children. For
			' parent 10: client 10 is kept, client 22 with ParentCompanyKey 10 is kept, another
			' parent company 30 is removed, and child 31 of parent 40 is removed.
			If val > -1 Then
				'Remove All rows where clientKey = 0
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					' Rows with no client are removed first, because the join-based deletes below
					' cannot reach them.
					.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) = 0")
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)

				sql = New StringBuilder()

				'Remove Children of Parent Client from Report
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tCompany c (nolock)")
					.Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
					.Append(" And #tRpt.ClientKey <> " & val) 'Keep Parent Client
					.Append(" And c.ParentCompany = 1 ")
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)

				sql = New StringBuilder()

				'Remove other clients
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tCompany c (nolock)")
					.Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
					.Append(" And ISNULL(c.ParentCompanyKey, 0) <> " & val)
					.Append(" And c.ParentCompany = 0 ")
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)

				' An explicit client further narrows the parent's family to that single client.
				val = clientKey

				If val > -1 Then
					sql = New StringBuilder()
					With sql
						.Append("DELETE #tRpt")
						.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) <> " & val)
					End With
					db.RemoveParameters(False)
					db.ExecNonQuery(CommandType.Text, sql.ToString, True)
				End If
			Else
				val = clientKey
				val = clientKey
				If val > -1 Then
					' Client 0 keeps only rows without a client; a positive key keeps only that
					' client.
					If val = 0 Then
						sql = New StringBuilder()
						With sql
							.Append("DELETE #tRpt")
							.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) >  0 ")
						End With
						db.RemoveParameters(False)
						db.ExecNonQuery(CommandType.Text, sql.ToString, True)
					Else
						sql = New StringBuilder()
						With sql
							.Append("DELETE #tRpt")
							.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) <> " & val)
						End With
						db.RemoveParameters(False)
						db.ExecNonQuery(CommandType.Text, sql.ToString, True)
					End If
				End If
			End If


			sql = New StringBuilder()
			'CampaignKeys
			If campaignKeys.Length > 0 Then
				With sql
					.Append("DELETE #tRpt")
					' The cleaned campaign list applies here, so in non-rollup mode it matches the
					' CampaignKey values filled in by the procedures.
					.Append(" WHERE ISNULL(CampaignKey, 0) NOT IN (" & campaignKeys & ")")
				End With
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			Else
				val = campaignKey
				' Campaign 0 keeps only rows without a campaign; a positive key keeps only that
				' campaign.
				If val > -1 Then
					sql = New StringBuilder()
					With sql
						.Append("DELETE #tRpt")
						.Append(" WHERE ISNULL(CampaignKey, 0) <> " & val)
					End With
					db.RemoveParameters(False)
					db.ExecNonQuery(CommandType.Text, sql.ToString, True)
				End If
			End If
			'Campaign Active
			val = campaignActive
			' Because of the join to tCampaign, rows whose CampaignKey is NULL or unknown are
			' never removed by this filter; only rows with a campaign of the other active state
			' are deleted.
			If val > -1 Then
				sql = New StringBuilder()
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tCampaign c (nolock)")
					.Append(" WHERE #tRpt.CampaignKey = c.CampaignKey")
					.Append(" And ISNULL(c.Active, 0) <> " & val)
				End With
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

		End Sub
#End Region


	End Class

End Namespace
