' Builds the data set for a multi-company project profit-and-loss report in the session temp table
' #tRpt. It reads the filter choices from rptOptions and creates #tRpt, adding extra campaign
' total columns when rollupToCampaign is true. It seeds #tRpt with one row per project, client,
' status and company type found in transactions in the date range. It then records a readable line
' for each active filter, fills the helper tables #GLCompanyKeys, #ClassKeys and #OfficeKeys, and
' runs spRptProfitByProjectMulti. Last, it deletes the rows that fail each filter. Every statement
' shares the connection in d, which is kept open so the temp tables remain visible; any negative
' return value is passed to appendError and ends the procedure.
Imports WebCalendar
Imports System.Text
Imports System.Web.HttpContext

Imports GALTEVIO.Framework

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Export.Excel
Imports GrapeCity.ActiveReports.Export.Word

Imports GALTEVIO.Reports.Framework.Platinum

#If Not REMOTING_DISABLED Then
Imports com.TheSilentGroup.Fluorine
#End If

Namespace Reports.Framework.Platinum
	Partial Public Class ReportingManager
		Inherits RemoteObjectHandler
#Region "Procedural"
		''' <summary>
		''' rollupToCampaign is an Object defaulting to False and is tested directly in an If, so
		''' any value that converts to True adds twenty campaign and total columns to #tRpt. Results
		''' are left in #tRpt and in class fields such as sql, the userFields and userGroupBy
		''' arrays, and glCompanyLogo, not returned.
		''' </summary>
		Private Sub selectProjectPLMultiDataProj(Optional ByVal rollupToCampaign As Object = False)
			' count and msg are used only when the stored procedure reports too many records.
			Dim count As Long
			Dim msg As String

			'DR #2629 - Make Include Other Projects default to No
			Dim includeOther As Short = 2

			Dim sqlExec As StringBuilder = New StringBuilder
			' f serves every name lookup for the filter display lines and the company logo lookup
			' below.
			Dim f As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions

			' Both dates stay text: they are quoted into the seed query as inclusive bounds,
			' compared with fixed dates to decide whether to display them, and passed as
			' SmallDateTime parameters to the procedure.
			Dim startDate As String = DBSafe(rptOptions("StartDate"))
			Dim endDate As String = DBSafe(rptOptions("EndDate"))
			' When a company list is given, this single key is overwritten in the logo loop below,
			' so after that it holds the last company examined.
			Dim glCompanyKey As Long = OverrideBlank(rptOptions("GLCompanyKey"), ALL_VALUES, blankString)	'10/18/06
			' Pipe-delimited list such as "3|7"; it becomes "3,7" before it is used in SQL or
			' split.
			Dim glCompanyKeys As String = OverrideBlank(rptOptions("GLCompanyKeys"), blankString) ' New Rpt-874 multi-select comp
			Dim companyNames As String = OverrideBlank(rptOptions("GLCompanyNames"), blankString)    ' New Rpt-874 multi-select comp
			Dim officeKey As String = OverrideBlank(rptOptions("OfficeKey"), blankString)	'12/15/06
			Dim classKey As Long = OverrideBlank(rptOptions("ClassKey"), ALL_VALUES, blankString)
			Dim parentClientKey As Long = OverrideBlank(rptOptions("ParentClientKey"), ALL_VALUES, blankString)	'10/18/06
			' The default "-1" means not selected, which is why every client test below checks
			' both Length > 0 and <> "-1".
			Dim clientKey As String = OverrideBlank(rptOptions("ClientKey"), "-1")	'3/12/07; blank = all, 0 = blank, -1 = not selected
			Dim campaignKey As Long = OverrideBlank(rptOptions("CampaignKey"), ALL_VALUES, blankString)
			Dim campaignKeys As String = OverrideBlank(rptOptions("CampaignKeys"), blankString) ' New Rpt-874 multi-select comp
			Dim campaignNames As String = OverrideBlank(rptOptions("CampaignNames"), blankString) ' New Rpt-874 multi-select comp
			Dim clientDivisionKey As Long = OverrideBlank(rptOptions("ClientDivisionKey"), ALL_VALUES, blankString)	'10/18/06
			Dim clientProductKey As Long = OverrideBlank(rptOptions("ClientProductKey"), ALL_VALUES, blankString)	'10/18/06
			Dim accountManagerKey As Long = OverrideBlank(rptOptions("AccountManagerKey"), ALL_VALUES, blankString)		'11/21/06
			Dim projectManagerKey As Long = OverrideBlank(rptOptions("ProjectManagerKey"), ALL_VALUES, blankString)		'11/21/06
			Dim companyOwnerKey As Long = OverrideBlank(rptOptions("CompanyOwnerKey"), ALL_VALUES, blankString)	'1/5/07
			Dim salesPersonKey As Long = OverrideBlank(rptOptions("SalesPersonKey"), ALL_VALUES, blankString)	'1/5/07
			Dim projectClosed As Integer = OverrideBlank(rptOptions("ProjectClosed"), ALL_VALUES, blankString)
			Dim CampaignActive As Integer = OverrideBlank(rptOptions("CampaignActive"), ALL_VALUES, blankString)
			' Defaults to 0; used for the company-access restriction and sent as @UserKey.
			Dim userKey As Long = OverrideBlank(rptOptions("UserKey"), 0, blankString)
			Dim projectStatusKey As String = OverrideBlank(rptOptions("ProjectStatusKey"), blankString)	'1/5/07
			Dim projectTypeKey As String = OverrideBlank(rptOptions("ProjectTypeKey"), blankString)	'7/29/08
			' Compared with 1 to display Yes or No and passed unchanged to the stored procedure.
			Dim subtractCostsBeforeAllocation As Integer = OverrideBlank(rptOptions("SubtractCostsBeforeAllocation"), 0, blankString)
			Dim companyTypeKey As Long = OverrideBlank(rptOptions("CompanyTypeKey"), 0, blankString)
			' Passed as @AllocateBy; its name is displayed only when the value is below 5.
			Dim allocateKey As Long = OverrideBlank(rptOptions("AllocateKey"), 0, blankString)

			' Applies only when no company list is selected; in that case it adds a join that
			' limits transactions to the companies listed for this user in tUserGLCompanyAccess.
			Dim restrictToGL As Boolean = restrictToGLCompany(d, userKey)
			Dim whereDate As String = ""
			' Class-level column list: the four keys are plain columns and every other entry is a
			' sum with an alias, matching the four keys in userGroupBy.
			userFields = New String() {
				"ProjectKey",
				"ClientKey",
				"GLCompanyKey",
				"OfficeKey",
				"sum(LaborGross) as LaborGross",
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
				"sum(InsideExpenseCost) as InsideExpenseCost",
				"sum(TotalLaborCostForAllocation) As TotalLaborCostForAllocation",
				"sum(TotalInsideCostForAllocation) As TotalInsideCostForAllocation",
				"sum(LaborHours) as LaborHours"}

			userGroupBy = New String() {
				"ProjectKey",
				"ClientKey",
				"GLCompanyKey",
				"OfficeKey"}

			' Clears any parameters left on d, so the plain-text statements that follow run
			' without stray parameters.
			d.RemoveParameters(False)
			' The # tables exist only for the life of the database session, so the connection must
			' stay open across every statement and the stored procedure call.
			d.AutoCloseConnection = False

			' Every column is nullable because the seed insert fills only four keys; the other
			' columns stay null until later statements set them.
			sql = New StringBuilder
			sql.Append("create table #tRpt (")
			sql.Append("ProjectKey int null")
			sql.Append(",Project nvarchar(150) null")
			sql.Append(",ProjectTypeName nvarchar(100) null")
			sql.Append(",ProjectStatusName varchar(200) null")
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
			sql.Append(",Client nvarchar(275) null")
			sql.Append(",ClientID nvarchar(75) null")
			sql.Append(",ClientName nvarchar(200) null")
			sql.Append(",DivisionName varchar(300) null")
			sql.Append(",ProductName varchar(300) null")
			sql.Append(",AccountManager nvarchar(200) null")
			sql.Append(",ProjectManager nvarchar(200) null")
			sql.Append(",CompanyOwner nvarchar(200) null")
			sql.Append(",PrimaryContact nvarchar(200) null")
			sql.Append(",CurrentBudgetHours decimal(24,4) null")
			sql.Append(",CurrentBudgetLaborNet money null")
			sql.Append(",CurrentBudgetLaborGross money null")
			sql.Append(",CurrentBudgetExpenseNet money null")
			sql.Append(",CurrentBudgetExpenseGross money null")
			sql.Append(",CurrentBudgetContingency money null")
			sql.Append(",CurrentTotalBudget money null")
			sql.Append(",CurrentTotalBudgetCont money null")
			sql.Append(",CurrentTotalBudgetNoTax money null")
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
			sql.Append(",Company_CustomFieldKey int null")
			sql.Append(",ProjectStatusKey varchar(500) null")
			sql.Append(",SalesPerson nvarchar(300) null")			'11/21/12; Rpt-295
			sql.Append(",ProjectName nvarchar(100) null")			'5/26/17; Rpt-546
			sql.Append(",ProjectNumber varchar(100) null")			'5/26/17; Rpt-546
			sql.Append(",ClientProjectNumber varchar(200) null")	'5/26/17; Rpt-546
			sql.Append(",TotalLaborCostForAllocation decimal(24,4) null")
			sql.Append(",TotalInsideCostForAllocation decimal(24,4) null")
			sql.Append(",LaborGross money null")
			sql.Append(",PrevYearTotalGross money null")
			sql.Append(",CurrYearTotalGross money null")
			sql.Append(",CurrYearTotalGrossWOrders money null")
			' When true, adds the twenty campaign-level and total columns; when false, #tRpt is
			' created without them.
			If rollupToCampaign Then
				sql.Append(",CampaignBudgetHours decimal(24,4) null")
				sql.Append(",CampaignBudgetLaborNet money null")
				sql.Append(",CampaignBudgetLaborGross money null")
				sql.Append(",CampaignBudgetExpenseNet money null")
				sql.Append(",CampaignBudgetExpenseGross money null")
				sql.Append(",CampaignBudgetContingency money null")
				sql.Append(",CampaignTotalBudget money null")
				sql.Append(",CampaignTotalBudgetCont money null")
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
			' Calculated and custom columns are appended before the closing parenthesis, so they
			' become part of the same create statement.
			addTempTableCalcFields(sql)
			addTempTableCustomFields(sql)
			sql.Append(")")
			d.ExecNonQuery(CommandType.Text, sql.ToString, True)

			'#    Check for errors.
			If d.ReturnValue < 0 Then
				' Stops before building the seed query when the table could not be created, since
				' every later step reads or writes #tRpt.
				appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
				Exit Sub
			End If

			' The seed query is built in four parts and joined in this order just before it runs.
			' Filters can therefore add a join to sqlFrom after clauses have already been added to
			' sqlWhere.
			sqlSelect = New StringBuilder
			sqlFrom = New StringBuilder
			sqlWhere = New StringBuilder
			sqlGroupBy = New StringBuilder

			' The restriction clause comes straight after "where", so every condition appended
			' after it must begin with And.
			restrictWhereClause = buildRestrictClause(rptDef, parms.Item("restrictOptions"))

			' Only ProjectKey, ClientKey, ProjectStatusKey and CompanyTypeKey are filled here,
			' with one row per distinct combination produced by the group by below.
			sqlSelect.Append("insert #tRpt (ProjectKey, ClientKey, ProjectStatusKey, CompanyTypeKey)")
			sqlSelect.Append(" select t.ProjectKey, t.ClientKey,  p.ProjectStatusKey, c.CompanyTypeKey")
			sqlFrom.Append(" from tTransaction t (nolock) inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey")
			sqlFrom.Append(" inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey")
			sqlFrom.Append(" left outer join  tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey ")
			sqlFrom.Append(" left outer join  tCompany c (nolock) on t.ClientKey = c.CompanyKey")
			sqlWhere.Append(" where " & restrictWhereClause)
			sqlWhere.Append(" And t.TransactionDate >= '" & startDate & "' and t.TransactionDate <= '" & endDate & "'")
			sqlWhere.Append(" and gl.AccountType in (40, 41, 50, 51, 52)")
			sqlWhere.Append(" and gl.CompanyKey = " & companyKey)
			sqlWhere.Append(" and ISNULL(t.Overhead, 0) = 0")
			' With a company list, rows are limited by IN. The loop then looks for a report logo:
			' it stops at the first company whose ReportLogo is not empty. Negative keys and keys
			' with no company row are skipped.
			If glCompanyKeys.Length > 0 Then
				'multiple glcompanys selected, put pipe delimited in single param
				glCompanyKeys = toSafeKeyList(Replace(glCompanyKeys, "|", ","))
				sqlWhere.Append(" AND ISNULL(t.GLCompanyKey, 0) in (" & glCompanyKeys & ")")
				Dim arrGLCompanyKey() As String
				arrGLCompanyKey = glCompanyKeys.Split(COMMA)
				For i As Integer = 0 To arrGLCompanyKey.Length - 1
					glCompanyKey = CLng(arrGLCompanyKey(i))
					If glCompanyKey >= 0 Then
						Dim r As DataRow = f.GetGLCompanyRow(glCompanyKey)
						If Not IsNothing(r) Then
							glCompanyLogo = OverrideNull(r.Item("ReportLogo"), blankString)
							If glCompanyLogo.Length > 0 Then
								Exit For
							End If
						End If
					End If
				Next
			Else
				' Without an explicit list, an inner join to the user's access rows removes
				' transactions for companies the user cannot see. Transactions with a null
				' GLCompanyKey also drop out, because the join never matches null.
				If restrictToGL = True Then
					sqlFrom.Append(" INNER JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") glcAcc ON glcAcc.JoinGLCompanyKey = t.GLCompanyKey ")
				End If
			End If
			' Office keys use the same pipe-to-comma conversion. The converted list is reused
			' later for the display names and for #OfficeKeys.
			If officeKey.Length > 0 Then
				officeKey = toSafeKeyList(Replace(officeKey, "|", COMMA))
				sqlWhere.Append(" and isnull(t.OfficeKey, 0) in (" & officeKey & ")")
			End If

			' Each of the following list filters also sets includeOther to 0 before it narrows the
			' seed query.
			If projectTypeKey.Length > 0 Then
				includeOther = 0	'7/31/08
				projectTypeKey = toSafeKeyList(Replace(projectTypeKey, "|", ","))
				sqlWhere.Append(" and isnull(p.ProjectTypeKey, 0) in (" & projectTypeKey & ")")
			End If

			If clientKey.Length > 0 And clientKey <> "-1" Then
				includeOther = 0	'7/31/08
				clientKey = toSafeKeyList(Replace(clientKey, "|", ","))
				sqlWhere.Append(" and isnull(p.ClientKey, 0) in (" & clientKey & ")")
			End If

			If projectStatusKey.Length > 0 Then
				includeOther = 0
				projectStatusKey = toSafeKeyList(Replace(projectStatusKey, "|", ","))
				sqlWhere.Append(" and isnull(p.ProjectStatusKey, 0) in (" & projectStatusKey & ")")
			End If

			' includeOther starts at 2 and ends as the last value set here. The client filters
			' above set it to 0, then a parent client or a chosen client sets it to 1. Campaign,
			' division, product, owner, account manager and project manager filters set it back to
			' 0. Example: project type "3" plus a parent client gives 0 then 1; adding a division
			' makes it 0 again.
			val = parentClientKey
			If val > ALL_VALUES Then		'7/31/08
				includeOther = 1
			Else
				If clientKey.Length > 0 And clientKey <> "-1" Then
					includeOther = 1
				End If
			End If

			' A campaign list replaces the single campaign key. Setting campaignKey to ALL_VALUES
			' keeps the single-key branch out of play, and the later delete for one campaign sits
			' in the Else branch.
			If campaignKeys.Length > 0 Then
				'03/13/13, DR 3103
				campaignKey = ALL_VALUES
				includeOther = 0
				campaignKeys = toSafeKeyList(Replace(campaignKeys, "|", COMMA))
			Else
				val = campaignKey
				' Only a positive single campaign key clears includeOther here, unlike the other
				' filters, which compare with ALL_VALUES.
				If val > 0 Then
					includeOther = 0	'7/31/08
				End If
			End If

			val = clientDivisionKey
			If val > ALL_VALUES Then
				includeOther = 0	'7/31/08
			End If

			val = clientProductKey
			If val > ALL_VALUES Then
				includeOther = 0	'7/31/08
			End If

			val = companyOwnerKey
			If val > ALL_VALUES Then
				includeOther = 0	'1/5/07
			End If

			val = accountManagerKey
			If val > ALL_VALUES Then
				includeOther = 0	'7/31/08
			End If

			val = projectManagerKey
			If val > ALL_VALUES Then
				includeOther = 0
			End If

			' Grouping on the same four columns that are inserted makes one #tRpt row per project,
			' client, status and company type.
			sqlGroupBy.Append(" group by t.ProjectKey, t.ClientKey, p.ProjectStatusKey, c.CompanyTypeKey")

			d.CommandTimeOut = 600
			d.RemoveParameters(False)
			' Runs the seed insert. The timeout is raised first because this scans transactions
			' over the whole date range.
			d.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, True)

			If d.ReturnValue() < 0 Then
				appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
				Exit Sub
			End If

			If allocateKey < 5 Then
				addCondDisplay("Allocated By = " & f.GetAllocatedByName(allocateKey))
			End If

			' A date is listed in the conditions only when it lies inside these fixed bounds, so
			' open-ended ranges show nothing.
			If startDate > #1/2/1900# Then
				addCondDisplay("Start Date = " & formatDate(startDate, culture, 0))
			End If
			If endDate < #1/1/2079# Then
				addCondDisplay("End Date = " & formatDate(endDate, culture, 0))
			End If

			If glCompanyKeys.Length > 0 Then
				addCondDisplay("Company = " & companyNames)
			End If
			If campaignKeys.Length > 0 Then
				addCondDisplay("Campaign = " & campaignNames)
			End If

			If companyTypeKey > 0 Then
				addCondDisplay("Company Type = " & f.GetCompanyTypeName(companyTypeKey))
			ElseIf companyTypeKey = -1 Then
				addCondDisplay("Company Type = - NONE - No Client Specified")	'DR #2524
			End If

			' Looks up each office name and joins the names with COMMA_SPACE. The last two
			' characters, left by the final separator, are then trimmed; the list is never empty
			' here because its length was already checked.
			Select Case officeKey.Length
				Case Is > 0
					Dim aOfficeKey() As String = officeKey.Split(COMMA)
					Dim strOffice As String = String.Empty
					For Each s As String In aOfficeKey
						strOffice = strOffice & f.GetOfficeName(CLng(s)) & COMMA_SPACE
					Next
					strOffice = strOffice.Substring(0, strOffice.Length - 2)
					addCondDisplay("Office = " & strOffice)
			End Select

			' A project type list of exactly "0" means blank was chosen. Any other non-blank list
			' is shown as names, with its final separator trimmed the same way.
			Select Case projectTypeKey
				Case "0"
					addCondDisplay("Project Type is blank")
				Case Is <> blankString
					Dim aProjectTypeKey() As String = projectTypeKey.Split(COMMA)
					Dim strProjectType As String = String.Empty
					For Each s As String In aProjectTypeKey
						strProjectType = strProjectType & f.GetProjectTypeName(CLng(s)) & COMMA_SPACE
					Next
					strProjectType = strProjectType.Substring(0, strProjectType.Length - 2)
					addCondDisplay("Project Type = " & strProjectType)
			End Select

			Select Case projectStatusKey
				Case "0"
					addCondDisplay("Project Status is blank")
				Case Is <> blankString
					Dim aProjectStatusKey() As String = projectStatusKey.Split(COMMA)
					Dim strProjectStatus As String = String.Empty
					For Each s As String In aProjectStatusKey
						strProjectStatus = strProjectStatus & f.GetStatusName(CLng(s)) & COMMA_SPACE
					Next
					strProjectStatus = strProjectStatus.Substring(0, strProjectStatus.Length - 2)
					addCondDisplay("Project Status = " & strProjectStatus)
			End Select

			' NO_VALUES means the blank value was chosen. Keys above it are shown by name;
			' anything lower, such as ALL_VALUES, shows nothing. The same pattern repeats for
			' campaign, division, product and the three user filters.
			Select Case parentClientKey
				Case NO_VALUES
					addCondDisplay("Parent Client is blank")
				Case Is > NO_VALUES
					addCondDisplay("Parent Client = " & f.GetCompanyName(parentClientKey))
			End Select

			' Each client entry is parsed with OverrideBlank, so an empty entry becomes NO_VALUES
			' and is shown as "Is Blank". Entries below NO_VALUES add nothing. The trailing
			' separator is trimmed only if some name was added.
			Dim joinedClientNames As String = ""
			If (clientKey <> "") And (clientKey <> "-1") Then
				Dim arrClientKey() As String
				Dim itmClientKey As Long
				Dim i1 As Integer
				arrClientKey = clientKey.Split(COMMA)
				For i1 = 0 To arrClientKey.Length - 1
					'11/29/05
					itmClientKey = OverrideBlank(arrClientKey(i1), NO_VALUES, blankString)
					If itmClientKey > NO_VALUES Then
						joinedClientNames = joinedClientNames & f.GetCompanyName(arrClientKey(i1)) & COMMA_SPACE
					ElseIf itmClientKey = NO_VALUES Then
						joinedClientNames = joinedClientNames & "Is Blank" & COMMA_SPACE
					End If
				Next

				If joinedClientNames.Length > 0 Then
					joinedClientNames = joinedClientNames.Substring(0, joinedClientNames.Length - 2)
				End If
			End If

			If joinedClientNames.Length > 0 Then
				addCondDisplay("Client = " & joinedClientNames)
			End If

			Select Case campaignKey
				Case NO_VALUES
					addCondDisplay("Campaign is blank")
				Case Is > NO_VALUES
					addCondDisplay("Campaign = " & f.GetCampaignName(campaignKey))
			End Select

			Select Case clientDivisionKey
				Case NO_VALUES
					addCondDisplay("Division is blank")
				Case Is > NO_VALUES
					addCondDisplay("Division = " & f.GetClientDivisionName(clientDivisionKey))
			End Select

			Select Case clientProductKey
				Case NO_VALUES
					addCondDisplay("Product is blank")
				Case Is > NO_VALUES
					addCondDisplay("Product = " & f.GetClientProductName(clientProductKey))
			End Select

			Select Case companyOwnerKey
				Case NO_VALUES
					addCondDisplay("Company Owner is blank")
				Case Is > NO_VALUES
					addCondDisplay("Company Owner  = " & f.GetUserName(companyOwnerKey))
			End Select

			Select Case accountManagerKey
				Case NO_VALUES
					addCondDisplay("Account Manager is blank")
				Case Is > NO_VALUES
					addCondDisplay("Account Manager = " & f.GetUserName(accountManagerKey))
			End Select
			Select Case projectManagerKey
				Case NO_VALUES
					addCondDisplay("Project Manager is blank")
				Case Is > NO_VALUES
					addCondDisplay("Project Manager = " & f.GetUserName(projectManagerKey))
			End Select

			If salesPersonKey > 0 Then
				'11/21/12; Rpt-295
				addCondDisplay("Sales Person = " & f.GetUserName(salesPersonKey))
			End If

			' Only 0 and 1 produce a line; any other value, including the all setting, shows no
			' open or closed condition.
			Select Case projectClosed
				Case 0
					addCondDisplay("Project is Open")
				Case 1
					addCondDisplay("Project is Closed")
			End Select

			Select Case CampaignActive
				Case 0
					addCondDisplay("Campaign is not Active")
				Case 1
					addCondDisplay("Campaign is Active")
			End Select

			' This condition is always shown, as Yes only for the value 1 and No for everything
			' else.
			If subtractCostsBeforeAllocation = 1 Then
				addCondDisplay("Subtract Costs Before Allocation = Yes")
			Else
				addCondDisplay("Subtract Costs Before Allocation = No")
			End If

			d.RemoveParameters(False)
			' The table is always created, even when empty. Entries below ZERO_VALUES are skipped,
			' and each insert clears parameters first.
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
			If glCompanyKeys <> "" Then
				Dim arrGLCompanyKey() As String = glCompanyKeys.Split(COMMA)
				Dim itmGLCompanyKey As Long
				For i As Integer = 0 To arrGLCompanyKey.Length - 1
					itmGLCompanyKey = OverrideBlank(arrGLCompanyKey(i), ZERO_VALUES, blankString)
					If itmGLCompanyKey >= ZERO_VALUES Then
						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & itmGLCompanyKey.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
			' Only one class key can be chosen, so at most one row is inserted, and none when the
			' key is below ZERO_VALUES.
			If classKey >= ZERO_VALUES Then
				d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & classKey.ToString & ")", True)
			End If

			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)
			' A chosen office list is copied one key at a time. With no choice, every office of
			' the company is loaded, plus 0.
			If officeKey <> "" Then
				Dim arrOfficeKey() As String = officeKey.Split(COMMA)
				Dim itmOfficeKey As Long
				For i As Integer = 0 To arrOfficeKey.Length - 1
					itmOfficeKey = OverrideBlank(arrOfficeKey(i), ZERO_VALUES, blankString)
					If itmOfficeKey >= ZERO_VALUES Then
						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & itmOfficeKey.ToString & ")", True)
					End If
				Next
			Else
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) Select OfficeKey from tOffice (nolock) where CompanyKey = " & companyKey, True)
				'32893 - Include the blank office when including all offices
				d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (0)", True)
			End If

			d.RemoveParameters(False)
			' @OfficeKey is sent as null because the office choice is carried only by #OfficeKeys.
			' includeOther goes out as a TinyInt, with the value 0, 1 or 2 settled above.
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(DBNull.Value), 0, 0)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, startDate, 0, 0)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, endDate, 0, 0)
			d.AddParameter("@AllocateBy", SqlDbType.SmallInt, 16, allocateKey, 0, 0)
			d.AddParameter("@IncludeOther", SqlDbType.TinyInt, 16, includeOther, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@SubtractCostsBeforeAllocation", subtractCostsBeforeAllocation, 0, 0)

			d.ExecNonQuery("spRptProfitByProjectMulti")

			' Return values of -100 or lower mean too many rows: the value is negated into count,
			' so -250 gives 250, for tooManyRecordsMsg. An empty message ends the procedure
			' without an error. Other negative values give the generic error.
			If d.ReturnValue < 0 Then
				If d.ReturnValue <= -100 Then
					count = d.ReturnValue * -1
					msg = tooManyRecordsMsg("project", "#tRpt", count)
					If Len(msg) > 0 Then
						appendError(msg, "row", "", "")
					End If
					Exit Sub
				Else
					appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
					Exit Sub
				End If
			End If

			sql = New StringBuilder
			'#    Delete non-specified GL Companies, if any were specified.

			If glCompanyKeys.Length > 0 Then
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" AND ISNULL(p.GLCompanyKey, 0) NOT IN (" & glCompanyKeys & ")")
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			'#2044; part of #799.
			sql = New StringBuilder
			'#    Delete non-specified Project types, if any were specified.
			If projectTypeKey.Length > 0 Then
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" AND ISNULL(p.ProjectTypeKey, 0) NOT IN (" & projectTypeKey & ")")
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			' The client list is checked against the project's own ClientKey, and null is treated
			' as 0.
			If clientKey.Length > NO_VALUES And clientKey <> "-1" Then		   '12/01/05
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" AND ISNULL(p.ClientKey, 0) NOT IN (" & clientKey & ")")
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			sql = New StringBuilder
			'#    Delete non-specified Project Status, if any were specified.
			If projectStatusKey.Length > 0 Then
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" AND ISNULL(p.ProjectStatusKey, 0) NOT IN (" & projectStatusKey & ")")
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			' With a parent client chosen: rows with no client go; other parent companies go;
			' non-parent clients whose ParentCompanyKey differs go. Example with 12: client 12
			' stays, a child of 12 stays, and a child of 9 is deleted. A client list can then
			' narrow the result further.
			val = parentClientKey
			If val > ALL_VALUES Then
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) = 0")

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With

				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tCompany c (nolock)")
					.Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
					.Append(" And #tRpt.ClientKey <> " & val)
					.Append(" And c.ParentCompany = 1 ")

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With

				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tCompany c (nolock)")
					.Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
					.Append(" And ISNULL(c.ParentCompanyKey, 0) <> " & val)
					.Append(" And c.ParentCompany = 0 ")

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With

				If (clientKey.Length > 0) And clientKey <> "-1" Then
					sql = New StringBuilder
					With sql
						.Append("DELETE #tRpt")
						.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) NOT IN (" & clientKey & ")")

						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, .ToString, True)
					End With
				End If
			Else
				If (clientKey.Length > 0) And clientKey <> "-1" Then
					' A client choice of exactly "0" keeps only rows with no client; any other
					' list keeps rows whose client, with null as 0, is in the list.
					If clientKey = "0" Then
						'10/19/06
						sql = New StringBuilder
						With sql
							.Append("DELETE #tRpt")
							.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) >  0 ")

							d.RemoveParameters(False)
							d.ExecNonQuery(CommandType.Text, .ToString, True)
						End With
					Else
						sql = New StringBuilder
						With sql
							.Append("DELETE #tRpt")
							.Append(" WHERE ISNULL(#tRpt.ClientKey, 0) not in (" & clientKey & ")")

							d.RemoveParameters(False)
							d.ExecNonQuery(CommandType.Text, .ToString, True)
						End With
					End If
				End If
			End If

			'***    Delete non-specified Division, if it was specified.
			val = clientDivisionKey
			' Division and product are read from the project, not the client, through an inner
			' join, so rows whose project is missing are not affected.
			If val > ALL_VALUES Then		 '10/18/06
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM #tRpt")
					.Append(" INNER JOIN tProject p (nolock) On #tRpt.ProjectKey = p.ProjectKey")
					.Append(" WHERE ISNULL(p.ClientDivisionKey, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			'***    Delete non-specified Product, if it was specified.
			val = clientProductKey
			If val > ALL_VALUES Then 	'10/18/06
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM #tRpt")
					.Append(" INNER JOIN tProject p (nolock) On #tRpt.ProjectKey = p.ProjectKey")
					.Append(" WHERE ISNULL(p.ClientProductKey, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			'***    Delete non-specified Account Manager, if it was specified.
			val = accountManagerKey
			' The account manager and project manager filters compare against the user keys stored
			' on the project row.
			If val > ALL_VALUES Then 	'10/18/06
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" And ISNULL(p.AccountManager, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			val = projectManagerKey
			If val > ALL_VALUES Then
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" And ISNULL(p.ProjectManager, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			'1/5/07
			val = salesPersonKey
			' Rows without a client count as having no sales person. They do not join tCompany in the
			' owner filter, which leaves them in place.
			If val > ALL_VALUES Then
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM #tRpt")
					.Append(" LEFT OUTER JOIN tCompany c (nolock) ON #tRpt.ClientKey = c.CompanyKey")
					.Append(" WHERE ISNULL(c.SalesPersonKey, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			val = companyOwnerKey
			' Only rows that match a tCompany row are checked, so rows with no client remain
			' whatever owner is chosen.
			If val > ALL_VALUES Then
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tCompany c (nolock)")
					.Append(" WHERE #tRpt.ClientKey = c.CompanyKey")
					.Append(" And ISNULL(c.ContactOwnerKey, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			'***	 Delete projects based on Project Closed Designator.
			val = projectClosed
			' projectClosed 0 or 1 keeps projects whose Closed flag, with null as 0, equals it;
			' values at or below ALL_VALUES skip the filter.
			If val > ALL_VALUES Then
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tProject p (nolock)")
					.Append(" WHERE #tRpt.ProjectKey = p.ProjectKey")
					.Append(" And ISNULL(p.Closed, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			val = companyTypeKey
			' Any company type other than ZERO_VALUES keeps only rows whose CompanyTypeKey, with
			' null as 0, equals it. This uses the type recorded in #tRpt by the seed insert.
			If val <> ZERO_VALUES Then
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" WHERE ISNULL(#tRpt.CompanyTypeKey, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			sql = New StringBuilder
			' These deletes read #tRpt.CampaignKey, which the seed insert leaves null; rows that
			' still have no campaign count as 0 under ISNULL.
			If campaignKeys.Length > NO_VALUES Then
				'03/13/13, DR 3103
				With sql
					.Append("DELETE #tRpt")
					.Append(" WHERE ISNULL(CampaignKey, 0) NOT IN (" & campaignKeys & ")")
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			Else
				val = campaignKey
				If val > ALL_VALUES Then
					sql = New StringBuilder
					With sql
						.Append("DELETE #tRpt")
						.Append(" WHERE ISNULL(CampaignKey, 0) <> " & val)

						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, .ToString, True)
					End With
				End If
			End If

			' val is whatever was last assigned. When no campaign list was given it holds
			' campaignKey, and if that equals ZERO_VALUES_MINUS_2 every row that has a campaign is
			' removed.
			If val = ZERO_VALUES_MINUS_2 Then
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" WHERE ISNULL(CampaignKey, 0) <> 0 ")

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If

			val = CampaignActive
			' The join to tCampaign checks only rows that have a campaign. Rows with no campaign
			' key never match, so they survive either active setting.
			If val > ALL_VALUES Then
				sql = New StringBuilder
				With sql
					.Append("DELETE #tRpt")
					.Append(" FROM tCampaign c (nolock)")
					.Append(" WHERE #tRpt.CampaignKey = c.CampaignKey")
					.Append(" And ISNULL(c.Active, 0) <> " & val)

					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, .ToString, True)
				End With
			End If
		End Sub

#End Region
	End Class
End Namespace
