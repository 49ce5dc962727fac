' Collects the data for a project budget analysis report into the session temp table #tRpt. It
' reads the filter options from rptOptions and creates #tRpt with fixed columns plus calculated
' and custom columns. It then inserts the project rows that pass the filters and writes a readable
' list of the active filters to dynamicConditions. Next it works out which hours and money
' measures the report's fields need, widens that set to the parts each total is built from, and
' passes the result as 0/1 flags with the date range to spRptProjectBudgetAnalysisMulti. The steps
' share the db object, the class-level SQL builders and #tRpt, so they must run in this order. A
' negative ReturnValue at any step records an error through appendError and ends the method.
Option Explicit On 

Imports System.Text
Imports System.Math
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports ActiveReports.Document
Imports ActiveReports6.DataSources
Imports ActiveReports.Export.Pdf.Section
Imports ActiveReports.Export.Xls.Section
Imports ActiveReports.Export.Rtf.Section
Imports WJAPP.Framework.EmailManager
Imports WJAPP.Framework
Imports WJAPP
Imports GALTEVIO
Imports ActiveReports6
Imports nsoftware.IPWorksSSL
Imports ActiveReports.Export.Tiff.Section
Imports System.Drawing.Printing
Imports com.TheSilentGroup.Fluorine.IO
Imports nsoftware.InEBank
Imports System.Text.RegularExpressions
Imports WJAPP.Framework.Reporting


Namespace WJAPP.Framework.Reporting
Partial Public Class ReportingManager
	Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "/  Project Budget Analysis"

	''' <summary>
	''' Runs three statements in order on one connection: create #tRpt, insert the filtered
	''' projects, then call the budget procedure with measure flags. Callers get no return value;
	''' failures show up only through appendError, and #tRpt is left in whatever state the last
	''' successful step produced.
	''' </summary>
	Private Sub selectProjectBudgetAnalysisData()

		' Holds the human-readable filter summary, joined with ", " and copied to
		' dynamicConditions once every filter has been checked.
		Dim dynamicConds As New StringBuilder
		' Used for lookups by key: the GL company row and the office, company, project type, team,
		' campaign, division, user and product names shown in the heading.
		Dim functions As New GALTEVIO.Framework.Functions

		' Dates stay as strings here; a blank option gives a blank string, and that blank string
		' is what the heading checks and what DBValue receives later.
		Dim startdate As String = OverrideBlank(rptOptions("StartDate"))
		Dim enddate As String = OverrideBlank(rptOptions("EndDate"))
		' Any option read with a default of -1 means "no filter" throughout this method, 0 means
		' "blank" and a positive key selects one record.
		Dim dateRangeKey As Short = CShort(OverrideBlank(rptOptions("DateRangeKey"), 0))
		Dim glCompanyKey As Long = OverrideBlank(rptOptions("GLCompanyKey"), -1)
		Dim officeKey As Long = OverrideBlank(rptOptions("OfficeKey"), -1)
		Dim parentClientKey As Long = OverrideBlank(rptOptions("ParentClientKey"), -1)
		Dim projectTypeKey As Long = OverrideBlank(rptOptions("ProjectTypeKey"), -1)
		' ProjectStatusKeys is a pipe-separated list of keys rather than a single key, so it
		' defaults to an empty string instead of -1.
		Dim projectStatusKey As String = OverrideBlank(rptOptions("ProjectStatusKeys"), "")
		Dim teamKey As Long = OverrideBlank(rptOptions("TeamKey"), -1)
		Dim clientKey As Long = OverrideBlank(rptOptions("ClientKey"), -1)
		Dim campaignKey As Long = OverrideBlank(rptOptions("CampaignKey"), -1)
		' Only the value 1 turns on the active-campaign join and the matching heading text; any
		' other value is ignored.
		Dim activeCampaignsOnly As Integer = CInt(OverrideBlank(rptOptions("ActiveCampaignsOnly"), 0))
		Dim clientDivisionKey As Long = OverrideBlank(rptOptions("ClientDivisionKey"), -1)
		Dim clientProductKey As Long = OverrideBlank(rptOptions("ClientProductKey"), -1)
		Dim accountManagerKey As Long = OverrideBlank(rptOptions("AccountManagerKey"), -1)
		Dim projectBillingStatusKey As Long = OverrideBlank(rptOptions("ProjectBillingStatusKey"), -1)
		Dim active As Long = OverrideBlank(rptOptions("Active"), -1)
		Dim closed As Long = OverrideBlank(rptOptions("Closed"), -1)
		Dim currencyID As String = OverrideBlank(rptOptions("CurrencyID"), "")
		' When MultiCurrency is 1, the currency filter is applied even if CurrencyID is blank. A
		' blank CurrencyID then matches only projects whose currency is null or empty.
		Dim useMultiCurrency As Long = OverrideBlank(rptOptions("MultiCurrency"), 0)

		' A missing RestrictToGLCompany preference counts as 0. It is used only when no GL company
		' filter was chosen.
		Dim bRestrictGLComp As Boolean = DBBool(OverrideNull(permissions.Pref("RestrictToGLCompany"), 0))
		Dim glCName As String = ""

		' A date range key of 0 wipes both dates. The heading then shows no date text, and blank
		' dates are passed to the procedure whatever StartDate and EndDate held.
		If dateRangeKey = 0 Then
			startdate = ""
			enddate = ""
		End If

		' Both column lists are stored in class fields; this method does not read them again after
		' setting them.
		userFields = {"ProjectKey", "ProjectName", "ClientProjectNumber", "NonBillable", "ProjectStartDate", _
			"ProjectDueDate", "ProjectCloseDate", "TaskKey", "Entity", "EntityKey"}

		userGroupBy = {"ProjectKey", "ProjectName", "ProjectNumber", "ClientProjectNumber", "NonBillable", "ProjectStartDate", _
			"ProjectDueDate", "ProjectCloseDate", "TaskKey", "Entity", "EntityKey", "RetainerStartDate", "RetainerEndDate"}


		' Clears parameters left over from an earlier command so that the CREATE TABLE text runs
		' with none attached.
		db.RemoveParameters()
		' A local temp table such as #tRpt exists only in the database session that created it.
		' The create, the insert and the procedure call must therefore all run on the same open
		' connection.
		db.AutoCloseConnection = False

		'Build Temp Table
		sql = New StringBuilder
		' Column names here must match the insert list below and any columns the procedure fills.
		' A name missing from this list makes the later statements fail when they refer to it.
		sql.Append("create table #tRpt (")
		sql.Append("ProjectKey int null")
		sql.Append(",CustomFieldKey int null")
		sql.Append(",TaskKey int null")
		sql.Append(",Entity VARCHAR(20) null")
		sql.Append(",EntityKey int null")
		sql.Append(",ProjectNumber varchar(50) null")
		sql.Append(",ProjectName varchar(100) null")
		sql.Append(",ProjectTypeName varchar(100) null")
		sql.Append(",ProjectStartDate smalldatetime null")
		sql.Append(",ProjectDueDate smalldatetime null")
		sql.Append(",ProjectCloseDate smalldatetime null")
		sql.Append(",RetainerName varchar(200) null")
		sql.Append(",RetainerAmount money null")
		sql.Append(",RetainerStartDate smalldatetime null")
		sql.Append(",RetainerEndDate smalldatetime null")
		sql.Append(",GLCompanyKey int null")
		sql.Append(",GLCompanyName varchar(500) null")
		sql.Append(",OfficeKey int null")
		sql.Append(",OfficeName varchar(200) null")
		sql.Append(",ProjectBillingStatusKey int null")
		sql.Append(",ProjectBillingStatusFullName varchar(100) null")
		sql.Append(",BillingMethod varchar(25) null")
		sql.Append(",ProjectTeamKey int null")
		sql.Append(",ProjectTeamName varchar(200) null")
		sql.Append(",ClassKey int null")
		sql.Append(",ClassID varchar(50) null")
		sql.Append(",ClassName varchar(200) null")
		sql.Append(",CampaignID varchar(50) null")
		sql.Append(",CampaignName varchar(200) null")
		sql.Append(",CampaignSegment varchar(500) null")
		sql.Append(",ParentClientID varchar(50) null")
		sql.Append(",ParentClientName varchar(200) null")
		sql.Append(",ProjectStatusNotes varchar(100) null")
		sql.Append(",ClientKey int null")
		sql.Append(",ClientID varchar(50) null")
		sql.Append(",ClientName varchar(200) null")
		sql.Append(",CompanyTypeName varchar(50) null")
		sql.Append(",DivisionName varchar(300) null")
		sql.Append(",ProductName varchar(300) null")
		sql.Append(",AccountManager varchar(200) null")
		sql.Append(",ClientProjectNumber varchar(200) null")
		sql.Append(",NonBillable varchar(3) null")
		sql.Append(",CurrencyID varchar(10) null")
		sql.Append(",CurrentBudgetHours decimal(24,4) null")
		sql.Append(",CurrentBudgetLaborNet money null")
		sql.Append(",CurrentBudgetLaborGross money null")
		sql.Append(",CurrentBudgetExpenseNet money null")
		sql.Append(",CurrentBudgetExpenseGross money null")
		sql.Append(",CurrentBudgetContingency money null")
		sql.Append(",CurrentTotalBudget money null")
		sql.Append(",CurrentTotalBudgetCont money null")
		sql.Append(",COBudgetHours decimal(24,4) null")
		sql.Append(",COBudgetLaborNet money null")
		sql.Append(",COBudgetLaborGross money null")
		sql.Append(",COBudgetExpenseNet money null")
		sql.Append(",COBudgetExpenseGross money null")
		sql.Append(",COBudgetContingency money null")
		sql.Append(",COTotalBudget money null")
		sql.Append(",COTotalBudgetCont money null")
		sql.Append(",OriginalBudgetHours decimal(24,4) null")
		sql.Append(",OriginalBudgetLaborNet money null")
		sql.Append(",OriginalBudgetLaborGross money null")
		sql.Append(",OriginalBudgetExpenseNet money null")
		sql.Append(",OriginalBudgetExpenseGross money null")
		sql.Append(",OriginalBudgetContingency money null")
		sql.Append(",OriginalTotalBudget money null")
		sql.Append(",OriginalTotalBudgetCont money null")
		sql.Append(",Hours decimal(24,4) null")
		sql.Append(",HoursBilled decimal(24,4) null")
		sql.Append(",HoursInvoiced decimal(24,4) null")
		sql.Append(",HoursWriteOff decimal(24,4) null")
		sql.Append(",HoursAfterWriteOff decimal(24,4) null")
		sql.Append(",LaborNet money null")
		sql.Append(",LaborGross money null")
		sql.Append(",LaborBilled money null")
		sql.Append(",LaborInvoiced money null")
		sql.Append(",LaborUnbilled money null")
		sql.Append(",LaborWriteOff money null")
		sql.Append(",LaborGrossAfterWriteOff money null")
		sql.Append(",OpenOrdersNet money null")
		sql.Append(",OutsideCostsNet money null")
		sql.Append(",InsideCostsNet money null")
		sql.Append(",OpenOrdersGrossUnbilled money null")
		sql.Append(",OutsideCostsGrossUnbilled money null")
		sql.Append(",InsideCostsGrossUnbilled money null")
		sql.Append(",OutsideCostsGross money null")
		sql.Append(",InsideCostsGross money null")
		sql.Append(",OrderPrebilled money null")
		sql.Append(",ExpenseWriteOff money null")
		sql.Append(",ExpenseBilled money null")
		sql.Append(",ExpenseInvoiced money null")
		sql.Append(",AdvanceBilled money null")
		sql.Append(",AdvanceBilledOpen money null")
		sql.Append(",AmountBilled money null")
		sql.Append(",AmountBilledNoTax money null")
		sql.Append(",TotalCostsNet money null")
		sql.Append(",TotalCostsGrossUnbilled money null")
		sql.Append(",TotalCostsGross money null")
		sql.Append(",TotalNet money null")
		sql.Append(",TotalGrossUnbilled money null")
		sql.Append(",TotalGross money null")
		sql.Append(",TotalGrossAfterWriteOff money null")
		sql.Append(",VoucherGross money null")
		sql.Append(",TotalCostsGrossAfterWriteOff money null")
		sql.Append(",TotalCostsGrossAfterWriteOffNoOrder money null")
		sql.Append(",HoursBilledRemaining decimal(24,4) null")
		sql.Append(",HoursBilledRemainingP decimal(24,4) null")
		sql.Append(",HoursRemaining decimal(24,4) null")
		sql.Append(",HoursRemainingP decimal(24,4) null")
		sql.Append(",HoursAfterWriteOffRemaining decimal(24,4) null")
		sql.Append(",HoursAfterWriteOffRemainingP decimal(24,4) null")
		sql.Append(",LaborNetRemaining money null")
		sql.Append(",LaborNetRemainingP decimal(24,4) null")
		sql.Append(",LaborGrossRemaining money null")
		sql.Append(",LaborGrossRemainingP decimal(24,4) null")
		sql.Append(",LaborGrossAfterWriteOffRemaining money null")
		sql.Append(",LaborGrossAfterWriteOffRemainingP decimal(24,4) null")
		sql.Append(",CostsGrossAfterWriteOffRemaining money null")
		sql.Append(",CostsGrossAfterWriteOffRemainingP decimal(24,4) null")
		sql.Append(",CostsGrossAfterWriteOffNoOrderRemaining  money null")
		sql.Append(",CostsGrossAfterWriteOffNoOrderRemainingP decimal(24,4) null")
		sql.Append(",CostsNetRemaining money null")
		sql.Append(",CostsNetRemainingP decimal(24,4) null")
		sql.Append(",CostsGrossRemaining money null")
		sql.Append(",CostsGrossRemainingP decimal(24,4) null")
		sql.Append(",ToBillRemaining money null")
		sql.Append(",ToBillRemainingP decimal(24,4) null")
		sql.Append(",GrossRemaining money null")
		sql.Append(",GrossRemainingP decimal(24,4) null")
		sql.Append(",BilledDifference money null")
		sql.Append(",ProjectStatus varchar(200) null")
		sql.Append(",DetailedNotes varchar(4000) null")
		sql.Append(",TransferInLabor money null")
		sql.Append(",TransferOutLabor money null")
		sql.Append(",TransferInExpense money null")
		sql.Append(",TransferOutExpense money null")
		sql.Append(",AllocatedHours decimal(24,4) null")
		sql.Append(",FutureAllocatedHours decimal(24,4) null")
		sql.Append(",AllocatedGross money null")
		sql.Append(",FutureAllocatedGross money null")
		sql.Append(",LORROLIXPrevYearGross money null")
		sql.Append(",LORROLIXCurrYearGross money null")
		sql.Append(",LORROLIXPastWeekLaborGross money null")
		sql.Append(",LORROLIXPastWeekExpenseGross money null")
		' The six KeyPeople columns receive user full names from the six tUser joins below, one
		' column for each project key-person slot.
		sql.Append(",KeyPeople1 varchar(200)")
		sql.Append(",KeyPeople2 varchar(200)")
		sql.Append(",KeyPeople3 varchar(200)")
		sql.Append(",KeyPeople4 varchar(200)")
		sql.Append(",KeyPeople5 varchar(200)")
		sql.Append(",KeyPeople6 varchar(200)")
		sql.Append(",BillingGroupCode varchar(50)")
		sql.Append(",AmountPaid money null")
		' The calculated-field and custom-field helpers append further column definitions to the
		' same builder. They have to run before the closing parenthesis is added.
		addTempTableCalcFields(sql)
		addTempTableCustomFields(sql)

		sql.Append(")")
		' A failed create stops the method before anything tries to insert into a table that does
		' not exist.
		db.ExecNonQuery(CommandType.Text, sql.ToString, False)
		If db.ReturnValue < 0 Then
			Me.appendError("The report could not be run, error: " & db.ReturnValue)
			Exit Sub
		End If

		'************************************************************************
		' Build The Base SQL For Budget
		'************************************************************************

		sqlSelect = New StringBuilder
		' sqlGroupBy is never appended to in this method. It adds nothing to the insert, so each
		' joined project row is inserted ungrouped.
		sqlFrom = New StringBuilder
		sqlWhere = New StringBuilder
		sqlGroupBy = New StringBuilder

		' Only project-level descriptive columns are filled here. The hours and money columns stay
		' null for the procedure call at the end.
		sqlSelect.Append("insert #tRpt (ProjectKey, CustomFieldKey, ProjectBillingStatusKey, ClientKey, GLCompanyKey, OfficeKey, ProjectStatus, DetailedNotes, CompanyTypeName, ProjectTeamKey, ProjectTeamName, ProjectStartDate, ProjectDueDate, ProjectCloseDate")
		sqlSelect.Append(" , RetainerName, RetainerAmount, RetainerStartDate, RetainerEndDate, CurrencyID, KeyPeople1, KeyPeople2, KeyPeople3, KeyPeople4, KeyPeople5, KeyPeople6)")
		sqlSelect.Append(" select p.ProjectKey, p.CustomFieldKey, p.ProjectBillingStatusKey, p.ClientKey, p.GLCompanyKey, p.OfficeKey, ps.ProjectStatus, p.DetailedNotes, ct.CompanyTypeName, t.TeamKey, t.TeamName")
		' Building a month/day/year string and casting it back to smalldatetime drops the time of
		' day. A start date with an afternoon time becomes midnight of the same day, so later date
		' comparisons work on whole days.
		sqlSelect.Append(" , Cast(Cast(Month(p.StartDate) as varchar) + '/' + Cast(Day(p.StartDate) as varchar) + '/' + Cast(Year(p.StartDate) as varchar) as smalldatetime)")
		sqlSelect.Append(" , Cast(Cast(Month(p.CompleteDate) as varchar) + '/' + Cast(Day(p.CompleteDate) as varchar) + '/' + Cast(Year(p.CompleteDate) as varchar) as smalldatetime)")
		sqlSelect.Append(" , Cast(Cast(Month(p.ProjectCloseDate) as varchar) + '/' + Cast(Day(p.ProjectCloseDate) as varchar) + '/' + Cast(Year(p.ProjectCloseDate) as varchar) as smalldatetime)")
		' The retainer title, amount and dates come from a left join. Projects without a retainer
		' still get a row, with these columns left null.
		sqlSelect.Append(" , rt.Title, rt.AmountPerPeriod ")
		sqlSelect.Append(" , Cast(Cast(Month(rt.StartDate) as varchar) + '/' + Cast(Day(rt.StartDate) as varchar) + '/' + Cast(Year(rt.StartDate) as varchar) as smalldatetime)")
		' RetainerEndDate is filled from the retainer's LastBillingDate, not from a separate end
		' date column.
		sqlSelect.Append(" , Cast(Cast(Month(rt.LastBillingDate) as varchar) + '/' + Cast(Day(rt.LastBillingDate) as varchar) + '/' + Cast(Year(rt.LastBillingDate) as varchar) as smalldatetime)")
		sqlSelect.Append(" , p.CurrencyID")
		' Concatenating with + in SQL yields null if either name part is null. A key-person slot
		' with no matching user therefore stays null rather than showing a lone space.
		sqlSelect.Append(" , u1.FirstName + ' ' + u1.LastName as KeyPeople1")
		sqlSelect.Append(" , u2.FirstName + ' ' + u2.LastName as KeyPeople2")
		sqlSelect.Append(" , u3.FirstName + ' ' + u3.LastName as KeyPeople3")
		sqlSelect.Append(" , u4.FirstName + ' ' + u4.LastName as KeyPeople4")
		sqlSelect.Append(" , u5.FirstName + ' ' + u5.LastName as KeyPeople5")
		sqlSelect.Append(" , u6.FirstName + ' ' + u6.LastName as KeyPeople6")

		' The inner joins to project status and client company drop any project whose status key
		' or client key has no matching row.
		sqlFrom.Append(" from tProject p (nolock) inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey ")
		sqlFrom.Append(" inner join tCompany c (nolock) on p.ClientKey = c.CompanyKey ")
		' The company type, retainer, team and user tables use left outer joins, so a missing
		' lookup leaves the column null without removing the project.
		sqlFrom.Append(" left outer join tCompanyType ct (nolock) on c.CompanyTypeKey = ct.CompanyTypeKey ")
		sqlFrom.Append(" left outer join tRetainer rt (nolock) on p.RetainerKey = rt.RetainerKey ")
		sqlFrom.Append(" left outer join tTeam t (nolock) on p.TeamKey = t.TeamKey ")

		sqlFrom.Append(" left outer join tUser u1 (nolock) on p.KeyPeople1 = u1.UserKey ")
		sqlFrom.Append(" left outer join tUser u2 (nolock) on p.KeyPeople2 = u2.UserKey ")
		sqlFrom.Append(" left outer join tUser u3 (nolock) on p.KeyPeople3 = u3.UserKey ")
		sqlFrom.Append(" left outer join tUser u4 (nolock) on p.KeyPeople4 = u4.UserKey ")
		sqlFrom.Append(" left outer join tUser u5 (nolock) on p.KeyPeople5 = u5.UserKey ")
		sqlFrom.Append(" left outer join tUser u6 (nolock) on p.KeyPeople6 = u6.UserKey ")

		' The inner join to active campaigns removes every project with no campaign or with an
		' inactive one, on top of any campaign key filter.
		If activeCampaignsOnly = 1 Then
			sqlFrom.Append(" inner join tCampaign camp (nolock) on p.CampaignKey = camp.CampaignKey and camp.Active = 1 ")
		End If

		' The restrict clause from rptDef and the restrictOptions parameter always opens the WHERE
		' clause. Each later filter is appended with " and ", so this clause must not be empty.
		restrictWhereClause = buildRestrictClause(rptDef, parms("restrictOptions"))

		sqlWhere.Append(" where " & restrictWhereClause)

		' val is reused for every filter and takes numbers and strings in turn. Each filter sets
		' it again before testing it.
		val = glCompanyKey
		' With isnull(...,0), a key of 0 matches projects whose GL company is null or 0. For
		' example, GLCompanyKey 0 lists projects with no company, while 5 lists only company 5.
		If val > -1 Then
			sqlWhere.Append(" and isnull(p.GLCompanyKey, 0) = " & val)
			' Only a real company key loads the name for the heading and sets glCompanyLogo; a key
			' of 0 leaves both untouched.
			If val > 0 Then
				With functions.GetGLCompanyRow(glCompanyKey)
					glCName = OverrideNull(.Item("GLCompanyName"), "")
					glCompanyLogo = OverrideNull(.Item("ReportLogo"), "")
				End With
			End If
		Else
			' When no company was chosen and the user is restricted, rows are limited to GL
			' companies listed for userKey in tUserGLCompanyAccess. Null companies count as 0
			' here.
			If bRestrictGLComp Then sqlWhere.Append(" AND ISNULL(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")")
		End If

		val = officeKey
		If val > -1 Then sqlWhere.Append(" and isnull(p.OfficeKey, 0) = " & val)

		val = projectTypeKey
		If val > -1 Then sqlWhere.Append(" and isnull(p.ProjectTypeKey, 0) = " & val)

		' An empty status list adds no status filter at all, so every status is included.
		val = projectStatusKey
		If val.Length > 0 Then
			' Strips every character except digits, pipes and hyphens, then turns pipes into
			' commas. The input "3|7|12" becomes the IN list "3,7,12".
			val = Replace(Regex.Replace(projectStatusKey, "[^0-9|-]", ""), "|", ",")
			sqlWhere.Append(" and isnull(p.ProjectStatusKey, 0) in (" & val & ")")
		End If

		val = teamKey
		If val > -1 Then sqlWhere.Append(" and isnull(p.TeamKey, 0) = " & val)

		val = projectBillingStatusKey
		If val > -1 Then sqlWhere.Append(" and isnull(p.ProjectBillingStatusKey, 0) = " & val)

		' Active and Closed compare the flag directly with no isnull. A value of 0 or 1 therefore
		' never matches a project whose flag is null.
		val = active
		If val > -1 Then sqlWhere.Append(" and p.Active = " & val)

		val = closed
		If val > -1 Then sqlWhere.Append(" and p.Closed = " & val)

		' Choosing a parent client adds an outer join on the client's parent company, so clients
		' with no parent match the blank filter. The client filter is applied the same way in both branches.
		val = parentClientKey
		If val > -1 Then
			sqlFrom.Append(" left outer join tCompany pc (nolock) on c.ParentCompanyKey = pc.CompanyKey")
			sqlWhere.Append(" and isnull(pc.CompanyKey, 0) = " & val)

			val = clientKey
			If val > -1 Then sqlWhere.Append(" and isnull(c.CompanyKey, 0) = " & val)
		Else
			val = clientKey
			If val > -1 Then sqlWhere.Append(" and isnull(c.CompanyKey, 0) = " & val)
		End If

		' The campaign key filter is separate from the active-campaign join above, and either can
		' be used alone.
		val = campaignKey
		If val > -1 Then sqlWhere.Append(" and isnull(p.CampaignKey, 0) = " & val)

		val = clientDivisionKey
		If val > -1 Then sqlWhere.Append(" and isnull(p.ClientDivisionKey, 0) = " & val)

		val = clientProductKey
		If val > -1 Then sqlWhere.Append(" and isnull(p.ClientProductKey, 0) = " & val)

		val = accountManagerKey
		' The account manager filter compares the project's AccountManager column with the chosen
		' user key. A key of 0 matches projects with no account manager.
		If val > -1 Then sqlWhere.Append(" and isnull(p.AccountManager, 0) = " & val)

		' Doubling single quotes keeps the currency code inside the SQL string literal. For
		' example, a value containing O'X is written as 'O''X'.
		If useMultiCurrency = 1 Then sqlWhere.Append(" and isnull(p.CurrencyID, '') = '" & Replace(currencyID, "'", "''") & "' ")

		'customize Report Heading
		If startdate.Length > 0 Then dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Start Date = " & FormatDate(startdate, culture))
		If enddate.Length > 0 Then dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "End Date = " & FormatDate(enddate, culture))

		' Each Select Case handles only 0 and positive keys, so a key of -1 adds nothing to the
		' heading.
		Select Case officeKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Office is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Office = " & functions.GetOfficeName(officeKey))
		End Select

		Select Case glCompanyKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Company is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Company = " & glCName)
		End Select

		Select Case parentClientKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Parent Client is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Parent Client = " & functions.GetCompanyName(parentClientKey))
		End Select

		Select Case projectTypeKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Project Type is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Project Type = " & functions.GetProjectTypeName(projectTypeKey))
		End Select

		Select Case teamKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Project Team is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Project Team = " & functions.GetTeamName(teamKey))
		End Select

		' Active and Closed show Yes or No only for exactly 1 or 0. Other values, including -1,
		' leave them out of the heading.
		Select Case active
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Active = No")
			Case 1 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Active = Yes")
		End Select

		Select Case closed
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Closed = No")
			Case 1 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Closed = Yes")
		End Select

		Select Case campaignKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Campaign is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Campaign = " & functions.GetCampaignName(campaignKey))
		End Select

		' Keys for project status, billing status and the date range key are not described in the
		' heading, even though some of them filter rows.
		If activeCampaignsOnly = 1 Then dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Active Campaigns only")

		Select Case clientDivisionKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Division is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Division = " & functions.GetClientDivisionName(clientDivisionKey))
		End Select

		Select Case accountManagerKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Account Manager is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Account Manager = " & functions.GetUserName(accountManagerKey))
		End Select

		Select Case clientProductKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Product is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Product = " & functions.GetClientProductName(clientProductKey))
		End Select

		Select Case clientKey
			Case 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Client is blank")
			Case Is > 0 : dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Client = " & functions.GetCompanyName(clientKey))
		End Select

		' The currency appears in the heading only when multi-currency is on and a code was given,
		' while the filter above only needs multi-currency to be on.
		If useMultiCurrency = 1 And currencyID.Length > 0 Then
			dynamicConds.Append(IIf(dynamicConds.Length > 0, ", ", "") & "Currency = " & currencyID)
		End If

		' dynamicConditions is the class field that carries this summary out of the method.
		dynamicConditions = dynamicConds.ToString()

		'Get the data for Budget
		db.CommandTimeOut = 300
		' The five-minute timeout set just above also stays in force for the procedure call below.
		db.RemoveParameters()
		' Joins the four builders into one INSERT ... SELECT, so the FROM text must follow the
		' select list and the WHERE text must follow every join, including the parent-client join
		' added during filtering.
		db.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, False)
		If db.ReturnValue < 0 Then
			Me.appendError("The report could not be run, error: " & db.ReturnValue)
			Exit Sub
		End If

		' getDBFields fills dbFields. The flag checks below depend on it, so this call must stay
		' in front of them.
		getDBFields()

		' Each flag is 0 or 1 and maps one-to-one to a procedure parameter. Budget is always
		' requested, while every other flag starts off and is switched on only by the field checks
		' below.
		Dim bBudget As Integer = 1
		Dim bHours As Integer = 0
		Dim bHoursBilled As Integer = 0
		Dim bHoursInvoiced As Integer = 0
		Dim bHoursWriteOff As Integer = 0
		Dim bLaborNet As Integer = 0
		Dim bLaborGross As Integer = 0
		Dim bLaborBilled As Integer = 0
		Dim bLaborInvoiced As Integer = 0
		Dim bLaborUnbilled As Integer = 0
		Dim bLaborWriteOff As Integer = 0
		Dim bOpenOrdersNet As Integer = 0
		Dim bOutsideCostsNet As Integer = 0
		Dim bInsideCostsNet As Integer = 0
		Dim bOpenOrdersGrossUnbilled As Integer = 0
		Dim bOutsideCostsGrossUnbilled As Integer = 0
		Dim bInsideCostsGrossUnbilled As Integer = 0
		Dim bOutsideCostsGross As Integer = 0
		Dim bInsideCostsGross As Integer = 0
		Dim bExpenseWriteOff As Integer = 0
		Dim bExpenseBilled As Integer = 0
		Dim bExpenseInvoiced As Integer = 0
		Dim bAdvanceBilled As Integer = 0
		Dim bAdvanceBilledOpen As Integer = 0
		Dim bAmountBilled As Integer = 0
		Dim bBilledDifference As Integer = 0
		Dim bTransferInLabor As Integer = 0
		Dim bTransferOutLabor As Integer = 0
		Dim bTransferInExpense As Integer = 0
		Dim bTransferOutExpense As Integer = 0
		Dim bBGBustomization As Integer = 0
		Dim bAllocatedHours As Integer = 0
		Dim bFutureAllocatedHours As Integer = 0
		Dim bAllocatedGross As Integer = 0
		Dim bFutureAllocatedGross As Integer = 0
		Dim bAmountPaid As Integer = 0

		Dim bTotalCostsNet As Integer = 0
		Dim bTotalCostsGross As Integer = 0
		Dim bTotalCostsGrossUnbilled As Integer = 0
		Dim bTotalNet As Integer = 0
		Dim bTotalGrossUnbilled As Integer = 0
		Dim bTotalGross As Integer = 0
		Dim bTotalGrossAfterWriteOff As Integer = 0
		Dim bTotalCostsGrossAfterWriteOff As Integer = 0
		Dim bTotalCostsGrossAfterWriteOffNoOrder As Integer = 0

		' A flag is set when dbFields holds the column name among its values. A report that uses
		' none of these fields leaves every flag except Budget at 0.
		If dbFields.ContainsValue("Hours") = True Then bHours = 1
		If dbFields.ContainsValue("HoursBilled") = True Then bHoursBilled = 1
		If dbFields.ContainsValue("HoursInvoiced") = True Then bHoursInvoiced = 1
		If dbFields.ContainsValue("HoursWriteOff") = True Then bHoursWriteOff = 1
		' A derived column switches on the raw measures it is built from. HoursAfterWriteOff needs
		' both Hours and HoursWriteOff.
		If dbFields.ContainsValue("HoursAfterWriteOff") = True Then bHours = 1
		If dbFields.ContainsValue("HoursAfterWriteOff") = True Then bHoursWriteOff = 1
		If dbFields.ContainsValue("LaborNet") = True Then bLaborNet = 1
		If dbFields.ContainsValue("LaborGross") = True Then bLaborGross = 1
		If dbFields.ContainsValue("LaborBilled") = True Then bLaborBilled = 1
		If dbFields.ContainsValue("LaborInvoiced") = True Then bLaborInvoiced = 1
		If dbFields.ContainsValue("LaborUnbilled") = True Then bLaborUnbilled = 1
		If dbFields.ContainsValue("LaborWriteOff") = True Then bLaborWriteOff = 1
		' LaborGrossAfterWriteOff likewise needs both LaborGross and LaborWriteOff.
		If dbFields.ContainsValue("LaborGrossAfterWriteOff") = True Then bLaborGross = 1
		If dbFields.ContainsValue("LaborGrossAfterWriteOff") = True Then bLaborWriteOff = 1
		If dbFields.ContainsValue("OpenOrdersNet") = True Then bOpenOrdersNet = 1
		If dbFields.ContainsValue("OutsideCostsNet") = True Then bOutsideCostsNet = 1
		If dbFields.ContainsValue("InsideCostsNet") = True Then bInsideCostsNet = 1
		If dbFields.ContainsValue("OpenOrdersGrossUnbilled") = True Then bOpenOrdersGrossUnbilled = 1
		If dbFields.ContainsValue("OutsideCostsGrossUnbilled") = True Then bOutsideCostsGrossUnbilled = 1
		If dbFields.ContainsValue("InsideCostsGrossUnbilled") = True Then bInsideCostsGrossUnbilled = 1
		If dbFields.ContainsValue("OutsideCostsGross") = True Then bOutsideCostsGross = 1
		If dbFields.ContainsValue("InsideCostsGross") = True Then bInsideCostsGross = 1
		If dbFields.ContainsValue("ExpenseWriteOff") = True Then bExpenseWriteOff = 1
		If dbFields.ContainsValue("ExpenseBilled") = True Then bExpenseBilled = 1
		If dbFields.ContainsValue("ExpenseInvoiced") = True Then bExpenseInvoiced = 1
		If dbFields.ContainsValue("AdvanceBilled") = True Then bAdvanceBilled = 1
		If dbFields.ContainsValue("AdvanceBilledOpen") = True Then bAdvanceBilledOpen = 1
		If dbFields.ContainsValue("AmountBilled") = True Then bAmountBilled = 1
		' AmountBilled and AmountBilledNoTax share the AmountBilled flag.
		If dbFields.ContainsValue("AmountBilledNoTax") = True Then bAmountBilled = 1
		If dbFields.ContainsValue("BilledDifference") = True Then bBilledDifference = 1
		If dbFields.ContainsValue("TransferInLabor") = True Then bTransferInLabor = 1
		If dbFields.ContainsValue("TransferOutLabor") = True Then bTransferOutLabor = 1
		If dbFields.ContainsValue("TransferInExpense") = True Then bTransferInExpense = 1
		If dbFields.ContainsValue("TransferOutExpense") = True Then bTransferOutExpense = 1
		' All four LORROLIX fields share one flag, and any one of them turns on the whole set.
		If dbFields.ContainsValue("LORROLIXPrevYearGross") = True Then bBGBustomization = 1
		If dbFields.ContainsValue("LORROLIXCurrYearGross") = True Then bBGBustomization = 1
		If dbFields.ContainsValue("LORROLIXPastWeekLaborGross") = True Then bBGBustomization = 1
		If dbFields.ContainsValue("LORROLIXPastWeekExpenseGross") = True Then bBGBustomization = 1
		If dbFields.ContainsValue("AllocatedHours") = True Then bAllocatedHours = 1
		If dbFields.ContainsValue("FutureAllocatedHours") = True Then bFutureAllocatedHours = 1
		If dbFields.ContainsValue("AllocatedGross") = True Then bAllocatedGross = 1
		If dbFields.ContainsValue("FutureAllocatedGross") = True Then bFutureAllocatedGross = 1
		If dbFields.ContainsValue("AmountPaid") = True Then bAmountPaid = 1

		If dbFields.ContainsValue("TotalCostsNet") = True Then bTotalCostsNet = 1
		If dbFields.ContainsValue("TotalCostsGross") = True Then bTotalCostsGross = 1
		If dbFields.ContainsValue("TotalCostsGrossUnbilled") = True Then bTotalCostsGrossUnbilled = 1
		If dbFields.ContainsValue("TotalNet") = True Then bTotalNet = 1
		If dbFields.ContainsValue("TotalGrossUnbilled") = True Then bTotalGrossUnbilled = 1
		If dbFields.ContainsValue("TotalGross") = True Then bTotalGross = 1
		If dbFields.ContainsValue("TotalGrossAfterWriteOff") = True Then bTotalGrossAfterWriteOff = 1
		If dbFields.ContainsValue("TotalCostsGrossAfterWriteOff") = True Then bTotalCostsGrossAfterWriteOff = 1
		If dbFields.ContainsValue("TotalCostsGrossAfterWriteOffNoOrder") = True Then bTotalCostsGrossAfterWriteOffNoOrder = 1

		' The Remaining and RemainingP columns switch on the measures they are computed from.
		' HoursBilledRemaining, for example, turns on both Hours and HoursBilled.
		If dbFields.ContainsValue("HoursBilledRemaining") = True Then bHours = 1
		If dbFields.ContainsValue("HoursBilledRemainingP") = True Then bHours = 1
		If dbFields.ContainsValue("HoursBilledRemaining") = True Then bHoursBilled = 1
		If dbFields.ContainsValue("HoursBilledRemainingP") = True Then bHoursBilled = 1
		If dbFields.ContainsValue("HoursRemaining") = True Then bHours = 1
		If dbFields.ContainsValue("HoursRemainingP") = True Then bHours = 1
		If dbFields.ContainsValue("HoursAfterWriteOffRemaining") = True Then bHours = 1
		If dbFields.ContainsValue("HoursAfterWriteOffRemainingP") = True Then bHours = 1
		If dbFields.ContainsValue("HoursAfterWriteOffRemaining") = True Then bHoursWriteOff = 1
		If dbFields.ContainsValue("HoursAfterWriteOffRemainingP") = True Then bHoursWriteOff = 1
		If dbFields.ContainsValue("LaborNetRemaining") = True Then bLaborNet = 1
		If dbFields.ContainsValue("LaborNetRemainingP") = True Then bLaborNet = 1
		If dbFields.ContainsValue("LaborGrossRemaining") = True Then bLaborGross = 1
		If dbFields.ContainsValue("LaborGrossRemainingP") = True Then bLaborGross = 1
		If dbFields.ContainsValue("LaborGrossAfterWriteOffRemaining") = True Then bLaborGross = 1
		If dbFields.ContainsValue("LaborGrossAfterWriteOffRemainingP") = True Then bLaborGross = 1
		If dbFields.ContainsValue("LaborGrossAfterWriteOffRemaining") = True Then bLaborWriteOff = 1
		If dbFields.ContainsValue("LaborGrossAfterWriteOffRemainingP") = True Then bLaborWriteOff = 1

		' The cost Remaining columns switch on the matching total flag rather than the raw cost
		' flags. The total blocks further down then widen those totals into their inside, outside
		' and order parts.
		If dbFields.ContainsValue("CostsNetRemaining") = True Then bTotalCostsNet = 1
		If dbFields.ContainsValue("CostsNetRemainingP") = True Then bTotalCostsNet = 1
		If dbFields.ContainsValue("CostsGrossRemaining") = True Then bTotalCostsGross = 1
		If dbFields.ContainsValue("CostsGrossRemainingP") = True Then bTotalCostsGross = 1
		' These two names are checked in dbFields but do not appear among the #tRpt columns
		' defined above.
		If dbFields.ContainsValue("TotalCostsGrossUnbilledRemaining") = True Then bTotalCostsGrossUnbilled = 1
		If dbFields.ContainsValue("TotalCostsGrossUnbilledRemainingP") = True Then bTotalCostsGrossUnbilled = 1

		If dbFields.ContainsValue("GrossRemaining") = True Then bTotalGross = 1
		If dbFields.ContainsValue("GrossRemainingP") = True Then bTotalGross = 1

		If dbFields.ContainsValue("CostsGrossAfterWriteOffRemaining") = True Then bTotalCostsGrossAfterWriteOff = 1
		If dbFields.ContainsValue("CostsGrossAfterWriteOffRemainingP") = True Then bTotalCostsGrossAfterWriteOff = 1
		If dbFields.ContainsValue("CostsGrossAfterWriteOffNoOrderRemaining") = True Then bTotalCostsGrossAfterWriteOffNoOrder = 1
		If dbFields.ContainsValue("CostsGrossAfterWriteOffNoOrderRemainingP") = True Then bTotalCostsGrossAfterWriteOffNoOrder = 1

		' ToBillRemaining depends on total gross, amount billed and open advance billing, so it
		' switches all three on.
		If dbFields.ContainsValue("ToBillRemaining") = True Then bTotalGross = 1
		If dbFields.ContainsValue("ToBillRemainingP") = True Then bTotalGross = 1
		If dbFields.ContainsValue("ToBillRemaining") = True Then bAmountBilled = 1
		If dbFields.ContainsValue("ToBillRemainingP") = True Then bAmountBilled = 1
		If dbFields.ContainsValue("ToBillRemaining") = True Then bAdvanceBilledOpen = 1
		If dbFields.ContainsValue("ToBillRemainingP") = True Then bAdvanceBilledOpen = 1

		' Net cost totals need both inside and outside net costs.
		If bTotalCostsNet = 1 Then
			bInsideCostsNet = 1
			bOutsideCostsNet = 1
		End If

		' The two AfterWriteOff cost totals are expanded before the TotalCostsGross block. The
		' bTotalCostsGross flag they set is then widened in the same pass.
		If bTotalCostsGrossAfterWriteOffNoOrder <> 0 Then
			bTotalCostsGross = 1
			bExpenseWriteOff = 1
		End If
		' Unlike the NoOrder variant, this total also pulls in unbilled gross open orders.
		If bTotalCostsGrossAfterWriteOff <> 0 Then
			bTotalCostsGross = 1
			bExpenseWriteOff = 1
			bOpenOrdersGrossUnbilled = 1
		End If

		' Gross cost totals need both inside and outside gross costs.
		If bTotalCostsGross = 1 Then
			bInsideCostsGross = 1
			bOutsideCostsGross = 1
		End If

		If bTotalCostsGrossUnbilled = 1 Then
			bInsideCostsGrossUnbilled = 1
			bOutsideCostsGrossUnbilled = 1
		End If

		' Net total needs labor, inside costs, outside costs and open orders, all on a net basis.
		If bTotalNet = 1 Then
			bInsideCostsNet = 1
			bOutsideCostsNet = 1
			bLaborNet = 1
			bOpenOrdersNet = 1
		End If

		' The unbilled gross total is built from unbilled labor, unbilled inside and outside costs
		' and unbilled open orders.
		If bTotalGrossUnbilled = 1 Then
			bInsideCostsGrossUnbilled = 1
			bOutsideCostsGrossUnbilled = 1
			bLaborUnbilled = 1
			bOpenOrdersGrossUnbilled = 1
		End If

		' TotalGrossAfterWriteOff is expanded before the TotalGross block, so the TotalGross flag
		' it sets is widened below. For example, asking only for TotalGrossAfterWriteOff ends with
		' TotalGross, LaborWriteOff, ExpenseWriteOff, InsideCostsGross, OutsideCostsGross,
		' LaborGross and OpenOrdersGrossUnbilled all at 1.
		If bTotalGrossAfterWriteOff = 1 Then
			bTotalGross = 1
			bLaborWriteOff = 1
			bExpenseWriteOff = 1
		End If

		' TotalGross covers labor, inside costs, outside costs and unbilled gross open orders.
		If bTotalGross = 1 Then
			bInsideCostsGross = 1
			bOutsideCostsGross = 1
			bLaborGross = 1
			bOpenOrdersGrossUnbilled = 1
		End If

		' These two rules must come last because the total blocks above may have just set the
		' outside cost flags. For example, TotalNet sets OutsideCostsNet, which then switches on
		' OpenOrdersNet here.
		If bOutsideCostsNet = 1 Then bOpenOrdersNet = 1
		If bOutsideCostsGrossUnbilled = 1 Then bOpenOrdersGrossUnbilled = 1

		' Clears any parameters left from earlier commands so the procedure gets exactly the list
		' below.
		db.RemoveParameters()
		db.AddParameter("@CompanyKey", companyKey)
		' Both dates go through DBValue. When the date range key is 0, the procedure receives
		' whatever DBValue makes of a blank string.
		db.AddParameter("@StartDate", SqlDbType.DateTime, 16, DBValue(startdate))
		db.AddParameter("@EndDate", SqlDbType.DateTime, 16, DBValue(enddate))
		' Parameter names must match the procedure's own. LORROLIXCustomization receives the
		' single flag shared by the four LORROLIX fields.
		db.AddParameter("@Budget", bBudget)
		db.AddParameter("@Hours", bHours)
		db.AddParameter("@HoursBilled", bHoursBilled)
		db.AddParameter("@HoursInvoiced", bHoursInvoiced)
		db.AddParameter("@HoursWriteOff", bHoursWriteOff)
		db.AddParameter("@LaborNet", bLaborNet)
		db.AddParameter("@LaborGross", bLaborGross)
		db.AddParameter("@LaborBilled", bLaborBilled)
		db.AddParameter("@LaborInvoiced", bLaborInvoiced)
		db.AddParameter("@LaborUnbilled", bLaborUnbilled)
		db.AddParameter("@LaborWriteOff", bLaborWriteOff)
		db.AddParameter("@OpenOrdersNet", bOpenOrdersNet)
		db.AddParameter("@OutsideCostsNet", bOutsideCostsNet)
		db.AddParameter("@InsideCostsNet", bInsideCostsNet)
		db.AddParameter("@OpenOrdersGrossUnbilled", bOpenOrdersGrossUnbilled)
		db.AddParameter("@OutsideCostsGrossUnbilled", bOutsideCostsGrossUnbilled)
		db.AddParameter("@InsideCostsGrossUnbilled", bInsideCostsGrossUnbilled)
		db.AddParameter("@OutsideCostsGross", bOutsideCostsGross)
		db.AddParameter("@InsideCostsGross", bInsideCostsGross)
		db.AddParameter("@AdvanceBilled", bAdvanceBilled)
		db.AddParameter("@AdvanceBilledOpen", bAdvanceBilledOpen)
		db.AddParameter("@AmountBilled", bAmountBilled)
		db.AddParameter("@BilledDifference", bBilledDifference)
		db.AddParameter("@ExpenseWriteOff", bExpenseWriteOff)
		db.AddParameter("@ExpenseBilled", bExpenseBilled)
		db.AddParameter("@ExpenseInvoiced", bExpenseInvoiced)
		db.AddParameter("@TransferInLabor", bTransferInLabor)
		db.AddParameter("@TransferOutLabor", bTransferOutLabor)
		db.AddParameter("@TransferInExpense", bTransferInExpense)
		db.AddParameter("@TransferOutExpense", bTransferOutExpense)
		db.AddParameter("@AllocatedHours", bAllocatedHours)
		db.AddParameter("@FutureAllocatedHours", bFutureAllocatedHours)
		db.AddParameter("@AllocatedGross", bAllocatedGross)
		db.AddParameter("@FutureAllocatedGross", bFutureAllocatedGross)
		db.AddParameter("@LORROLIXCustomization", bBGBustomization)
		db.AddParameter("@AmountPaid", bAmountPaid)
		' The procedure runs on the same open connection as the earlier steps, which is what keeps
		' #tRpt reachable when it is called.
		db.ExecNonQuery("spRptProjectBudgetAnalysisMulti")
		' A negative return value is an error. Values of -100 or lower are treated as a
		' too-many-records signal, and -1 to -99 as a general failure.
		If db.ReturnValue < 0 Then
			If Not (db.ReturnValue > -100) Then
				' Negating the return value gives the count handed to tooManyRecordsMsg. A return
				' value of -5000 becomes 5000.
				Dim rValue As Long = db.ReturnValue * -1

				' An empty message from tooManyRecordsMsg adds nothing to the errors, although the
				' method still stops.
				Dim msg As String = tooManyRecordsMsg("project", "#tRpt", rValue)
				If Len(msg) > 0 Then appendError(msg)

			Else
				' The general failure path reports the raw negative value in the message, for
				' example "error: -3".
				Me.appendError("The report could not be run, error: " & db.ReturnValue)
			End If
			' Both error paths end the method here. A successful call simply falls through to the
			' end with #tRpt left for the caller.
			Exit Sub
		End If

	End Sub
#End Region


End Class
End Namespace
