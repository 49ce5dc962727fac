' Builds the data for a project budget analysis report inside one SQL Server session: it creates
' the temp table #tRpt, inserts one row per project that passes the filters read from rptOptions,
' and then calls spRptProjectBudgetAnalysisMulti with one on/off flag per measure. Each flag is on
' only when a report field, or a total or remaining field built from it, is present in dbFields.
' The three commands must run in that order on the same open connection, and each runs only if the
' previous ReturnValue was not negative. Failures are reported through appendError instead of
' being thrown, so the method always returns normally. ToSqlKeyList turns pipe-separated key lists
' into numeric IN lists for the filters.
Imports System.Collections.Generic
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Export.Excel.Section
Imports GrapeCity.ActiveReports.Export.Word.Section
Imports GrapeCity.ActiveReports.Export.Html.Section
Imports GrapeCity.ActiveReports.Export
Imports GALTEVIO.Data
Imports GALTEVIO.Utils
Imports com.TheSilentGroup.Fluorine
Imports Microsoft.VisualBasic.FileIO
Imports System.Text

Namespace Reports.Framework.Platinum

Partial Public Class ReportingManager
	Inherits RemoteObjectHandler
	''' <summary>
	''' Shared data-access object for all three commands; its parameter list and ReturnValue carry
	''' over between calls, so RemoveParameters is called before each command and ReturnValue is
	''' read right after each one.
	''' </summary>
	Private db As GALTEVIO.Framework.DAL = d

	''' <summary>
	''' Works in three guarded stages: create #tRpt (its columns extended by the calc and custom
	''' field helpers), fill its descriptive and budget-total columns from tProject with a
	''' dynamically built filtered insert, then hand the measure flags to the stored procedure.
	''' Condition-display text is added between the insert's construction and its execution, so it
	''' is added even if the insert later fails.
	''' </summary>
	Private Sub selectProjectBudgetAnalysisData()
		Dim CurrentBudget As Integer					' 1 = return current Budget Numbers
		' Each of these Integer flags starts at 0 and is set to 1 only by the dbFields checks
		' below; each is passed unchanged as the stored procedure parameter of the same name,
		' except BGBCustomization, which stands for four columns.
		Dim Hours As Integer
		Dim HoursBilled As Integer
		Dim HoursInvoiced As Integer
		Dim HoursWriteOff As Integer
		Dim LaborNet As Integer
		Dim LaborGross As Integer
		Dim LaborBilled As Integer
		Dim LaborInvoiced As Integer
		Dim LaborUnbilled As Integer
		Dim LaborWriteOff As Integer
		Dim OpenOrdersNet As Integer
		Dim OutsideCostsNet As Integer
		Dim InsideCostsNet As Integer
		Dim OpenOrdersGrossUnbilled As Integer
		Dim OutsideCostsGrossUnbilled As Integer
		Dim InsideCostsGrossUnbilled As Integer
		Dim OutsideCostsGross As Integer
		Dim InsideCostsGross As Integer
		Dim ExpenseWriteOff As Integer
		Dim ExpenseBilled As Integer
		Dim ExpenseInvoiced As Integer
		Dim AdvanceBilled As Integer
		Dim AdvanceBilledOpen As Integer
		Dim AmountBilled As Integer
		Dim BilledDifference As Integer
		Dim CampaignAdvanceBilled As Integer
		Dim TransferInLabor As Integer
		Dim TransferOutLabor As Integer
		Dim TransferInExpense As Integer
		Dim TransferOutExpense As Integer
		Dim AllocatedHours As Integer
		Dim FutureAllocatedHours As Integer
		Dim BGBCustomization As Integer
		Dim AllocatedGross As Integer
		Dim FutureAllocatedGross As Integer
		Dim AmountPaid As Integer
		Dim VendorAmountPaid As Integer
		Dim PrevYearTotalGross As Integer
		Dim CurrYearTotalGross As Integer
		Dim CurrYearTotalGrossWOrders As Integer
		Dim TotalCostsNet As Integer
		Dim TotalCostsGrossUnbilled As Integer
		Dim TotalCostsGross As Integer
		Dim TotalNet As Integer
		Dim TotalGrossUnbilled As Integer
		Dim TotalGross As Integer
		Dim TotalGrossAfterWriteOff As Integer
		Dim TotalCostsGrossAfterWriteOff As Integer
		Dim TotalCostsGrossAfterWriteOffNoOrder As Integer

		Dim retMsg As String
		Dim fn As New GALTEVIO.Framework.Functions

		' The dates are read with no default and are used only for the condition display and the
		' @StartDate and @EndDate parameters, never in the insert's WHERE clause.
		Dim StartDate As String = OverrideBlank(rptOptions("StartDate"))
		Dim EndDate As String = OverrideBlank(rptOptions("EndDate"))
		' A DateRangeKey of 0 means no range was chosen; the dates are then blanked below,
		' whatever rptOptions held.
		Dim DateRangeKey As Int16 = OverrideBlank(rptOptions("DateRangeKey"), 0)
		' Numeric key options default to -1, meaning no filter; 0 filters to rows where the column
		' is null or 0 (through isnull(...,0)) and shows "Is blank"; a positive key filters to
		' that key and shows its name. For example OfficeKey 0 adds "and isnull(p.OfficeKey, 0) =
		' 0".
		Dim GLCompanyKey As Long = OverrideBlank(rptOptions("GLCompanyKey"), -1)
		Dim OfficeKey As Long = OverrideBlank(rptOptions("OfficeKey"), -1)
		' Options ending in Keys hold pipe-separated key lists; an empty string adds no filter,
		' otherwise the list is cleaned by ToSqlKeyList into an IN clause.
		Dim OfficeKeys As String = OverrideBlank(rptOptions("OfficeKeys"), "")
		Dim ParentClientKey As Long = OverrideBlank(rptOptions("ParentClientKey"), -1)
		Dim ProjectTypeKey As String = OverrideBlank(rptOptions("ProjectTypeKey"), "")
		Dim ProjectStatusKeys As String = OverrideBlank(rptOptions("ProjectStatusKeys"), "")
		Dim TeamKey As Long = OverrideBlank(rptOptions("TeamKey"), -1)
		Dim BillingGroupKey As Long = OverrideBlank(rptOptions("BillingGroupKey"), -1)
		Dim BillingGroupName As String = OverrideBlank(rptOptions("BillingGroupName"), "")
		Dim ClientKey As Long = OverrideBlank(rptOptions("ClientKey"), -1)
		Dim BillingManagerKey As Long = OverrideBlank(rptOptions("BillingManagerKey"), -1)
		Dim ClientKeys As String = OverrideBlank(rptOptions("ClientKeys"), "")
		Dim CampaignKey As Long = OverrideBlank(rptOptions("CampaignKey"), -1)
		' When 1, the campaign join becomes an inner join on active campaigns, which also drops
		' projects that have no campaign.
		Dim ActiveCampaignsOnly As Integer = OverrideBlank(rptOptions("ActiveCampaignsOnly"), 0)
		Dim ClientDivisionKey As Long = OverrideBlank(rptOptions("ClientDivisionKey"), -1)
		Dim ClientProductKey As Long = OverrideBlank(rptOptions("ClientProductKey"), -1)
		Dim AccountManagerKey As Long = OverrideBlank(rptOptions("AccountManagerKey"), -1)
		Dim AccountManagerKeys As String = OverrideBlank(rptOptions("AccountManagerKeys"), "")
		Dim ProjectManagerKey As Long = OverrideBlank(rptOptions("ProjectManagerKey"), -1)
		Dim ProjectManagerKeys As String = OverrideBlank(rptOptions("ProjectManagerKeys"), "")
		Dim ProjectBillingStatusKeys As String = OverrideBlank(rptOptions("ProjectBillingStatusKeys"), "")
		' Active and Closed use -1 for both; 0 or 1 is compared to p.Active or p.Closed directly,
		' without isnull, so rows where that column is null match neither value.
		Dim Active As Long = OverrideBlank(rptOptions("Active"), -1)
		Dim Closed As Long = OverrideBlank(rptOptions("Closed"), -1)
		Dim NotClosedBefore As String = OverrideBlank(rptOptions("NotClosedBefore"))
		' Read from the ProjectHasBudgetWarning option, not from an option named after the
		' variable.
		Dim ProjectsWithBudgetWarningOnly As Integer = OverrideBlank(rptOptions("ProjectHasBudgetWarning"), 0)
		Dim CurrencyID As String = OverrideBlank(rptOptions("CurrencyID"), "")
		' The currency filter depends on this user preference, not on whether CurrencyID was
		' supplied; with MultiCurrency at 1 the clause is added even when CurrencyID is empty.
		Dim MultiCurrency As Long = OverrideNull(permissions.Pref.Item("MultiCurrency"), 0)
		' Read with OverrideNull rather than OverrideBlank and passed through to the stored
		' procedure without being used in this method's SQL.
		Dim LimitProjectsOnActivty As Long = OverrideNull(rptOptions("LimitProjectsOnActivty"), 0)

		' Consulted only when GLCompanyKey is -1; a specific company choice takes precedence over
		' the user's company access list.
		Dim RestrictToGLCompany = DBBool(OverrideNull(permissions.Pref.Item("RestrictToGLCompany"), 0))

		' Unlike the other keys this defaults to 0, and the SQL filter is added only for values
		' above 0.
		Dim ProjectKey As Long = OverrideBlank(rptOptions("ProjectKey"), 0)
		' A positive key matches the planning project itself as well as every project whose
		' PlanningProjectKey points to it.
		Dim PlanningProjectKey As Long = OverrideBlank(rptOptions("PlanningProjectKey"), -1)
		' Filled only when a positive GLCompanyKey finds a company row; it feeds the "Company ="
		' condition text.
		Dim sGLCompanyName As String = ""

		'if no date range is selected clear the dates out
		If DateRangeKey = 0 Then
			' Blank dates suppress both date lines in the condition display and go to DBValue for
			' the stored procedure date parameters.
			StartDate = ""
			EndDate = ""
		End If

		' userGroupBy adds ProjectNumber, the retainer dates and PlanningProjectNumber to the
		' fields listed in userFields.
		userFields = {"ProjectKey", "ProjectName", "ClientProjectNumber", "NonBillable", "ProjectStartDate", "ProjectDueDate", "ProjectCloseDate", "TaskKey", "Entity", "EntityKey", "PlanningProjectKey", "PlanningProjectName"}
		userGroupBy = {"ProjectKey", "ProjectName", "ProjectNumber", "ClientProjectNumber", "NonBillable", "ProjectStartDate", "ProjectDueDate", "ProjectCloseDate", "TaskKey", "Entity", "EntityKey", "RetainerStartDate", "RetainerEndDate", "PlanningProjectKey", "PlanningProjectName", "PlanningProjectNumber"}

		' Clears parameters left by earlier commands, since the CREATE TABLE text takes none.
		db.RemoveParameters()

		' A # temp table lives only as long as its SQL Server session, so the connection must stay
		' open across the create, the insert and the stored procedure call for all three to see
		' #tRpt.
		db.AutoCloseConnection = False

		' The column names declared here must match the insert's column list below and the field
		' names checked in dbFields, since those names decide which measures get computed.
		sql = New StringBuilder

		sql.Append("create table #tRpt (")
		sql.Append("ProjectKey int null")
		sql.Append(",General_CustomFieldKey int null")
		sql.Append(",Campaign_CustomFieldKey int null")
		sql.Append(",TaskKey int null")
		sql.Append(",Entity VARCHAR(20) null")
		sql.Append(",EntityKey int null")
		sql.Append(",ProjectNumber varchar(100) null")
		sql.Append(",ProjectName nvarchar(100) null")
		sql.Append(",ProjectTypeName nvarchar(100) null")
		sql.Append(",ProjectStartDate smalldatetime null")
		sql.Append(",ProjectDueDate smalldatetime null")
		sql.Append(",ProjectCloseDate smalldatetime null")

		' PlanningProject is the project's own flag; the other three columns describe its planning
		' project, which may be the project itself.
		sql.Append(",PlanningProject tinyint null")
		sql.Append(",PlanningProjectKey int null")
		sql.Append(",PlanningProjectNumber varchar(100) null")
		sql.Append(",PlanningProjectName nvarchar(100) null")

		' Filled from the project's retainer through a left join, so they stay null for projects
		' without one.
		sql.Append(",RetainerName varchar(200) null")
		sql.Append(",RetainerAmount money null")
		sql.Append(",RetainerStartDate smalldatetime null")
		sql.Append(",RetainerEndDate smalldatetime null")
		' Descriptive columns from here on are declared for the report; some, such as the office,
		' client and manager names, are not in the insert's column list and start out null.
		sql.Append(",GLCompanyKey int null")
		sql.Append(",GLCompanyName nvarchar(500) null")
		sql.Append(",OfficeKey int null")
		sql.Append(",OfficeName nvarchar(200) null")
		sql.Append(",ProjectBillingStatusKey int null")
		sql.Append(",ProjectBillingStatusFullName varchar(100) null")
		sql.Append(",BillingMethod varchar(25) null")
		sql.Append(",ProjectTeamKey int null")
		sql.Append(",ProjectTeamName nvarchar(200) null")
		sql.Append(",ClassKey int null")
		sql.Append(",ClassID varchar(50) null")
		sql.Append(",ClassName nvarchar(200) null")
		sql.Append(",CampaignID varchar(50) null")
		sql.Append(",CampaignName nvarchar(200) null")
		sql.Append(",CampaignSegment varchar(500) null")
		sql.Append(",ParentClientID varchar(75) null")
		sql.Append(",ParentClientName nvarchar(201) null")
		sql.Append(",ProjectStatusNotes varchar(100) null")
		sql.Append(",ClientKey int null")
		sql.Append(",ClientID varchar(75) null")
		sql.Append(",ClientName nvarchar(200) null")
		sql.Append(",BillingManagerKey int null")
		sql.Append(",BillingManagerName nvarchar(200) null")
		sql.Append(",BillingGroupKey int null")
		sql.Append(",BillingGroupName nvarchar(200) null")
		sql.Append(",CompanyTypeName varchar(50) null")
		sql.Append(",DivisionName varchar(300) null")
		sql.Append(",ProductName varchar(300) null")
		sql.Append(",AccountManager nvarchar(200) null")
		sql.Append(",ProjectManager nvarchar(200) null")
		sql.Append(",ClientProjectNumber varchar(200) null")
		sql.Append(",NonBillable varchar(3) null")
		sql.Append(",CurrencyID varchar(10) null")

		'current Budget
		sql.Append(",CurrentBudgetHours decimal(24,4) null")
		sql.Append(",CurrentBudgetLaborNet money null")
		sql.Append(",CurrentBudgetLaborGross money null")
		sql.Append(",CurrentBudgetExpenseNet money null")
		sql.Append(",CurrentBudgetExpenseGross money null")
		sql.Append(",CurrentBudgetContingency money null")
		sql.Append(",CurrentTotalBudget money null")
		sql.Append(",CurrentTotalBudgetCont money null")
		sql.Append(",CurrentTotalBudgetNoTax money null")
		' Declared without an explicit null clause, so its nullability follows the session's ANSI
		' null default.
		sql.Append(",CurrentBudgetExpenseQuantity decimal(24,4)")

		'Change Order Budget
		sql.Append(",COBudgetHours decimal(24,4) null")
		sql.Append(",COBudgetLaborNet money null")
		sql.Append(",COBudgetLaborGross money null")
		sql.Append(",COBudgetExpenseNet money null")
		sql.Append(",COBudgetExpenseGross money null")
		sql.Append(",COBudgetContingency money null")
		sql.Append(",COTotalBudget money null")
		sql.Append(",COTotalBudgetCont money null")

		'Original Budget
		sql.Append(",OriginalBudgetHours decimal(24,4) null")
		sql.Append(",OriginalBudgetLaborNet money null")
		sql.Append(",OriginalBudgetLaborGross money null")
		sql.Append(",OriginalBudgetExpenseNet money null")
		sql.Append(",OriginalBudgetExpenseGross money null")
		sql.Append(",OriginalBudgetContingency money null")

		sql.Append(",OriginalTotalBudget money null")
		sql.Append(",OriginalTotalBudgetCont money null")

		' None of the actual, billed, write-off and cost columns from here on are touched by the
		' insert; they start null in every row.
		sql.Append(",Hours decimal(24,4) null")
		sql.Append(",HoursBilled decimal(24,4) null")
		sql.Append(",HoursInvoiced decimal(24,4) null")
		sql.Append(",HoursWriteOff decimal(24,4) null")
		sql.Append(",HoursAfterWriteOff decimal(24,4) null")
		sql.Append(",HoursUnbilled decimal(24,4) null")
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
		sql.Append(",ActualQuantity decimal(24,4)")
		sql.Append(",AdvanceBilled money null")
		sql.Append(",AdvanceBilledOpen money null")
		sql.Append(",AmountBilled money null")
		sql.Append(",AmountBilledNoTax money null")
		sql.Append(",CampaignAdvanceBilled money null")
		sql.Append(",CampaignAdvanceBilledOpen money null")

		' Totals combine several component measures, which is why the flag logic below switches on
		' the component flags whenever a total is requested.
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

		'remaining budget
		sql.Append(",HoursBilledRemaining decimal(24,4) null")
		' Each Remaining column has a P twin stored as decimal(24,4); the flag logic treats the
		' two alike and maps both to the same base measures.
		sql.Append(",HoursBilledRemainingP decimal(24,4) null")
		sql.Append(",HoursRemaining decimal(24,4) null")
		sql.Append(",HoursRemainingP decimal(24,4) null")
		sql.Append(",HoursAfterWriteOffRemaining decimal(24,4) null")
		sql.Append(",HoursAfterWriteOffRemainingP decimal(24,4) null")
		sql.Append(",RemainingAllocatedHours decimal(24,4) null")
		sql.Append(",RemainingAllocatedHoursP decimal(24,4) null")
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
		sql.Append(",ProjectStatus nvarchar(200) null")
		sql.Append(",DetailedNotes varchar(4000) null")
		sql.Append(",TransferInLabor money null")
		sql.Append(",TransferOutLabor money null")
		sql.Append(",TransferInExpense money null")
		sql.Append(",TransferOutExpense money null")
		sql.Append(",AllocatedHours decimal(24,4) null")
		sql.Append(",FutureAllocatedHours decimal(24,4) null")
		sql.Append(",AllocatedGross money null")
		sql.Append(",FutureAllocatedGross money null")
		sql.Append(",FutureLaborGrossRemaining money null")
		' Any one of these four columns turns on the single BGBCustomization flag.
		sql.Append(",BGBPrevYearGross money null")
		sql.Append(",BGBCurrYearGross money null")
		sql.Append(",BGBPastWeekLaborGross money null")
		sql.Append(",BGBPastWeekExpenseGross money null")
		' One column per key person slot; each is filled with the user's first and last name
		' joined by a space.
		sql.Append(",KeyPeople1 nvarchar(200)")
		sql.Append(",KeyPeople2 nvarchar(200)")
		sql.Append(",KeyPeople3 nvarchar(200)")
		sql.Append(",KeyPeople4 nvarchar(200)")
		sql.Append(",KeyPeople5 nvarchar(200)")
		sql.Append(",KeyPeople6 nvarchar(200)")
		sql.Append(",BillingGroupCode varchar(50)")
		sql.Append(",AmountPaid money null")
		sql.Append(",VendorAmountPaid money null")
		sql.Append(",CampaignTotalBudget money null")
		sql.Append(",CampaignAmountBilled money null")
		sql.Append(",ProjectDescription nvarchar(max) null")
		sql.Append(",CampaignDescription nvarchar(max) null")
		' These three budget totals are computed in the insert straight from tProject columns, so
		' they do not depend on any measure flag.
		sql.Append(",ProjectOrgTotBudget money null")
		sql.Append(",ProjectCurrTotBudget money null")
		sql.Append(",ProjectCOTotalBudget money null")
		sql.Append(",PrevYearTotalGross money null ")
		sql.Append(",CurrYearTotalGross money null ")
		sql.Append(",CurrYearTotalGrossWOrders money null ")
		' Not in the insert's column list, so it starts null.
		sql.Append(",Company_CustomFieldKey int null")
		sql.Append(",CampaignSegmentKey int null")
		sql.Append(",CampaignSegmentTotalBudget money null")
		sql.Append(",CampaignSegmentBudgetLaborNet money null")
		sql.Append(",CampaignSegmentBudgetLaborGross money null")
		sql.Append(",CampaignSegmentBudgetExpenseNet money null")
		sql.Append(",CampaignSegmentBudgetExpenseGross money null")
		sql.Append(",CampaignSegmentBudgetHours decimal(24,4) null")
		' Project-level totals declared next to the campaign segment budget columns; the insert
		' leaves all of them null.
		sql.Append(",ProjectOpenOrdersGrossUnbilled money null")
		sql.Append(",ProjectLaborGross money null")
		sql.Append(",ProjectOutsideCostsGross money null")
		sql.Append(",ProjectInsideCostsGross money null")
		sql.Append(",ProjectTotalCostsGross money null")
		sql.Append(",ProjectTotalGross money null")

		' Both helpers receive the open column list and must run after the fixed columns and
		' before the closing parenthesis is appended.
		addTempTableCalcFields(sql)
		addTempTableCustomFields(sql)

		sql.Append(")")
		' Debug.WriteLine calls are compiled only into debug builds, so release runs do not log
		' this SQL.
		Debug.WriteLine(sql.ToString)
		' A negative ReturnValue is the only failure signal checked here; on failure nothing else
		' runs.
		db.ExecNonQuery(CommandType.Text, sql.ToString, True)
		If db.ReturnValue < 0 Then
			appendError("The report could not be run, error: " & CStr(db.ReturnValue), "row")
		Else

			' Insert parts are kept separate so the FROM and WHERE builders can both grow while
			' filters are processed; sqlGroupBy stays empty but is still concatenated.
			sqlSelect = New StringBuilder
			sqlFrom = New StringBuilder
			sqlWhere = New StringBuilder
			sqlGroupBy = New StringBuilder

			' Column order in this list must line up position by position with the select list
			' that follows; adding a column means adding it to both in the same place.
			sqlSelect.Append("insert #tRpt (ProjectKey, General_CustomFieldKey, Campaign_CustomFieldKey, ProjectBillingStatusKey, ClientKey, BillingManagerKey, GLCompanyKey, OfficeKey, ProjectStatus, DetailedNotes, CompanyTypeName, ProjectTeamKey, ProjectTeamName, BillingGroupKey, BillingGroupName, ProjectStartDate, ProjectDueDate, ProjectCloseDate")
			sqlSelect.Append(" , RetainerName, RetainerAmount, RetainerStartDate, RetainerEndDate, CurrencyID, KeyPeople1, KeyPeople2, KeyPeople3, KeyPeople4, KeyPeople5, KeyPeople6, ProjectDescription, CampaignDescription, ProjectOrgTotBudget,ProjectCurrTotBudget, ProjectCOTotalBudget,PlanningProject,PlanningProjectKey,PlanningProjectNumber,PlanningProjectName)")
			' The billing group name comes from tBillingGroup.Description through a left join, so
			' projects without a group get null.
			sqlSelect.Append(" select p.ProjectKey, p.CustomFieldKey, camp.CustomFieldKey, p.ProjectBillingStatusKey, p.ClientKey, p.BillingManagerKey, p.GLCompanyKey, p.OfficeKey, ps.ProjectStatus, p.DetailedNotes, ct.CompanyTypeName, t.TeamKey, t.TeamName, p.BillingGroupKey, bg.[Description] as BillingGroupName")
			' Each date is rebuilt as a month/day/year string and cast back to smalldatetime,
			' which drops the time of day, so a value at 14:30 comes back at midnight of the same
			' day; the cast relies on the session reading month first, and a null date stays null.
			sqlSelect.Append(" , Cast(Cast(Month(p.StartDate) as varchar) + '/' + Cast(Day(p.StartDate) as varchar) + '/' + Cast(Year(p.StartDate) as varchar) as smalldatetime)")
			sqlSelect.Append(" , Cast(Cast(Month(p.CompleteDate) as varchar) + '/' + Cast(Day(p.CompleteDate) as varchar) + '/' + Cast(Year(p.CompleteDate) as varchar) as smalldatetime)")
			sqlSelect.Append(" , Cast(Cast(Month(p.ProjectCloseDate) as varchar) + '/' + Cast(Day(p.ProjectCloseDate) as varchar) + '/' + Cast(Year(p.ProjectCloseDate) as varchar) as smalldatetime)")
			' Retainer title and per-period amount fill RetainerName and RetainerAmount; they are
			' null when the project has no retainer.
			sqlSelect.Append(" , rt.Title, rt.AmountPerPeriod ")
			sqlSelect.Append(" , Cast(Cast(Month(rt.StartDate) as varchar) + '/' + Cast(Day(rt.StartDate) as varchar) + '/' + Cast(Year(rt.StartDate) as varchar) as smalldatetime)")
			' The retainer's LastBillingDate fills RetainerEndDate.
			sqlSelect.Append(" , Cast(Cast(Month(rt.LastBillingDate) as varchar) + '/' + Cast(Day(rt.LastBillingDate) as varchar) + '/' + Cast(Year(rt.LastBillingDate) as varchar) as smalldatetime)")
			sqlSelect.Append(" , p.CurrencyID")
			' The left joins give null users for empty slots, and with SQL Server's default null
			' concatenation the whole name expression is then null.
			sqlSelect.Append(" , u1.FirstName + ' ' + u1.LastName as KeyPeople1")
			sqlSelect.Append(" , u2.FirstName + ' ' + u2.LastName as KeyPeople2")
			sqlSelect.Append(" , u3.FirstName + ' ' + u3.LastName as KeyPeople3")
			sqlSelect.Append(" , u4.FirstName + ' ' + u4.LastName as KeyPeople4")
			sqlSelect.Append(" , u5.FirstName + ' ' + u5.LastName as KeyPeople5")
			sqlSelect.Append(" , u6.FirstName + ' ' + u6.LastName as KeyPeople6")
			' Example: EstLabor 1000, EstExpenses 500, ApprovedCOLabor 200 and ApprovedCOExpense
			' 100 give ProjectOrgTotBudget 1500, ProjectCurrTotBudget 1800 and
			' ProjectCOTotalBudget 300; a null in any operand makes that total null.
			sqlSelect.Append(" , p.Description as ProjectDescription, camp.Description as CampaignDescription,p.EstLabor + p.EstExpenses AS ProjectOrgTotBudget, p.EstLabor + p.EstExpenses + p.ApprovedCOLabor + p.ApprovedCOExpense as ProjectCurrTotBudget, p.ApprovedCOLabor + p.ApprovedCOExpense As ProjectCOTotalBudget ")
			' A project flagged as a planning project reports its own number and name; otherwise
			' the joined pp row is used if PlanningProjectKey is non-zero, else null;
			' PlanningProject values other than 0 or 1 also give null because the CASE has no
			' ELSE.
			sqlSelect.Append(" , p.PlanningProject, p.PlanningProjectKey, Case ISNULL(p.PlanningProject, 0) When 1 Then p.ProjectNumber When 0 then case ISNULL(p.PlanningProjectKey, 0)When 0 then null else pp.ProjectNumber end end  as PlanningProjectNumber, Case ISNULL(p.PlanningProject, 0) When 1 Then p.ProjectName When 0 then case ISNULL(p.PlanningProjectKey, 0) When 0 then null else pp.ProjectName end end  as PlanningProjectName ")

			' The inner joins to tProjectStatus and tCompany drop projects with no matching status
			' or client row; nolock reads without waiting on locks, so uncommitted rows can
			' appear.
			sqlFrom.Append(" from tProject p (nolock) inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey ")
			sqlFrom.Append(" inner join tCompany c (nolock) on p.ClientKey = c.CompanyKey ")
			sqlFrom.Append(" left outer join tCompanyType ct (nolock) on c.CompanyTypeKey = ct.CompanyTypeKey ")
			sqlFrom.Append(" left outer join tRetainer rt (nolock) on p.RetainerKey = rt.RetainerKey ")
			sqlFrom.Append(" left outer join tTeam t (nolock) on p.TeamKey = t.TeamKey ")
			sqlFrom.Append(" left outer join tBillingGroup bg (nolock) on p.BillingGroupKey = bg.BillingGroupKey ")
			' Six separate aliases let each key person slot join tUser independently.
			sqlFrom.Append(" left outer join tUser u1 (nolock) on p.KeyPeople1 = u1.UserKey ")
			sqlFrom.Append(" left outer join tUser u2 (nolock) on p.KeyPeople2 = u2.UserKey ")
			sqlFrom.Append(" left outer join tUser u3 (nolock) on p.KeyPeople3 = u3.UserKey ")
			sqlFrom.Append(" left outer join tUser u4 (nolock) on p.KeyPeople4 = u4.UserKey ")
			sqlFrom.Append(" left outer join tUser u5 (nolock) on p.KeyPeople5 = u5.UserKey ")
			sqlFrom.Append(" left outer join tUser u6 (nolock) on p.KeyPeople6 = u6.UserKey ")
			' Inner join, so projects without a tProjectRollup row never reach the report; pr is
			' read only by the budget warning filter.
			sqlFrom.Append(" inner join tProjectRollup pr (nolock) ON p.ProjectKey = pr.ProjectKey ")
			' Self-join that supplies the planning project's number and name for ordinary
			' projects.
			sqlFrom.Append(" left outer join tProject pp (nolock) on p.PlanningProjectKey = pp.ProjectKey ")

			If ActiveCampaignsOnly = 1 Then
				sqlFrom.Append(" inner join tCampaign camp (nolock) on p.CampaignKey = camp.CampaignKey and camp.Active = 1 ")
			Else
				sqlFrom.Append(" left outer join tCampaign camp (nolock) on p.CampaignKey = camp.CampaignKey ")
			End If

			'set up the restrict where clause (if any)
			restrictWhereClause = buildRestrictClause(rptDef, parms("restrictOptions"))

			' Every filter below is appended with a leading "and", so restrictWhereClause has to
			' be a complete predicate on its own.
			sqlWhere.Append(" where " & restrictWhereClause)

			' val is reused for every filter, holding a number for single-key filters and a string
			' for list filters before being concatenated into the SQL.
			val = GLCompanyKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.GLCompanyKey, 0) = " & val)
				If val > 0 Then
					' The company row is looked up only for a positive key; its name is used for
					' the condition display and its logo is stored on Me.glCompanyLogo.
					Dim glcRow As DataRow = fn.GetGLCompanyRow(GLCompanyKey)
					If Not IsNothing(glcRow) Then
						sGLCompanyName = OverrideNull(glcRow("GLCompanyName"), "")
						Me.glCompanyLogo = OverrideNull(glcRow("ReportLogo"), "")
					End If
				End If
			Else
				If RestrictToGLCompany Then
					' With no company chosen and the preference on, the inner join keeps only
					' projects in GL companies listed for this user in tUserGLCompanyAccess, which
					' also drops projects with a null GLCompanyKey.
					sqlFrom.Append(" INNER JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") glcAcc ON glcAcc.JoinGLCompanyKey = p.GLCompanyKey ")
				End If

			End If

			' Single-key filters all follow the same rule: -1 skips, 0 matches null or 0, a
			' positive value matches exactly.
			val = BillingManagerKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.BillingManagerKey, 0) = " & val)
			End If
			val = OfficeKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.OfficeKey, 0) = " & val)
			End If
			val = OfficeKeys
			If val.Length > 0 Then
				' The raw string is replaced by its cleaned form, so "3|7|x" becomes "3,7" and
				' only digits, commas and minus signs reach the IN clause.
				val = ToSqlKeyList(OfficeKeys)
				sqlWhere.Append(" and isnull(p.OfficeKey, 0) in (" & val & ")")
			End If
			val = BillingGroupKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.BillingGroupKey, 0) = " & val)
			End If
			val = ProjectTypeKey
			If val.Length > 0 Then
				' Handled as a key list despite the singular option name.
				val = ToSqlKeyList(ProjectTypeKey)
				sqlWhere.Append(" and isnull(p.ProjectTypeKey, 0) in (" & val & ")")
			End If
			val = ProjectStatusKeys
			If val.Length > 0 Then
				val = ToSqlKeyList(ProjectStatusKeys)
				sqlWhere.Append(" and isnull(p.ProjectStatusKey, 0) in (" & val & ")")
			End If
			val = TeamKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.TeamKey, 0) = " & val)
			End If
			val = ProjectBillingStatusKeys
			If val.Length > 0 Then
				val = ToSqlKeyList(ProjectBillingStatusKeys)
				sqlWhere.Append(" and isnull(p.ProjectBillingStatusKey, 0) in (" & val & ")")
			End If
			val = Active
			If val > -1 Then
				' Only the value itself is appended here, with no isnull wrapper.
				sqlWhere.Append(" and p.Active = " & val)
			End If
			val = Closed
			If val > -1 Then
				sqlWhere.Append(" and p.Closed = " & val)
			End If
			' With a parent client chosen, the outer join lets clients that have no parent
			' company match the blank filter, and the ClientKeys list is ignored. Only the single
			' ClientKey can narrow further.
			val = ParentClientKey
			If val > -1 Then
				' The parent company join is added only when this filter is used; the left join
				' lets a 0 key match clients without a parent.
				sqlFrom.Append(" left outer join tCompany pc (nolock) on c.ParentCompanyKey = pc.CompanyKey")
				sqlWhere.Append(" and isnull(pc.CompanyKey, 0) = " & val)
				val = ClientKey
				If val > -1 Then
					sqlWhere.Append(" and isnull(c.CompanyKey, 0) = " & val)
				End If
			Else
				val = ClientKey
				If val > -1 Then
					sqlWhere.Append(" and isnull(c.CompanyKey, 0) = " & val)
				End If
				val = ClientKeys
				If val.Length > 0 Then
					val = ToSqlKeyList(ClientKeys)
					sqlWhere.Append(" and isnull(c.CompanyKey, 0) in (" & val & ")")
				End If
			End If
			val = CampaignKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.CampaignKey, 0) = " & val)
			End If

			val = PlanningProjectKey
			If val > -1 Then
				' The opening parenthesis groups the two alternatives so the OR cannot escape the
				' preceding ANDs; for key 42 this matches project 42 and every project whose
				' PlanningProjectKey is 42.
				sqlWhere.Append(" and (isnull(p.ProjectKey, 0) = " & val)
				sqlWhere.Append(" or (p.ProjectKey in (select ProjectKey from tProject (Nolock) where PlanningProjectKey = " & val & " )))")
			End If

			val = ClientDivisionKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.ClientDivisionKey, 0) = " & val)
			End If
			val = ClientProductKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.ClientProductKey, 0) = " & val)
			End If
			val = AccountManagerKey
			If val > -1 Then
				' p.AccountManager and p.ProjectManager are compared as user keys.
				sqlWhere.Append(" and isnull(p.AccountManager, 0) = " & val)
			End If
			val = AccountManagerKeys
			If val.Length > 0 Then
				val = ToSqlKeyList(AccountManagerKeys)
				sqlWhere.Append(" and isnull(p.AccountManager, 0) in (" & val & ")")
			End If
			val = ProjectManagerKey
			If val > -1 Then
				sqlWhere.Append(" and isnull(p.ProjectManager, 0) = " & val)
			End If
			val = ProjectManagerKeys
			If val.Length > 0 Then
				val = ToSqlKeyList(ProjectManagerKeys)
				sqlWhere.Append(" and isnull(p.ProjectManager, 0) in (" & val & ")")
			End If

			If MultiCurrency = 1 Then
				' Single quotes in CurrencyID are doubled so the value stays inside its SQL string
				' literal.
				sqlWhere.Append(" and isnull(p.CurrencyID, '') = '" & Replace(CurrencyID, "'", "''") & "' ")
			End If

			If NotClosedBefore.Length > 0 Then
				' Projects with no close date are treated as closing on a far-future date, so open
				' projects always pass; the option value gets the same quote doubling.
				sqlWhere.Append(" and isnull(p.ProjectCloseDate, '2079-1-1') >= '" & Replace(NotClosedBefore, "'", "''") & "' ")
			End If

			val = ProjectKey
			If val > 0 Then
				sqlWhere.Append(" and isnull(p.ProjectKey, 0) = " & val)
			End If

			If ProjectsWithBudgetWarningOnly = 1 Then
				'this criteria came from a user studio report
				sqlWhere.Append(" and (ISNULL(pr.LaborGross, 0) + ISNULL(pr.MiscCostGross, 0) + ISNULL(pr.ExpReceiptGross, 0) + ISNULL(pr.VoucherGross, 0) + ISNULL(pr.OpenOrderGross, 0)) >= ")
				' Example: a current budget of 10000 gives a threshold of 8000, so rollup gross of
				' 8500 passes while 7900 does not.
				sqlWhere.Append("   ((p.EstLabor + p.ApprovedCOLabor + p.EstExpenses + p.ApprovedCOExpense) * 0.8) ")
				sqlWhere.Append(" and ")
				' Also requires at least one estimate at status 4, judged by the external status
				' when an external approver is set and by the internal status otherwise.
				sqlWhere.Append("   (SELECT COUNT(*) FROM tEstimate e (nolock) ")
				sqlWhere.Append("       WHERE((isnull(e.ExternalApprover, 0) > 0 And e.ExternalStatus = 4) Or (isnull(e.ExternalApprover, 0) = 0 And e.InternalStatus = 4)) ")
				sqlWhere.Append("       And e.ProjectKey = p.ProjectKey) > 0  ")
			End If

			'add conditions to parameter display
			If StartDate.Length > 0 Then
				' Because the dates were blanked when DateRangeKey is 0, these lines appear only
				' when a range was chosen.
				addCondDisplay("Start Date = " & FormatDate(StartDate, CInt(culture)))
			End If

			If EndDate.Length > 0 Then
				addCondDisplay("End Date = " & FormatDate(EndDate, CInt(culture)))
			End If

			' Each Select Case mirrors its SQL filter: 0 shows "Is blank", a positive key shows a
			' looked-up name, and the -1 default shows nothing.
			Select Case BillingManagerKey
				Case 0
					addCondDisplay("Billing Manager Is blank")
				Case Is > 0
					addCondDisplay("Billing Manager = " & fn.GetUserName(BillingManagerKey))
			End Select

			Select Case OfficeKey
				Case 0
					addCondDisplay("Office Is blank")
				Case Is > 0
					addCondDisplay("Office = " & fn.GetOfficeName(OfficeKey))
			End Select


			Select Case BillingGroupKey
				Case 0
					addCondDisplay("Billing Group Is blank")
				Case Is > 0
					' The group name is taken as passed in rptOptions rather than looked up.
					addCondDisplay("Billing Group = " & BillingGroupName)
			End Select

			Select Case GLCompanyKey
				Case 0
					addCondDisplay("Company Is blank")
				Case Is > 0
					' sGLCompanyName is empty here when no company row was found, so only the
					' label is shown.
					addCondDisplay("Company = " & sGLCompanyName)
			End Select

			Select Case ParentClientKey
				Case 0
					addCondDisplay("Parent Client Is blank")
				Case Is > 0
					addCondDisplay("Parent Client = " & fn.GetCompanyName(ParentClientKey))
			End Select
			Select Case TeamKey
				Case 0
					addCondDisplay("Project Team Is blank")
				Case Is > 0
					addCondDisplay("Project Team = " & fn.GetTeamName(TeamKey))
			End Select
			' Active and Closed show a line only for exactly 0 or 1, matching the filters.
			Select Case Active
				Case 0
					addCondDisplay("Active = No")
				Case 1
					addCondDisplay("Active = Yes")
			End Select
			Select Case Closed
				Case 0
					addCondDisplay("Closed = No")
				Case 1
					addCondDisplay("Closed = Yes")
			End Select
			Select Case CampaignKey
				Case 0
					addCondDisplay("Campaign Is blank")
				Case Is > 0
					addCondDisplay("Campaign = " & fn.GetCampaignName(CampaignKey))
			End Select
			If ActiveCampaignsOnly = 1 Then
				addCondDisplay("Active Campaigns only")
			End If
			Select Case ClientDivisionKey
				Case 0
					addCondDisplay("Division Is blank")
				Case Is > 0
					addCondDisplay("Division = " & fn.GetClientDivisionName(ClientDivisionKey))
			End Select
			Select Case AccountManagerKey
				Case 0
					addCondDisplay("Account Manager Is blank")
				Case Is > 0
					addCondDisplay("Account Manager = " & fn.GetUserName(AccountManagerKey))
			End Select
			Select Case ProjectManagerKey
				Case 0
					addCondDisplay("Project Manager Is blank")
				Case Is > 0
					addCondDisplay("Project Manager = " & fn.GetUserName(ProjectManagerKey))
			End Select
			Select Case ClientProductKey
				Case 0
					addCondDisplay("Product Is blank")
				Case Is > 0
					addCondDisplay("Product = " & fn.GetClientProductName(ClientProductKey))
			End Select
			Select Case ClientKey
				Case 0
					addCondDisplay("Client Is blank")
				Case Is > 0
					addCondDisplay("Client = " & fn.GetCompanyName(ClientKey))
			End Select

			' Shown only when a currency was given, although the SQL filter depends on
			' MultiCurrency alone.
			If MultiCurrency = 1 And CurrencyID.Length > 0 Then
				addCondDisplay("Currency = " & CurrencyID)
			End If

			If NotClosedBefore.Length > 0 Then
				addCondDisplay("Not Closed Before " & FormatDate(NotClosedBefore))
			End If

			Select Case ProjectKey
				Case 0
					addCondDisplay("Project Is blank")
				Case Is > 0
					addCondDisplay("Project = " & fn.GetProjectNumber(ProjectKey))
			End Select
			Select Case PlanningProjectKey
				Case 0
					addCondDisplay(" Planning Project Is blank")
				Case Is > 0
					addCondDisplay("Planning Project = " & fn.GetProjectNumber(PlanningProjectKey))
			End Select

			If ProjectsWithBudgetWarningOnly = 1 Then
				addCondDisplay("Projects With Budget Warmings only")
			End If

			' Set before the insert and kept for the stored procedure call that follows.
			db.CommandTimeOut = 300

			Debug.WriteLine(sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString)

			db.RemoveParameters()
			' The statement is assembled in select, from, where, group by order from the separate
			' builders.
			db.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, True)
			If db.ReturnValue < 0 Then
				appendError("The report could Not be run, Error: " & CStr(db.ReturnValue), "row")
			Else

				' The measure flags are read from dbFields, checked right after getDBFields.
				getDBFields()

				' Current budget numbers are always requested, whatever fields the report uses.
				CurrentBudget = 1
				'NOTE: If the fields used in the calc fields or custom fields are not added it does not add income to the total

				If dbFields.ContainsValue("Hours") Then Hours = 1
				' Each report field turns on its own flag; fields derived from others also turn on
				' their inputs.
				If dbFields.ContainsValue("HoursBilled") Then HoursBilled = 1
				If dbFields.ContainsValue("HoursInvoiced") Then HoursInvoiced = 1
				If dbFields.ContainsValue("HoursWriteOff") Then HoursWriteOff = 1

				' HoursAfterWriteOff is derived from hours and hours written off, so both inputs
				' are requested.
				If dbFields.ContainsValue("HoursAfterWriteOff") Then Hours = 1
				If dbFields.ContainsValue("HoursAfterWriteOff") Then HoursWriteOff = 1

				If dbFields.ContainsValue("LaborNet") Then LaborNet = 1
				If dbFields.ContainsValue("LaborGross") Then LaborGross = 1
				If dbFields.ContainsValue("LaborBilled") Then LaborBilled = 1
				If dbFields.ContainsValue("LaborInvoiced") Then LaborInvoiced = 1
				If dbFields.ContainsValue("LaborUnbilled") Then LaborUnbilled = 1
				If dbFields.ContainsValue("LaborWriteOff") Then LaborWriteOff = 1
				' LaborGrossAfterWriteOff likewise needs both LaborGross and LaborWriteOff.
				If dbFields.ContainsValue("LaborGrossAfterWriteOff") Then LaborGross = 1
				If dbFields.ContainsValue("LaborGrossAfterWriteOff") Then LaborWriteOff = 1

				If dbFields.ContainsValue("OpenOrdersNet") Then OpenOrdersNet = 1
				If dbFields.ContainsValue("OutsideCostsNet") Then OutsideCostsNet = 1
				If dbFields.ContainsValue("InsideCostsNet") Then InsideCostsNet = 1
				If dbFields.ContainsValue("OpenOrdersGrossUnbilled") Then OpenOrdersGrossUnbilled = 1
				If dbFields.ContainsValue("OutsideCostsGrossUnbilled") Then OutsideCostsGrossUnbilled = 1
				If dbFields.ContainsValue("InsideCostsGrossUnbilled") Then InsideCostsGrossUnbilled = 1
				If dbFields.ContainsValue("OutsideCostsGross") Then OutsideCostsGross = 1
				If dbFields.ContainsValue("InsideCostsGross") Then InsideCostsGross = 1
				If dbFields.ContainsValue("ExpenseWriteOff") Then ExpenseWriteOff = 1
				If dbFields.ContainsValue("ExpenseBilled") Then ExpenseBilled = 1
				If dbFields.ContainsValue("ExpenseInvoiced") Then ExpenseInvoiced = 1
				If dbFields.ContainsValue("AdvanceBilled") Then AdvanceBilled = 1
				If dbFields.ContainsValue("AdvanceBilledOpen") Then AdvanceBilledOpen = 1
				If dbFields.ContainsValue("AmountBilled") Then AmountBilled = 1
				' AmountBilledNoTax shares the AmountBilled flag, as CampaignAdvanceBilledOpen
				' shares CampaignAdvanceBilled below.
				If dbFields.ContainsValue("AmountBilledNoTax") Then AmountBilled = 1
				If dbFields.ContainsValue("BilledDifference") Then BilledDifference = 1
				If dbFields.ContainsValue("CampaignAdvanceBilled") Then CampaignAdvanceBilled = 1
				If dbFields.ContainsValue("CampaignAdvanceBilledOpen") Then CampaignAdvanceBilled = 1
				If dbFields.ContainsValue("TransferInLabor") Then TransferInLabor = 1
				If dbFields.ContainsValue("TransferOutLabor") Then TransferOutLabor = 1
				If dbFields.ContainsValue("TransferInExpense") Then TransferInExpense = 1
				If dbFields.ContainsValue("TransferOutExpense") Then TransferOutExpense = 1

				If dbFields.ContainsValue("BGBPrevYearGross") Then BGBCustomization = 1
				If dbFields.ContainsValue("BGBCurrYearGross") Then BGBCustomization = 1
				If dbFields.ContainsValue("BGBPastWeekLaborGross") Then BGBCustomization = 1
				If dbFields.ContainsValue("BGBPastWeekExpenseGross") Then BGBCustomization = 1

				If dbFields.ContainsValue("AllocatedHours") Then AllocatedHours = 1
				If dbFields.ContainsValue("FutureAllocatedHours") Then FutureAllocatedHours = 1
				If dbFields.ContainsValue("AllocatedGross") Then AllocatedGross = 1
				If dbFields.ContainsValue("FutureAllocatedGross") Then FutureAllocatedGross = 1

				If dbFields.ContainsValue("AmountPaid") Then AmountPaid = 1
				If dbFields.ContainsValue("VendorAmountPaid") Then VendorAmountPaid = 1

				If dbFields.ContainsValue("CurrYearTotalGross") Then CurrYearTotalGross = 1
				If dbFields.ContainsValue("PrevYearTotalGross") Then PrevYearTotalGross = 1
				If dbFields.ContainsValue("CurrYearTotalGrossWOrders") Then CurrYearTotalGrossWOrders = 1

				' A total flag set here is expanded into its component flags further down.
				If dbFields.ContainsValue("TotalCostsNet") Then TotalCostsNet = 1
				If dbFields.ContainsValue("TotalCostsGross") Then TotalCostsGross = 1
				If dbFields.ContainsValue("TotalCostsGrossUnbilled") Then TotalCostsGrossUnbilled = 1
				If dbFields.ContainsValue("TotalNet") Then TotalNet = 1
				If dbFields.ContainsValue("TotalGrossUnbilled") Then TotalGrossUnbilled = 1
				If dbFields.ContainsValue("TotalGross") Then TotalGross = 1
				If dbFields.ContainsValue("TotalGrossAfterWriteOff") Then TotalGrossAfterWriteOff = 1
				If dbFields.ContainsValue("TotalCostsGrossAfterWriteOff") Then TotalCostsGrossAfterWriteOff = 1
				If dbFields.ContainsValue("TotalCostsGrossAfterWriteOffNoOrder") Then TotalCostsGrossAfterWriteOffNoOrder = 1

				'Remaining calcs
				If dbFields.ContainsValue("HoursBilledRemaining") Then Hours = 1
				' Each remaining field and its P twin request the same base measures;
				' HoursBilledRemaining needs both Hours and HoursBilled.
				If dbFields.ContainsValue("HoursBilledRemainingP") Then Hours = 1
				If dbFields.ContainsValue("HoursBilledRemaining") Then HoursBilled = 1
				If dbFields.ContainsValue("HoursBilledRemainingP") Then HoursBilled = 1

				If dbFields.ContainsValue("HoursRemaining") Then Hours = 1
				If dbFields.ContainsValue("HoursRemainingP") Then Hours = 1

				If dbFields.ContainsValue("HoursAfterWriteOffRemaining") Then Hours = 1
				If dbFields.ContainsValue("HoursAfterWriteOffRemainingP") Then Hours = 1
				If dbFields.ContainsValue("HoursAfterWriteOffRemaining") Then HoursWriteOff = 1
				If dbFields.ContainsValue("HoursAfterWriteOffRemainingP") Then HoursWriteOff = 1

				If dbFields.ContainsValue("LaborNetRemaining") Then LaborNet = 1
				If dbFields.ContainsValue("LaborNetRemainingP") Then LaborNet = 1

				If dbFields.ContainsValue("LaborGrossRemaining") Then LaborGross = 1
				If dbFields.ContainsValue("LaborGrossRemainingP") Then LaborGross = 1

				If dbFields.ContainsValue("LaborGrossAfterWriteOffRemaining") Then LaborGross = 1
				If dbFields.ContainsValue("LaborGrossAfterWriteOffRemainingP") Then LaborGross = 1
				If dbFields.ContainsValue("LaborGrossAfterWriteOffRemaining") Then LaborWriteOff = 1
				If dbFields.ContainsValue("LaborGrossAfterWriteOffRemainingP") Then LaborWriteOff = 1

				' The cost remaining fields request the cost totals, which the expansion below
				' then breaks into inside and outside costs.
				If dbFields.ContainsValue("CostsNetRemaining") Then TotalCostsNet = 1
				If dbFields.ContainsValue("CostsNetRemainingP") Then TotalCostsNet = 1
				If dbFields.ContainsValue("CostsGrossRemaining") Then TotalCostsGross = 1
				If dbFields.ContainsValue("CostsGrossRemainingP") Then TotalCostsGross = 1

				If dbFields.ContainsValue("TotalCostsGrossUnbilledRemaining") Then TotalCostsGrossUnbilled = 1
				If dbFields.ContainsValue("TotalCostsGrossUnbilledRemainingP") Then TotalCostsGrossUnbilled = 1

				If dbFields.ContainsValue("GrossRemaining") Then TotalGross = 1
				If dbFields.ContainsValue("GrossRemainingP") Then TotalGross = 1

				If dbFields.ContainsValue("CostsGrossAfterWriteOffRemaining") Then TotalCostsGrossAfterWriteOff = 1
				If dbFields.ContainsValue("CostsGrossAfterWriteOffRemainingP") Then TotalCostsGrossAfterWriteOff = 1

				If dbFields.ContainsValue("CostsGrossAfterWriteOffNoOrderRemaining") Then TotalCostsGrossAfterWriteOffNoOrder = 1
				If dbFields.ContainsValue("CostsGrossAfterWriteOffNoOrderRemainingP") Then TotalCostsGrossAfterWriteOffNoOrder = 1

				' ToBillRemaining needs total gross, the amount billed and the open advance
				' billing.
				If dbFields.ContainsValue("ToBillRemaining") Then TotalGross = 1
				If dbFields.ContainsValue("ToBillRemainingP") Then TotalGross = 1

				If dbFields.ContainsValue("ToBillRemaining") Then AmountBilled = 1
				If dbFields.ContainsValue("ToBillRemainingP") Then AmountBilled = 1

				If dbFields.ContainsValue("ToBillRemaining") Then AdvanceBilledOpen = 1
				If dbFields.ContainsValue("ToBillRemainingP") Then AdvanceBilledOpen = 1

				' Expansion runs after every field check, and its order matters: the write-off
				' cost totals switch on TotalCostsGross before its block, TotalGrossAfterWriteOff
				' switches on TotalGross before its block, and the open order lines come last.
				If TotalCostsNet = 1 Then
					InsideCostsNet = 1
					OutsideCostsNet = 1
				End If
				' Integer flags are used as conditions here; any non-zero value counts as true.
				If TotalCostsGrossAfterWriteOffNoOrder Then
					TotalCostsGross = 1
					ExpenseWriteOff = 1
				End If
				If TotalCostsGrossAfterWriteOff Then
					TotalCostsGross = 1
					ExpenseWriteOff = 1
					OpenOrdersGrossUnbilled = 1
				End If

				If TotalCostsGross = 1 Then
					InsideCostsGross = 1
					OutsideCostsGross = 1
				End If
				If TotalCostsGrossUnbilled = 1 Then
					InsideCostsGrossUnbilled = 1
					OutsideCostsGrossUnbilled = 1
				End If
				If TotalNet = 1 Then
					InsideCostsNet = 1
					OutsideCostsNet = 1
					LaborNet = 1
					OpenOrdersNet = 1
				End If
				If TotalGrossUnbilled = 1 Then
					InsideCostsGrossUnbilled = 1
					OutsideCostsGrossUnbilled = 1
					LaborUnbilled = 1
					OpenOrdersGrossUnbilled = 1
				End If
				' Example: with only TotalGrossAfterWriteOff in the report, this block sets
				' TotalGross, LaborWriteOff and ExpenseWriteOff, and the next block then adds
				' InsideCostsGross, OutsideCostsGross, LaborGross and OpenOrdersGrossUnbilled.
				If TotalGrossAfterWriteOff = 1 Then
					TotalGross = 1
					LaborWriteOff = 1
					ExpenseWriteOff = 1
				End If
				If TotalGross = 1 Then
					InsideCostsGross = 1
					OutsideCostsGross = 1
					LaborGross = 1
					OpenOrdersGrossUnbilled = 1
				End If

				' Outside cost measures carry open orders with them, so these lines must follow
				' every block that can set an outside cost flag.
				If OutsideCostsNet = 1 Then OpenOrdersNet = 1
				If OutsideCostsGrossUnbilled = 1 Then OpenOrdersGrossUnbilled = 1

				db.RemoveParameters()
				' Parameter names must match the stored procedure's; every measure flag is sent as
				' 0 or 1.
				db.AddParameter("@CompanyKey", companyKey)
				' Dates are sent as DateTime parameters through DBValue rather than as text.
				db.AddParameter("@StartDate", SqlDbType.DateTime, 16, DBValue(StartDate))
				db.AddParameter("@EndDate", SqlDbType.DateTime, 16, DBValue(EndDate))
				db.AddParameter("@Budget", CurrentBudget)
				db.AddParameter("@Hours", Hours)
				db.AddParameter("@HoursBilled", HoursBilled)
				db.AddParameter("@HoursInvoiced", HoursInvoiced)
				db.AddParameter("@HoursWriteOff", HoursWriteOff)
				db.AddParameter("@LaborNet", LaborNet)
				db.AddParameter("@LaborGross", LaborGross)
				db.AddParameter("@LaborBilled", LaborBilled)
				db.AddParameter("@LaborInvoiced", LaborInvoiced)
				db.AddParameter("@LaborUnbilled", LaborUnbilled)
				db.AddParameter("@LaborWriteOff", LaborWriteOff)
				db.AddParameter("@OpenOrdersNet", OpenOrdersNet)
				db.AddParameter("@OutsideCostsNet", OutsideCostsNet)
				db.AddParameter("@InsideCostsNet", InsideCostsNet)
				db.AddParameter("@OpenOrdersGrossUnbilled", OpenOrdersGrossUnbilled)
				db.AddParameter("@OutsideCostsGrossUnbilled", OutsideCostsGrossUnbilled)
				db.AddParameter("@InsideCostsGrossUnbilled", InsideCostsGrossUnbilled)
				db.AddParameter("@OutsideCostsGross", OutsideCostsGross)
				db.AddParameter("@InsideCostsGross", InsideCostsGross)
				db.AddParameter("@AdvanceBilled", AdvanceBilled)
				db.AddParameter("@AdvanceBilledOpen", AdvanceBilledOpen)
				db.AddParameter("@AmountBilled", AmountBilled)
				db.AddParameter("@BilledDifference", BilledDifference)
				db.AddParameter("@ExpenseWriteOff", ExpenseWriteOff)
				db.AddParameter("@ExpenseBilled", ExpenseBilled)
				db.AddParameter("@ExpenseInvoiced", ExpenseInvoiced)
				db.AddParameter("@TransferInLabor", TransferInLabor)
				db.AddParameter("@TransferOutLabor", TransferOutLabor)
				db.AddParameter("@TransferInExpense", TransferInExpense)
				db.AddParameter("@TransferOutExpense", TransferOutExpense)
				db.AddParameter("@AllocatedHours", AllocatedHours)
				db.AddParameter("@FutureAllocatedHours", FutureAllocatedHours)
				db.AddParameter("@AllocatedGross", AllocatedGross)
				db.AddParameter("@FutureAllocatedGross", FutureAllocatedGross)
				db.AddParameter("@BGBCustomization", BGBCustomization)
				db.AddParameter("@AmountPaid", AmountPaid)
				db.AddParameter("@VendorAmountPaid", VendorAmountPaid)
				' Sent exactly as read from rptOptions.
				db.AddParameter("@LimitProjectsOnActivty", LimitProjectsOnActivty)
				db.AddParameter("@CampaignAdvanceBilled", CampaignAdvanceBilled)
				db.AddParameter("@PrevYearTotalGross", PrevYearTotalGross)
				db.AddParameter("@CurrYearTotalGross", CurrYearTotalGross)
				db.AddParameter("@CurrYearTotalGrossWOrders", CurrYearTotalGrossWOrders)
				Try

					' Runs on the same open connection, so it sees #tRpt and the rows inserted
					' above.
					db.ExecNonQuery("spRptProjectBudgetAnalysisMulti")
					If db.ReturnValue < 0 Then
						' ReturnValues of -100 or below carry a count: -250 gives numSessions 250
						' for tooManyRecordsMsg, and an error is appended only if that message is
						' not empty.
						If db.ReturnValue <= -100 Then
							Dim numSessions As Long
							numSessions = db.ReturnValue * -1
							retMsg = tooManyRecordsMsg("project", "#tRpt", numSessions)
							If Len(retMsg) > 0 Then
								appendError(retMsg, "row")
							End If
						Else
							' Negative values from -1 to -99 get the generic error with the code.
							appendError("The report could not be run, error: " & CStr(db.ReturnValue), "row")
						End If
					End If
				Catch ex As Exception
					' An exception from the call is turned into an error row, so the caller does
					' not see it.
					appendError("The report could not be run, error: " & ex.Message, "row")
				End Try
			End If
		End If
	End Sub

	'turns a pipe separated list of keys into a comma separated list of whole numbers
	Private Function ToSqlKeyList(ByVal keys As String) As String
		' Example: " 12| 5 |abc||007" becomes "12,5,7"; pieces that do not parse as Long are
		' dropped.
		Dim cleanKeys As New List(Of String)
		For Each key As String In keys.Split("|"c)
			Dim keyValue As Long
			' Trimming first lets spaces around the pipes pass, and TryParse accepts an optional
			' sign, so "-3" is kept.
			If Long.TryParse(key.Trim(), keyValue) Then
				' Numbers are written back from the parsed values, so leading zeros disappear and
				' only digits and a minus sign reach the SQL.
				cleanKeys.Add(keyValue.ToString())
			End If
		Next
		' Returns an empty string when no piece parses, and the caller appends the result to its
		' IN clause as returned.
		Return String.Join(",", cleanKeys)
	End Function

End Class

End Namespace
