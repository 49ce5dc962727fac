' Builds a profit-by-project report. It creates the session temporary table #tRpt and seeds it
' with one row per project, client and company type that has qualifying transactions in the date
' range. It then calls spRptProfitByProjectMulti with the filter keys and three single-key tables.
' Filters are applied in two places: GL company, office and company type narrow the seed insert,
' while project type, status, client, campaign, division, product, account manager, sales person
' and closed state delete rows from #tRpt after the procedure returns. Every step runs on one DAL
' connection in a fixed order, and a negative return value after the steps that check it stops the
' run with an error.
Imports GALTEVIO.Reports.Framework
Imports System.Text

Namespace Reports.DynamicReports

	Public Class FinancialProfitByProjectMulti
		Inherits DynamicReportBase
		''' <summary>
		''' Used for the name lookups that fill the condition text, and for the GL company row that
		''' supplies the company name and report logo.
		''' </summary>
		Private bizCustomReport As New GALTEVIO.Framework.Functions

		Public Overrides Sub run(ByRef rptSvc As Services, ByRef d As GALTEVIO.Framework.DAL)
			Dim errNumber As Int64
			Dim errMsg As String
			' Starts at 2 and is overwritten by the filter checks below, in order, so the last
			' matching check wins. Client alone gives 1; client plus campaign gives 0, because the
			' campaign check runs later. Project type plus client gives 1. A project status of -1
			' or -2 and a campaign of 0 leave it unchanged. The final value is sent as
			' @IncludeOther.
			Dim includeOther As Int16 = 2
			Dim conditionBuilder As New System.Text.StringBuilder
			' Both dates are later parsed with CDate for the condition text and sent as
			' SmallDateTime parameters, so they must be parseable dates.
			Dim startDate As String = u.DBSafe(CStr(rptSvc.rptOptions("startDate")))
			Dim endDate As String = u.DBSafe(CStr(rptSvc.rptOptions("endDate")))
			' For these keys the code below treats -1 as no filter, 0 as blank (null or zero), and
			' a positive value as one specific key. ProjectStatusKey also accepts -2, and anything
			' at or below -3 skips the status filter.
			Dim GLCompanyKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("GLCompanyKey"), -1, "")
			Dim OfficeKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("officeKey"), -1, "")
			Dim ClassKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("classKey"), -1, "")
			Dim parentClientKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("parentClientKey"), -1, "")
			Dim ProjectType As Int64 = u.OverrideBlank(rptSvc.rptOptions("projectTypeKey"), -1, "")
			Dim ProjectStatusKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("projectStatusKey"), -1, "")
			Dim ClientKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("clientKey"), -1, "")
			Dim CampaignKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("campaignKey"), -1, "")
			Dim ClientDivision As Int64 = u.OverrideBlank(rptSvc.rptOptions("clientDivisionKey"), -1, "")
			Dim ClientProduct As Int64 = u.OverrideBlank(rptSvc.rptOptions("clientProductKey"), -1, "")
			Dim AccountManagerKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("accountManagerKey"), -1, "")
			Dim SalesPerson As Int64 = u.OverrideBlank(rptSvc.rptOptions("salesPersonKey"), -1, "")
			Dim projectClosed As Integer = u.OverrideBlank(rptSvc.rptOptions("projectClosed"), -1, "")
			' Used both in the GL company access subquery and as @UserKey. The restriction lookup
			' below runs with it even when the option was not supplied.
			Dim userKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("userKey"), 0, "")
			Dim SubtractCostsBeforeAllocation As Integer = u.OverrideBlank(rptSvc.rptOptions("SubtractCostsBeforeAllocation"), 0, "")
			Dim CompanyTypeKey As Int64 = u.OverrideBlank(rptSvc.rptOptions("CompanyTypeKey"), -1, "")

			'check if user is restricted to GL Company
			Dim userIsRestrictedToGLCompany As Boolean = restrictToGLCompany(d, userKey)

			Dim companyName As String = ""

			' Every plain column here (ProjectKey, ClientKey, GLCompanyKey, OfficeKey,
			' CompanyTypeKey) is also listed in userGroupBy, while every measure is wrapped in
			' sum(). A new plain column has to be added to both arrays to keep them in step.
			rptSvc.userFields = New String() {"ProjectKey", "ClientKey", "GLCompanyKey", "OfficeKey", "sum(CurrentTotalBudget) as CurrentTotalBudget", _
				"sum(TotalOverhead) as TotalOverhead", "sum(TotalVALLELOR) as TotalVALLELOR", "sum(TotalHours) as TotalHours", "sum(TotalLaborCost) as TotalLaborCost", "sum(TotalInvoice) as TotalInvoice", _
				"sum(VALLELORPercent) as VALLELORPercent", "sum(HoursPercent) as HoursPercent", "sum(LaborCostPercent) as LaborCostPercent", "sum(InvoicePercent) as InvoicePercent", "sum(InvoiceAmount) as InvoiceAmount", _
				"sum(Overhead50) as Overhead50", "sum(Overhead51) as Overhead51", "sum(Overhead52) as Overhead52", "sum(InsideLaborCost) as InsideLaborCost", "sum(InsideExpenseCost) as InsideExpenseCost", _
				"sum(TotalLaborCostForAllocation) as TotalLaborCostForAllocation", "sum(TotalInsideCostForAllocation) as TotalInsideCostForAllocation", "CompanyTypeKey"}
			rptSvc.userGroupBy = New String() {"ProjectKey", "ClientKey", "GLCompanyKey", "OfficeKey", "CompanyTypeKey"}

			d.RemoveParameters(False)
			' Temporary tables such as #tRpt and the key tables exist only for the session that
			' created them. The later statements and the stored procedure therefore depend on the
			' connection staying open between calls.
			d.AutoCloseConnection = False

			' All columns are nullable because the seed insert fills only ProjectKey, ClientKey
			' and CompanyTypeKey; every other column starts as null.
			sql = New StringBuilder("create table #tRpt (")
			sql.Append("ProjectKey int null")
			sql.Append(",Project nvarchar(150) null")
			sql.Append(",ProjectTypeName nvarchar(100) null")
			sql.Append(",ProjectStatusName nvarchar(200) null")
			sql.Append(",RetainerName varchar(200) null")
			sql.Append(",GLCompanyKey int null")
			sql.Append(",GLCompanyName nvarchar(500) null")
			sql.Append(",OfficeKey int null")
			sql.Append(",OfficeName nvarchar(200) null")
			sql.Append(",CompanyTypeKey int null")
			sql.Append(",CompanyTypeName varchar(50) null")
			sql.Append(",ClassKey int null")
			sql.Append(",ClassID varchar(50) null")
			sql.Append(",ClassName nvarchar(200) null")
			sql.Append(",CampaignKey int null")
			sql.Append(",CampaignID varchar(50) null")
			sql.Append(",CampaignName nvarchar(200) null")
			sql.Append(",CampaignAccountManager nvarchar(300) null")
			sql.Append(",CampaignSegmentName varchar(500) null")
			sql.Append(",ParentClient nvarchar(250) null")
			sql.Append(",ParentClientDivision varchar(300) null")
			sql.Append(",ClientKey int null")
			sql.Append(",Client nvarchar(250) null")
			sql.Append(",DivisionName varchar(300) null")
			sql.Append(",ProductName varchar(300) null")
			sql.Append(",AccountManager nvarchar(200) null")
			sql.Append(",ProjectManager nvarchar(200) null")
			sql.Append(",CompanyOwner nvarchar(200) null")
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
			sql.Append(",General_CustomFieldKey int null")
			sql.Append(",Campaign_CustomFieldKey int null")
			sql.Append(",SalesPerson nvarchar(300) null")
			sql.Append(",ProjectName nvarchar(100) null")
			sql.Append(",ProjectNumber varchar(100) null")
			sql.Append(",TotalLaborCostForAllocation decimal(24,4) null")
			sql.Append(",TotalInsideCostForAllocation decimal(24,4) null")
			sql.Append(",LaborGross money null")
			' Whatever this appends lands inside the column list, after LaborGross and before the
			' closing parenthesis.
			rptSvc.addTempTableCalcFields(sql)
			sql.Append(")")

			d.ExecNonQuery(CommandType.Text, sql.ToString, True)
			If d.ReturnValue < 0 Then
				rptSvc.appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row", "", "")
				Exit Sub
			End If

			' One row per distinct ProjectKey, ClientKey and CompanyTypeKey combination, made
			' distinct by the group by at the end, among the transactions that pass the where
			' clause.
			sqlSelect = New StringBuilder("insert #tRpt (ProjectKey, ClientKey, CompanyTypeKey)")
			sqlSelect.Append(" select t.ProjectKey, t.ClientKey, c.CompanyTypeKey ")

			sqlFrom = New StringBuilder(" from tTransaction t (nolock)")
			sqlFrom.Append(" inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey")
			sqlFrom.Append(" inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey")
			' Left join, so transactions whose client has no tCompany row still seed a row with a
			' null CompanyTypeKey.
			sqlFrom.Append(" left outer join tCompany c (nolock) on t.ClientKey = c.CompanyKey")


			' The clause from restrictWhereClause supplies the condition right after where, so
			' every appended condition starts with and.
			sqlWhere = New StringBuilder(" where " & rptSvc.restrictWhereClause)
			sqlWhere.Append(" And t.TransactionDate >= '" & startDate & "' and t.TransactionDate <= '" & endDate & "'")
			sqlWhere.Append(" and gl.AccountType in (40, 41, 50, 51, 52)")
			sqlWhere.Append(" and gl.CompanyKey = " & rptSvc.companyKey)

			' Transactions with Overhead set to anything but 0 or null never seed a row.
			sqlWhere.Append(" and ISNULL(t.Overhead, 0) = 0")

			' With -1 there is no company filter unless the user is restricted. Then only
			' transactions whose GL company, with null read as 0, is in the user's access list
			' pass, so null-company transactions need a 0 entry in that list.
			val = GLCompanyKey
			Select Case val
				Case -1
					' all companies
					If userIsRestrictedToGLCompany Then
						sqlWhere.Append(" AND ISNULL(t.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")")
					End If
				Case 0
					' blank company
					sqlWhere.Append(" and t.GLCompanyKey is null")
				' A specific company is matched and still checked against the user's access list,
				' so a restricted user without access gets an empty seed. The company row is
				' loaded here so its name can go into the condition text and its logo onto rptSvc.
				Case Is > 0
					sqlWhere.Append(" and isnull(t.GLCompanyKey, 0) = " & val)
					If userIsRestrictedToGLCompany Then
						sqlWhere.Append(" AND ISNULL(t.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")")
					End If
					Dim drGLCompany As DataRow = bizCustomReport.GetGLCompanyRow(GLCompanyKey)
					companyName = u.OverrideNull(drGLCompany("GLCompanyName"), "")
					rptSvc.glCompanyLogo = u.OverrideNull(drGLCompany("ReportLogo"), "")
			End Select

			' Unlike GL company, -1 for office adds no condition at all.
			val = OfficeKey
			Select Case val
				'blank office
				Case 0
					sqlWhere.Append(" and t.OfficeKey is null")
				Case Is > 0
					sqlWhere.Append(" and isnull(t.OfficeKey, 0) = " & val)
			End Select

			val = ProjectType
			If val > -1 Then
				includeOther = 0
			End If

			val = ProjectStatusKey
			If val > -1 Then
				includeOther = 0
			End If

			val = parentClientKey
			If val > -1 Then
				includeOther = 1
			Else
				val = ClientKey
				If val > -1 Then
					includeOther = 1
				End If
			End If

			val = CampaignKey
			If val > 0 Then
				includeOther = 0
			End If

			val = ClientDivision
			If val > -1 Then
				includeOther = 0
			End If

			val = ClientProduct
			If val > -1 Then
				includeOther = 0
			End If

			val = AccountManagerKey
			If val > -1 Then
				includeOther = 0
			End If

			' Company type filters through the left-joined tCompany. With 0, rows with no client
			' match as well, because c.CompanyTypeKey is null for them.
			val = CompanyTypeKey
			Select Case val
				'blank company type
				Case 0
					sqlWhere.Append(" and c.CompanyTypeKey is null")
				Case Is > 0
					sqlWhere.Append(" and isnull(c.CompanyTypeKey, 0) = " & val)
			End Select

			sqlGroupBy = New StringBuilder(" group by t.ProjectKey, t.ClientKey, c.CompanyTypeKey")

			' Raised before the grouped insert, which is the heaviest query in this method.
			d.CommandTimeOut = 300
			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, True)
			If d.ReturnValue < 0 Then
				rptSvc.appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row", "", "")
				Exit Sub
			End If

			' The allocation method is named in the conditions only when its value is below 5.
			If rptSvc.getConditionValueDS("Allocate", 0) < 5 Then
				conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Allocated By = " & bizCustomReport.GetAllocatedByName(rptSvc.getConditionValueDS("Allocate", 0)))
			End If

			' A start date after 1/2/1900 or an end date before 1/1/2079 is listed in the
			' condition text. Dates on or beyond those bounds are left out.
			If CDate(startDate) > #1/2/1900# Then
				conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Start Date = " & u.FormatDate(startDate, rptSvc.culture, 0))
			End If

			If CDate(endDate) < #1/1/2079# Then
				conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "End Date = " & u.FormatDate(endDate, rptSvc.culture, 0))
			End If

			' The caption pieces are joined with ", " by checking whether the builder already
			' holds text. With every filter off and default dates, only the allocation method
			' (when below 5) and "Project Status all active" appear.
			Select Case GLCompanyKey
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Company is blank")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Company = " & companyName)
			End Select

			Select Case OfficeKey
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Office is blank")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Office = " & bizCustomReport.GetOfficeName(OfficeKey))
			End Select

			Select Case ProjectType
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Project Type is blank")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Project Type = " & bizCustomReport.GetProjectTypeName(ProjectType))
			End Select

			Select Case ProjectStatusKey
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Project Status is blank")
				' -1 is the default for this option, so an unfiltered run is labelled, and later
				' filtered, as active projects only.
				Case -1
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Project Status all active")
				Case -2
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Project Status all inactive")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Project Status = " & bizCustomReport.GetProjectStatus(ProjectStatusKey, False))
			End Select

			Select Case parentClientKey
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Parent Client is blank")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Parent Client = " & bizCustomReport.GetCompanyName(parentClientKey))
			End Select

			Select Case CampaignKey
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Campaign is blank")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Campaign = " & bizCustomReport.GetCampaignName(CampaignKey))
			End Select

			Select Case ClientDivision
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Division is blank")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Division = " & bizCustomReport.GetClientDivisionName(ClientDivision))
			End Select

			Select Case ClientProduct
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Product is blank")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Product = " & bizCustomReport.GetClientProductName(ClientProduct))
			End Select

			Select Case AccountManagerKey
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Account Manager is blank")
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Account Manager = " & bizCustomReport.GetUserName(AccountManagerKey))
			End Select

			' Only positive sales person keys are captioned, though 0 still filters rows further
			' down.
			Select Case SalesPerson
				Case Is > 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Sales Person = " & bizCustomReport.GetUserName(SalesPerson))
			End Select

			' The default of -1 adds no caption and no filter. Only 0 and 1 are captioned, but any
			' value from 0 up filters rows.
			Select Case projectClosed
				Case 0
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Project is Open")
				Case 1
					conditionBuilder.Append(IIf(conditionBuilder.Length > 0, ", ", "") & "Project is Closed")
			End Select


			rptSvc.dynamicConditions = conditionBuilder.ToString

			d.RemoveParameters(False)
			' Each key table holds at most one row: the chosen key when it is 0 or above, and
			' nothing when the option is -1. All three are created on this session before the
			' procedure call.
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)

			If GLCompanyKey >= 0 Then
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & GLCompanyKey & ")", True)
			End If

			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)

			' ClassKey is used only through this table. It is not part of the seed filter and not
			' shown in the conditions.
			If ClassKey >= 0 Then
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & ClassKey & ")", True)
			End If

			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)

			If OfficeKey >= 0 Then
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & OfficeKey & ")", True)
			End If


			' Parameters from the earlier statements are cleared first so only this list goes to
			' the procedure.
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", rptSvc.companyKey, 0, 0)
			d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(GLCompanyKey, -1), 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(OfficeKey, -1), 0, 0)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate, 0, 0)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate, 0, 0)
			d.AddParameter("@AllocateBy", SqlDbType.SmallInt, 16, u.DBValue(rptSvc.getConditionValueDS("Allocate", 0)), 0, 0)
			d.AddParameter("@IncludeOther", SqlDbType.TinyInt, 16, includeOther, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@SubtractCostsBeforeAllocation", SubtractCostsBeforeAllocation, 0, 0)
			d.ExecNonQuery("spRptProfitByProjectMulti")
			' A return value from -1 to -99 is a plain failure reported with its number. From -100
			' down it is negated into a count for the too-many-records message; for example -250
			' gives errNumber 250. An empty message adds no error, but the run still stops.
			If d.ReturnValue < 0 Then
				If d.ReturnValue > -100 Then
					rptSvc.appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row", "", "")
					Exit Sub
				Else
					errNumber = d.ReturnValue * -1
					errMsg = rptSvc.tooManyRecordsMsg("project", "#tRpt", errNumber)
					If Len(errMsg) > 0 Then rptSvc.appendError(errMsg, "row", "", "")
					Exit Sub
				End If
			End If

			' The filters from here on delete finished rows from #tRpt after the procedure has
			' run, instead of narrowing the seed insert. ISNULL(...,0) makes a key of 0 keep only
			' projects where that field is null or 0.
			val = ProjectType
			If val > -1 Then
				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM tProject p (nolock)")
				sql.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
				sql.Append(" AND ISNULL(p.ProjectTypeKey, 0) <> " & val)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)
			End If

			' -1 removes projects whose Active flag is 0 or null, and -2 removes those flagged 1.
			' Any other value from 0 up keeps only that status, with 0 matching projects that have
			' no status.
			val = ProjectStatusKey
			If val > -3 Then

				sql = New StringBuilder()

				If val = -1 Then
					'all active
					sql.Append("DELETE #tRpt")
					sql.Append(" FROM tProject p (nolock)")
					sql.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					sql.Append(" AND ISNULL(p.Active, 0) = 0")
					d.ExecNonQuery(CommandType.Text, sql.ToString, True)
				ElseIf val = -2 Then
					'all inactive
					sql.Append("DELETE #tRpt")
					sql.Append(" FROM tProject p (nolock)")
					sql.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					sql.Append(" AND ISNULL(p.Active, 0) = 1")
					d.ExecNonQuery(CommandType.Text, sql.ToString, True)
				Else
					sql.Append("DELETE #tRpt")
					sql.Append(" FROM tProject p (nolock)")
					sql.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					sql.Append(" AND ISNULL(p.ProjectStatusKey, 0) <> " & val)
					d.ExecNonQuery(CommandType.Text, sql.ToString, True)
				End If

			End If

			' With a parent client chosen, three deletes run in order. First, rows with no client
			' are dropped. Then parent companies other than the chosen one are dropped. Then
			' non-parent companies whose ParentCompanyKey is not the chosen key are dropped. For
			' parent 10: client 10 (a parent) stays, child 12 of 10 stays, child 15 of 20 goes,
			' and a standalone client with no parent goes.
			val = parentClientKey
			If val > -1 Then

				'remove all projects without clients
				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) = 0")
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

				'remove any parent companies not selected
				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM tCompany c (nolock)")
				sql.Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
				sql.Append(" AND #tRpt.ClientKey <> " & val)
				sql.Append(" AND c.ParentCompany = 1 ")
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

				'remove any children of parents not selected
				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM tCompany c (nolock)")
				sql.Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
				sql.Append(" AND ISNULL(c.ParentCompanyKey, 0) <> " & val)
				sql.Append(" AND c.ParentCompany = 0 ")
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

				' A client chosen together with a parent narrows the result further to that one
				' client. If the client is not under the parent, nothing is left.
				val = ClientKey
				If val > -1 Then
					sql = New StringBuilder("DELETE #tRpt")
					sql.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) <> " & val)
					d.ExecNonQuery(CommandType.Text, sql.ToString, True)
				End If

			Else

				val = ClientKey
				If val > -1 Then
					sql = New StringBuilder("DELETE #tRpt")
					sql.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) <> " & val)
					d.ExecNonQuery(CommandType.Text, sql.ToString, True)
				End If

			End If

			val = CampaignKey
			' Here 0 filters to projects without a campaign, though a campaign key of 0 did not
			' change includeOther above.
			If val > -1 Then

				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM tProject p (nolock)")
				sql.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
				sql.Append(" AND ISNULL(p.CampaignKey, 0) <> " & val)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

			End If

			val = ClientDivision
			If val > -1 Then

				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM #tRpt")
				sql.Append(" INNER JOIN tProject p (nolock) ON #tRpt.ProjectKey = p.ProjectKey")
				sql.Append(" WHERE ISNULL(p.ClientDivisionKey, 0) <> " & val)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

			End If

			val = ClientProduct
			If val > -1 Then

				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM #tRpt")
				sql.Append(" INNER JOIN tProject p (nolock) ON #tRpt.ProjectKey = p.ProjectKey")
				sql.Append(" WHERE ISNULL(p.ClientProductKey, 0) <> " & val)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

			End If

			val = AccountManagerKey
			If val > -1 Then

				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM tProject p (nolock)")
				sql.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
				sql.Append(" AND ISNULL(p.AccountManager, 0) <> " & val)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

			End If

			' The left join gives rows with no client, or a client with no sales person, a value
			' of 0. So any positive key drops them, and 0 keeps only them.
			val = SalesPerson
			If val > -1 Then

				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM #tRpt")
				sql.Append(" LEFT OUTER JOIN tCompany c (nolock) ON #tRpt.ClientKey = c.CompanyKey")
				sql.Append(" WHERE ISNULL(c.SalesPersonKey, 0) <> " & val)
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

			End If

			val = projectClosed
			' Compares against p.Closed with null read as 0, so 0 keeps open projects and 1 keeps
			' closed ones.
			If val > -1 Then

				sql = New StringBuilder("DELETE #tRpt")
				sql.Append(" FROM tProject p (nolock)")
				sql.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
				sql.Append(" AND ISNULL(p.Closed, 0) <> " & val)
				d.ExecNonQuery(CommandType.Text, sql.ToString, True)

			End If


		End Sub

		''' <summary>
		''' Reads RestrictToGLCompany from the preferences of the user's owner company, or of the
		''' user's own company when no owner company is set. The result is true only when that value
		''' is exactly 1, and false for any other value.
		''' </summary>
		Private Function restrictToGLCompany(ByRef d As GALTEVIO.Framework.DAL, ByVal userKey As Int64) As Boolean

			Dim sb As String = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
			sb &= " from tUser u (nolock) "
			sb &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
			sb &= " Where u.UserKey = " & userKey

			d.RemoveParameters(False)
			Dim result As Integer = CInt(d.ExecScalar(CommandType.Text, sb))

			If result = 1 Then
				Return True
			End If

			Return False

		End Function

	End Class

End Namespace
