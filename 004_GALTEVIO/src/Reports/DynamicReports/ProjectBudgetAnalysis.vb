' Builds a project budget analysis report in three database steps that all use one session temp
' table, #tRpt. The run routine first reads the filter options and creates #tRpt from a fixed
' column list plus the calculated and custom field columns. It then fills #tRpt with project rows
' that pass the filters and the user's GL company access. Next it sets a 0/1 flag for each group
' of figures the chosen columns need, and passes those flags, the company key and the date range
' to spRptProjectBudgetAnalysisMulti. A readable summary of the filters is built next to the WHERE
' clause. restrictToGLCompany runs once, before the WHERE clause, to decide whether company access
' rows limit the projects.
Imports LogicLayer
Imports GALTEVIO.Reports.Framework.ReportServices

Namespace Reports.DynamicReports

  ''' <summary>
  ''' Dynamic report whose whole job is done in the overridden run routine. The private
  ''' restrictToGLCompany helper supplies one Boolean to it.
  ''' </summary>
  Public Class ProjectBudgetAnalysis
    Inherits Framework.DynamicReportBase

    ''' <summary>
    ''' Runs the report end to end. Errors are never thrown from here: each of the three database
    ''' steps checks for a negative ReturnValue, reports it through rptSvc.appendError and returns
    ''' early, so later steps only run when earlier ones succeeded.
    ''' </summary>
    Public Overrides Sub run(ByRef rptSvc As Global.GALTEVIO.Reports.Framework.Services, ByRef d As Global.GALTEVIO.Framework.DAL)
      ' Collects the human-readable filter summary, for example "Start Date = ..., Office is
      ' blank, Active = Yes". It is only written to rptSvc.dynamicConditions after every filter
      ' has been examined.
      Dim sbCriteria As New System.Text.StringBuilder

      'show the project name/number for each entity
      '***** START OF INPUTS *****
      Dim startDate As String = u.OverrideBlank(rptSvc.rptOptions("startDate"))
      ' Start and end dates stay strings. They are cleared below when the range type is NONE, and
      ' the strings that remain are what reach the @StartDate and @EndDate parameters.
      Dim endDate As String = u.OverrideBlank(rptSvc.rptOptions("endDate"))
      ' Compared with DateRangeType.NONE just below; a missing option falls back to 0.
      Dim dateRangeValue As Short = CShort(u.OverrideBlank(rptSvc.rptOptions("dateRangeValue"), 0, ""))

      ' For every key filter below, -1 means "no filter". 0 means "blank": the WHERE clauses wrap
      ' the column in isnull(...,0), so key 0 matches rows whose column is null or 0. Any positive
      ' key matches that exact value.
      Dim GLCompanyKey As Long = u.OverrideBlank(rptSvc.rptOptions("GLCompanyKey"), -1, "")
      Dim officeKey As Long = u.OverrideBlank(rptSvc.rptOptions("officeKey"), -1, "")
      Dim parentClientKey As Long = u.OverrideBlank(rptSvc.rptOptions("parentClientKey"), -1, "")
      Dim projectTypeKey As Long = u.OverrideBlank(rptSvc.rptOptions("projectTypeKey"), -1, "")
      ' Pipe-separated list of status keys; an empty string means no status filter.
      Dim projectStatusKeys As String = u.OverrideBlank(rptSvc.rptOptions("projectStatusKeys"), "")
      Dim projectTeamKey As Long = u.OverrideBlank(rptSvc.rptOptions("projectTeamKey"), -1, "")
      Dim clientKey As Long = u.OverrideBlank(rptSvc.rptOptions("clientKey"), -1, "")
      Dim campaignKey As Long = u.OverrideBlank(rptSvc.rptOptions("campaignKey"), -1, "")
      ' When 1, the campaign join becomes an inner join restricted to active campaigns, which
      ' drops projects with no campaign at all.
      Dim activeCampaignsOnly As Integer = CInt(u.OverrideBlank(rptSvc.rptOptions("activeCampaignsOnly"), 0, ""))
      Dim clientDivisionKey As Long = u.OverrideBlank(rptSvc.rptOptions("clientDivisionKey"), -1, "")
      Dim clientProductKey As Long = u.OverrideBlank(rptSvc.rptOptions("clientProductKey"), -1, "")
      Dim accountManagerKey As Long = u.OverrideBlank(rptSvc.rptOptions("accountManagerKey"), -1, "")
      Dim projectBillingStatusKey As Long = u.OverrideBlank(rptSvc.rptOptions("projectBillingStatusKey"), -1, "")
      ' Active and closed use -1 for no filter and 0 or 1 for an exact match against the project
      ' flag.
      Dim active As Long = u.OverrideBlank(rptSvc.rptOptions("active"), -1, "")
      Dim closed As Long = u.OverrideBlank(rptSvc.rptOptions("closed"), -1, "")
      ' Used both in the access subqueries and in restrictToGLCompany; it falls back to 0 when the
      ' option is missing.
      Dim userKey As Long = u.OverrideBlank(rptSvc.rptOptions("userKey"), 0, "")
      Dim currencyID As String = u.OverrideBlank(rptSvc.rptOptions("currencyID"), "")
      ' The currency filter and its criteria text are applied only when this is exactly 1.
      Dim multiCurrency As Long = u.OverrideBlank(rptSvc.rptOptions("multiCurrency"), 0, "")

      ' Looked up once here so that both branches of the GL company filter can use the same
      ' answer.
      Dim restrictToGLCompanyVal As Boolean = restrictToGLCompany(d, userKey)
      Dim companyName As String = ""

      ' A NONE range clears both dates. As a result the criteria text omits them and only empty
      ' strings are passed to the stored procedure's date parameters.
      If dateRangeValue = DateRangeType.NONE Then
        startDate = ""
        endDate = ""
      End If
      '***** END OF INPUTS *****
      '***** specify field parameters *****
      rptSvc.dfltCFEntity = "General"

      'this should contain Key fields or any field you wish to use in code, but will NOT be displayed
      rptSvc.userFields = New String() {"ProjectKey", "ProjectName", "ClientProjectNumber", "NonBillable", "ProjectStartDate", "ProjectDueDate", "ProjectCloseDate", "TaskKey", "Entity", "EntityKey"}

      'this should contain all fields which have display characteristics specified in the ReportColumn table
      rptSvc.userGroupBy = New String() {"ProjectKey", "ProjectName", "ProjectNumber", "ClientProjectNumber", "NonBillable", "ProjectStartDate", "ProjectDueDate", "ProjectCloseDate", "TaskKey", "Entity", "EntityKey", "RetainerStartDate", "RetainerEndDate"}

      '***** create temp table *****
      d.RemoveParameters(False)
      ' #tRpt is a local temp table, which SQL Server drops when its session ends. The create, the
      ' insert and the stored procedure call must therefore share one connection, so this is set
      ' before the first of them.
      d.AutoCloseConnection = False
      ' The table is built as one CREATE statement. Every fixed column must be appended before the
      ' calculated and custom field columns and before the closing parenthesis.
      sql = New System.Text.StringBuilder
      ' The insert below fills only the descriptive project, client, retainer, team and key-people
      ' columns. The budget, actual, remaining and transfer columns are left null by this code.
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
      sql.Append(",RetainerName varchar(200) null")
      sql.Append(",RetainerAmount money null")
      sql.Append(",RetainerStartDate smalldatetime null")
      sql.Append(",RetainerEndDate smalldatetime null")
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
      sql.Append(",ParentClientID varchar(50) null")
      sql.Append(",ParentClientName nvarchar(200) null")
      sql.Append(",ProjectStatusNotes nvarchar(100) null")
      sql.Append(",ClientKey int null")
      sql.Append(",ClientID varchar(50) null")
      sql.Append(",ClientName nvarchar(200) null")
      sql.Append(",CompanyTypeName varchar(50) null")
      sql.Append(",DivisionName varchar(300) null")
      sql.Append(",ProductName varchar(300) null")
      sql.Append(",AccountManager nvarchar(200) null")
      sql.Append(",ProjectManager nvarchar(200) null")
      sql.Append(",ClientProjectNumber varchar(200) null")
      sql.Append(",NonBillable varchar(3) null")
      sql.Append(",CurrencyID varchar(10) null")
      ' The Current, CO and Original budget groups repeat the same money and hours measures; hours
      ' columns use decimal(24,4) and amounts use money.
      sql.Append(",CurrentBudgetHours decimal(24,4) null")
      sql.Append(",CurrentBudgetLaborNet money null")
      sql.Append(",CurrentBudgetLaborGross money null")
      sql.Append(",CurrentBudgetExpenseNet money null")
      sql.Append(",CurrentBudgetExpenseGross money null")
      sql.Append(",CurrentBudgetContingency money null")
      sql.Append(",CurrentTotalBudget money null")
      sql.Append(",CurrentTotalBudgetCont money null")
      sql.Append(",CurrentTotalBudgetNoTax money null")
      sql.Append(",CurrentBudgetExpenseQuantity decimal(24,4)")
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
      ' Actual hours, labor and cost columns, each paired with a flag passed to the stored
      ' procedure further down.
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
      ' Each Remaining column has a P twin, and every P twin is decimal(24,4) even when the
      ' Remaining column is money.
      sql.Append(",HoursBilledRemaining decimal(24,4) null")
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
      ' The four BGB columns share one request flag, durationRate, which is sent as
      ' @BGBCustomization.
      sql.Append(",BGBPrevYearGross money null")
      sql.Append(",BGBCurrYearGross money null")
      sql.Append(",BGBPastWeekLaborGross money null")
      sql.Append(",BGBPastWeekExpenseGross money null")
      ' The six KeyPeople columns hold a "first last" name built from tUser, one for each of the
      ' project's six key-people keys.
      sql.Append(",KeyPeople1 varchar(200)")
      sql.Append(",KeyPeople2 varchar(200)")
      sql.Append(",KeyPeople3 varchar(200)")
      sql.Append(",KeyPeople4 varchar(200)")
      sql.Append(",KeyPeople5 varchar(200)")
      sql.Append(",KeyPeople6 varchar(200)")
      sql.Append(",BillingGroupCode varchar(50)")
      sql.Append(",AmountPaid money null")
      sql.Append(",VendorAmountPaid money null")
      sql.Append(",CampaignTotalBudget money null")
      sql.Append(",ProjectDescription nvarchar(max) null")
      sql.Append(",CampaignDescription nvarchar(max) null")

      ' These append after the fixed columns and before the closing parenthesis, so whatever they
      ' add becomes part of the column list of #tRpt.
      rptSvc.addTempTableCalcFields(sql)
      rptSvc.addTempTableCustomFields(sql)
      sql.Append(")")
      ' Runs the CREATE TABLE. A negative ReturnValue means the table may not exist, so the report
      ' stops before any insert is tried.
      d.ExecNonQuery(CommandType.Text, sql.ToString, True)
      If d.ReturnValue < 0 Then
        rptSvc.appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row", "", "")
        Return
      End If

      '***** select into temp table *****
      sqlSelect = New System.Text.StringBuilder
      ' FROM and WHERE are kept in separate builders, so a join can still be added to FROM after
      ' WHERE conditions have been appended. The parent client filter relies on this.
      sqlFrom = New System.Text.StringBuilder
      sqlWhere = New System.Text.StringBuilder
      sqlGroupBy = New System.Text.StringBuilder
      'what table is the data coming from?
      sqlSelect.Append("insert #tRpt (ProjectKey, General_CustomFieldKey, Campaign_CustomFieldKey")
      'field names here should match field names in tReportDefColumn
      sqlSelect.Append(" , ProjectBillingStatusKey, ClientKey, GLCompanyKey, OfficeKey, ProjectStatus, DetailedNotes, CompanyTypeName, ProjectTeamKey, ProjectTeamName, ProjectStartDate, ProjectDueDate, ProjectCloseDate")
      ' INSERT ... SELECT matches columns by position, not by name. Any column added here needs a
      ' select expression at the same position in the list below.
      sqlSelect.Append(" , RetainerName, RetainerAmount, RetainerStartDate, RetainerEndDate, CurrencyID, KeyPeople1, KeyPeople2, KeyPeople3, KeyPeople4, KeyPeople5, KeyPeople6, ProjectDescription, CampaignDescription)")

      'field names here would be actual field names from the tables, not aliases or names in the ReportDefColumn!
      sqlSelect.Append(" select p.ProjectKey, p.CustomFieldKey as General_CustomFieldKey, camp.CustomFieldKey as Campaign_CustomeFieldKey")
      ' t.TeamKey and t.TeamName fill ProjectTeamKey and ProjectTeamName by position. With no
      ' matching team, the left join leaves both null.
      sqlSelect.Append(" , p.ProjectBillingStatusKey, p.ClientKey, p.GLCompanyKey, p.OfficeKey, ps.ProjectStatus, p.DetailedNotes, ct.CompanyTypeName, t.TeamKey, t.TeamName")
      ' Rebuilding the date from month, day and year drops the time part, so 14:30 on a day
      ' becomes midnight of that day. The string is in month/day/year order, so the cast depends
      ' on a session date format that reads that order. A null source date makes the concatenation
      ' null, and the column stays null.
      sqlSelect.Append(" , Cast(Cast(Month(p.StartDate) as varchar) + '/' + Cast(Day(p.StartDate) as varchar) + '/' + Cast(Year(p.StartDate) as varchar) as smalldatetime)")
      ' CompleteDate fills ProjectDueDate by position.
      sqlSelect.Append(" , Cast(Cast(Month(p.CompleteDate) as varchar) + '/' + Cast(Day(p.CompleteDate) as varchar) + '/' + Cast(Year(p.CompleteDate) as varchar) as smalldatetime)")
      sqlSelect.Append(" , Cast(Cast(Month(p.ProjectCloseDate) as varchar) + '/' + Cast(Day(p.ProjectCloseDate) as varchar) + '/' + Cast(Year(p.ProjectCloseDate) as varchar) as smalldatetime)")
      ' Retainer title and per-period amount fill RetainerName and RetainerAmount. Both are null
      ' when the project has no retainer.
      sqlSelect.Append(" , rt.Title, rt.AmountPerPeriod ")
      sqlSelect.Append(" , Cast(Cast(Month(rt.StartDate) as varchar) + '/' + Cast(Day(rt.StartDate) as varchar) + '/' + Cast(Year(rt.StartDate) as varchar) as smalldatetime)")
      ' RetainerEndDate is taken from the retainer's LastBillingDate, trimmed to the date like the
      ' project dates above.
      sqlSelect.Append(" , Cast(Cast(Month(rt.LastBillingDate) as varchar) + '/' + Cast(Day(rt.LastBillingDate) as varchar) + '/' + Cast(Year(rt.LastBillingDate) as varchar) as smalldatetime)")
      sqlSelect.Append(" , p.CurrencyID")
      ' With the usual null concatenation setting, a missing user or a null first or last name
      ' makes the whole name null rather than a partial string.
      sqlSelect.Append(" , u1.FirstName + ' ' + u1.LastName as KeyPeople1")
      sqlSelect.Append(" , u2.FirstName + ' ' + u2.LastName as KeyPeople2")
      sqlSelect.Append(" , u3.FirstName + ' ' + u3.LastName as KeyPeople3")
      sqlSelect.Append(" , u4.FirstName + ' ' + u4.LastName as KeyPeople4")
      sqlSelect.Append(" , u5.FirstName + ' ' + u5.LastName as KeyPeople5")
      sqlSelect.Append(" , u6.FirstName + ' ' + u6.LastName as KeyPeople6")
      sqlSelect.Append(" , p.Description as ProjectDescription, camp.Description as CampaignDescription")

      ' The inner joins to status and client company drop any project that has no matching status
      ' or client row. All the joins after them are outer joins and keep the project.
      sqlFrom.Append(" from tProject p (nolock) inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey ")
      sqlFrom.Append(" inner join tCompany c (nolock) on p.ClientKey = c.CompanyKey ")
      sqlFrom.Append(" left outer join tCompanyType ct (nolock) on c.CompanyTypeKey = ct.CompanyTypeKey ")
      ' Retainer, team and the six user joins are left outer joins, so a project without them
      ' still gets a row with those columns null.
      sqlFrom.Append(" left outer join tRetainer rt (nolock) on p.RetainerKey = rt.RetainerKey ")
      sqlFrom.Append(" left outer join tTeam t (nolock) on p.TeamKey = t.TeamKey ")
      sqlFrom.Append(" left outer join tUser u1 (nolock) on p.KeyPeople1 = u1.UserKey ")
      sqlFrom.Append(" left outer join tUser u2 (nolock) on p.KeyPeople2 = u2.UserKey ")
      sqlFrom.Append(" left outer join tUser u3 (nolock) on p.KeyPeople3 = u3.UserKey ")
      sqlFrom.Append(" left outer join tUser u4 (nolock) on p.KeyPeople4 = u4.UserKey ")
      sqlFrom.Append(" left outer join tUser u5 (nolock) on p.KeyPeople5 = u5.UserKey ")
      sqlFrom.Append(" left outer join tUser u6 (nolock) on p.KeyPeople6 = u6.UserKey ")

      ' Filtering on camp.Active inside an inner join drops projects with no campaign or an
      ' inactive one. The left join instead keeps every project and leaves campaign columns null
      ' where no campaign matches.
      If activeCampaignsOnly = 1 Then
        sqlFrom.Append(" inner join tCampaign camp (nolock) on p.CampaignKey = camp.CampaignKey and camp.Active = 1 ")
      Else
        sqlFrom.Append(" left outer join tCampaign camp (nolock) on p.CampaignKey = camp.CampaignKey ")
      End If

      'This calls the user security view that restricts data access.
      sqlWhere.Append(" where " & rptSvc.restrictWhereClause)

      'customize the WHERE clause to selection criteria
      val = GLCompanyKey
      ' A non-negative GL company key filters by that company; key 0 selects projects with no
      ' company.
      If val > -1 Then
        sqlWhere.Append(" and isnull(p.GLCompanyKey, 0) = " & val)
        ' Only a positive key restricts by access rows and fetches the company name and logo.
        ' companyName stays empty otherwise, and the criteria text reads "Company is blank" for
        ' key 0.
        If val > 0 Then
          If restrictToGLCompanyVal = True Then
            sqlWhere.Append(" AND ISNULL(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")")
          End If
          ' The looked-up name feeds the criteria text further down, and the logo is handed to the
          ' report services for this company.
          Dim dr As DataRow = f.GetGLCompanyRow(GLCompanyKey)
          companyName = u.OverrideNull(dr("GLCompanyName"), "")
          rptSvc.glCompanyLogo = u.OverrideNull(dr("ReportLogo"), "")
        End If
      Else
        ' With no company chosen, company access is checked here. Because of isnull, projects
        ' with no company pass only if the user has an access row for key 0.
        If restrictToGLCompanyVal = True Then
          sqlWhere.Append(" AND ISNULL(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")")
        End If
      End If

      val = officeKey
      ' Same -1 / 0 / positive pattern as the GL company. For example officeKey 0 adds
      ' isnull(p.OfficeKey, 0) = 0 and shows "Office is blank".
      If val > -1 Then sqlWhere.Append(" and isnull(p.OfficeKey, 0) = " & val)

      val = projectTypeKey
      If val > -1 Then sqlWhere.Append(" and isnull(p.ProjectTypeKey, 0) = " & val)

      val = projectStatusKeys
      ' An empty string adds no status condition at all.
      If val.Length > 0 Then
        'basically translate all the '|' separated keys to ',' so that they work in the IN() below.
        val = Replace(projectStatusKeys, "|", ",")
        ' Everything except digits, commas and minus signs is stripped before the list goes into
        ' IN(). For example "1|3|7" becomes "1,3,7".
        val = System.Text.RegularExpressions.Regex.Replace(CStr(val), "[^0-9,-]", "")
        sqlWhere.Append(" and isnull(p.ProjectStatusKey, 0) in (" & val & ")")
      End If

      val = projectTeamKey
      If val > -1 Then sqlWhere.Append(" and isnull(p.TeamKey, 0) = " & val)

      val = projectBillingStatusKey
      If val > -1 Then sqlWhere.Append(" and isnull(p.ProjectBillingStatusKey, 0) = " & val)

      val = active
      ' p.Active is compared without isnull, so a project whose Active is null matches neither 0
      ' nor 1. The same holds for Closed just below.
      If val > -1 Then sqlWhere.Append(" and p.Active = " & val)

      val = closed
      If val > -1 Then sqlWhere.Append(" and p.Closed = " & val)

      'please note: parent may be done differently elsewhere by using Like '|' + parent + '|%' syntax in a Field.Values statement.
      val = parentClientKey
      If val > -1 Then
        ' Filtering by parent client adds an outer join, so clients with no parent company match
        ' the blank filter. The client filter still applies on top of it.
        sqlFrom.Append(" left outer join tCompany pc (nolock) on c.ParentCompanyKey = pc.CompanyKey")
        sqlWhere.Append(" and isnull(pc.CompanyKey, 0) = " & val)

        ' Both branches apply the same client filter. Inside this branch it is combined with the
        ' parent filter, so both must hold.
        val = clientKey
        If val > -1 Then sqlWhere.Append(" and isnull(c.CompanyKey, 0) = " & val)
      Else
        val = clientKey
        If val > -1 Then sqlWhere.Append(" and isnull(c.CompanyKey, 0) = " & val)
      End If

      val = campaignKey
      ' Campaign filtering works on p.CampaignKey no matter which campaign join was chosen above.
      If val > -1 Then sqlWhere.Append(" and isnull(p.CampaignKey, 0) = " & val)

      val = clientDivisionKey
      If val > -1 Then sqlWhere.Append(" and isnull(p.ClientDivisionKey, 0) = " & val)

      val = clientProductKey
      If val > -1 Then sqlWhere.Append(" and isnull(p.ClientProductKey, 0) = " & val)

      val = accountManagerKey
      ' p.AccountManager holds a user key, and is matched against the chosen account manager key.
      If val > -1 Then sqlWhere.Append(" and isnull(p.AccountManager, 0) = " & val)

      If multiCurrency = 1 Then
        ' Single quotes in the currency are doubled so the value stays inside the SQL literal. An
        ' empty currencyID matches projects whose currency is null or empty.
        sqlWhere.Append(" and isnull(p.CurrencyID, '') = '" & Replace(currencyID, "'", "''") & "' ")
      End If

      'end of where-clause customization

      'build the dynamic conditions field that displays on the report
      If startDate.Length > 0 Then sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Start Date = " & u.FormatDate(startDate, rptSvc.culture, 0))
      If endDate.Length > 0 Then sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "End Date = " & u.FormatDate(endDate, rptSvc.culture, 0))

      'Office
      Select Case officeKey
        ' -1 falls through both cases and adds nothing, which matches the absent WHERE condition.
        ' 0 prints "blank" and a positive key prints the looked-up name.
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Office is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Office = " & f.GetOfficeName(officeKey))
      End Select

      'GLCompany
      Select Case GLCompanyKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Company is blank")
        ' companyName is set only in the positive-key branch of the WHERE code above, so it is
        ' never read here while still empty.
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Company = " & companyName)
      End Select

      'ParentClientKey
      Select Case parentClientKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Parent Client is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Parent Client = " & f.GetCompanyName(parentClientKey))
      End Select

      'ProjectType
      Select Case projectTypeKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Project Type is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Project Type = " & f.GetProjectTypeName(projectTypeKey))
      End Select

      Select Case projectTeamKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Project Team is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Project Team = " & f.GetTeamName(projectTeamKey))
      End Select

      ' Only 0 and 1 produce text; -1 means the active flag was not filtered.
      Select Case active
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Active = No")
        Case 1 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Active = Yes")
      End Select

      Select Case closed
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Closed = No")
        Case 1 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Closed = Yes")
      End Select

      Select Case campaignKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Campaign is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Campaign = " & f.GetCampaignName(campaignKey))
      End Select

      ' Only the value 1 changes the join, so only 1 is described.
      Select Case activeCampaignsOnly
        Case 1 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Active Campaigns only")
      End Select

      'Division
      Select Case clientDivisionKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Division is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Division = " & f.GetClientDivisionName(clientDivisionKey))
      End Select

      'Account Manager
      Select Case accountManagerKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Account Manager is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Account Manager = " & f.GetUserName(accountManagerKey))
      End Select

      Select Case clientProductKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Product is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Product = " & f.GetClientProductName(clientProductKey))
      End Select
      'Client 
      Select Case clientKey
        Case 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Client is blank")
        Case Is > 0 : sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Client = " & f.GetCompanyName(clientKey))
      End Select

      ' The text appears only when a currency was chosen. The WHERE filter above applies whenever
      ' multiCurrency is 1, even for an empty currency.
      If multiCurrency = 1 And currencyID.Length > 0 Then sbCriteria.Append(IIf(sbCriteria.Length > 0, ", ", "") & "Currency = " & currencyID)

      ' Published once, after every filter has added its piece.
      rptSvc.dynamicConditions = sbCriteria.ToString

      '***** select into temp table *****
      d.CommandTimeOut = 300
      ' Parameters from earlier commands are cleared so the text insert runs without leftovers.
      d.RemoveParameters(False)
      ' The pieces are joined as select, from, where and group by, so the late parent-client join
      ' still lands in the FROM part. The group by builder is appended as it stands.
      d.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, True)
      ' On failure #tRpt may be partly filled or empty, and the stored procedure is not called.
      If d.ReturnValue < 0 Then
        rptSvc.appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row", "", "")
        Return
      End If

      ' The flag checks below read rptSvc.dbFields right after this call, so the call must come
      ' first.
      rptSvc.getDBFields()

      '***** specific to report, create string of columns for call to stored procedure from rptSvc.dbFields *****
      Dim budget As Integer = 1
      Dim hours As Integer
      Dim hoursBilled As Integer
      Dim hoursInvoiced As Integer
      Dim hoursWriteOff As Integer
      Dim laborNet As Integer
      Dim laborGross As Integer
      Dim laborBilled As Integer
      Dim laborInvoiced As Integer
      Dim laborUnbilled As Integer
      Dim laborWriteOff As Integer
      Dim openOrdersNet As Integer
      Dim outsideCostsNet As Integer
      Dim insideCostsNet As Integer
      Dim openOrdersGrossUninv As Integer
      Dim outsideCostsGrossUninv As Integer
      Dim insideCostsGrossUninv As Integer
      Dim outsideCostsGross As Integer
      Dim insideCostsGross As Integer
      Dim expenseWriteOff As Integer
      Dim expenseBilled As Integer
      Dim expenseInvoiced As Integer
      Dim advanceBilled As Integer
      Dim advanceBilledOpen As Integer
      Dim amountBilled As Integer
      Dim billDifference As Integer
      Dim campaignAdvanceBilled As Integer
      Dim transferInLabor As Integer
      Dim transferOutLabor As Integer
      Dim transferInExpense As Integer
      Dim transferOutExpense As Integer
      Dim durationRate As Integer
      Dim allocatedHours As Integer
      Dim futureAllocatedHours As Integer
      Dim allocatedGross As Integer
      Dim futureAllocatedGross As Integer
      Dim amountPaid As Integer
      Dim vendorAmountPaid As Integer
      Dim totalCostsNet As Integer
      Dim totalCostsGross As Integer
      Dim totalCostsGrossUnbilled As Integer
      Dim totalNet As Integer
      Dim totalGrossUnbilled As Integer
      Dim totalGross As Integer
      Dim totalGrossAfterWriteOff As Integer
      Dim totalCostsGrossAfterWriteOff As Integer
      Dim totalCostsGrossAfterWriteOffNoOrder As Integer

      ' Each check looks for a column name among the dbFields values. Several columns share one
      ' flag: HoursAfterWriteOff, for example, sets both hours and hoursWriteOff.
      If rptSvc.dbFields.ContainsValue("Hours") Then hours = 1
      If rptSvc.dbFields.ContainsValue("HoursBilled") Then hoursBilled = 1
      If rptSvc.dbFields.ContainsValue("HoursInvoiced") Then hoursInvoiced = 1
      If rptSvc.dbFields.ContainsValue("HoursWriteOff") Then hoursWriteOff = 1
      If rptSvc.dbFields.ContainsValue("HoursAfterWriteOff") Then hours = 1
      If rptSvc.dbFields.ContainsValue("HoursAfterWriteOff") Then hoursWriteOff = 1
      If rptSvc.dbFields.ContainsValue("LaborNet") Then laborNet = 1
      If rptSvc.dbFields.ContainsValue("LaborGross") Then laborGross = 1
      If rptSvc.dbFields.ContainsValue("LaborBilled") Then laborBilled = 1
      If rptSvc.dbFields.ContainsValue("LaborInvoiced") Then laborInvoiced = 1
      If rptSvc.dbFields.ContainsValue("LaborUnbilled") Then laborUnbilled = 1
      If rptSvc.dbFields.ContainsValue("LaborWriteOff") Then laborWriteOff = 1
      If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOff") Then laborGross = 1
      If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOff") Then laborWriteOff = 1
      If rptSvc.dbFields.ContainsValue("OpenOrdersNet") Then openOrdersNet = 1
      If rptSvc.dbFields.ContainsValue("OutsideCostsNet") Then outsideCostsNet = 1
      If rptSvc.dbFields.ContainsValue("InsideCostsNet") Then insideCostsNet = 1
      If rptSvc.dbFields.ContainsValue("OpenOrdersGrossUnbilled") Then openOrdersGrossUninv = 1
      If rptSvc.dbFields.ContainsValue("OutsideCostsGrossUnbilled") Then outsideCostsGrossUninv = 1
      If rptSvc.dbFields.ContainsValue("InsideCostsGrossUnbilled") Then insideCostsGrossUninv = 1
      If rptSvc.dbFields.ContainsValue("OutsideCostsGross") Then outsideCostsGross = 1
      If rptSvc.dbFields.ContainsValue("InsideCostsGross") Then insideCostsGross = 1
      If rptSvc.dbFields.ContainsValue("ExpenseWriteOff") Then expenseWriteOff = 1
      If rptSvc.dbFields.ContainsValue("ExpenseBilled") Then expenseBilled = 1
      If rptSvc.dbFields.ContainsValue("ExpenseInvoiced") Then expenseInvoiced = 1
      If rptSvc.dbFields.ContainsValue("AdvanceBilled") Then advanceBilled = 1
      If rptSvc.dbFields.ContainsValue("AdvanceBilledOpen") Then advanceBilledOpen = 1
      If rptSvc.dbFields.ContainsValue("AmountBilled") Then amountBilled = 1
      ' AmountBilledNoTax reuses the amountBilled flag; no flag of its own exists.
      If rptSvc.dbFields.ContainsValue("AmountBilledNoTax") Then amountBilled = 1
      If rptSvc.dbFields.ContainsValue("BilledDifference") Then billDifference = 1
      If rptSvc.dbFields.ContainsValue("CampaignAdvanceBilled") Then campaignAdvanceBilled = 1
      ' The Open variant of campaign advance billing reuses the campaignAdvanceBilled flag as
      ' well.
      If rptSvc.dbFields.ContainsValue("CampaignAdvanceBilledOpen") Then campaignAdvanceBilled = 1
      If rptSvc.dbFields.ContainsValue("TransferInLabor") Then transferInLabor = 1
      If rptSvc.dbFields.ContainsValue("TransferOutLabor") Then transferOutLabor = 1
      If rptSvc.dbFields.ContainsValue("TransferInExpense") Then transferInExpense = 1
      If rptSvc.dbFields.ContainsValue("TransferOutExpense") Then transferOutExpense = 1
      ' Any one of the four BGB columns turns on durationRate.
      If rptSvc.dbFields.ContainsValue("BGBPrevYearGross") Then durationRate = 1
      If rptSvc.dbFields.ContainsValue("BGBCurrYearGross") Then durationRate = 1
      If rptSvc.dbFields.ContainsValue("BGBPastWeekLaborGross") Then durationRate = 1
      If rptSvc.dbFields.ContainsValue("BGBPastWeekExpenseGross") Then durationRate = 1
      If rptSvc.dbFields.ContainsValue("AllocatedHours") Then allocatedHours = 1
      If rptSvc.dbFields.ContainsValue("FutureAllocatedHours") Then futureAllocatedHours = 1
      If rptSvc.dbFields.ContainsValue("AllocatedGross") Then allocatedGross = 1
      If rptSvc.dbFields.ContainsValue("FutureAllocatedGross") Then futureAllocatedGross = 1
      If rptSvc.dbFields.ContainsValue("AmountPaid") Then amountPaid = 1
      If rptSvc.dbFields.ContainsValue("VendorAmountPaid") Then vendorAmountPaid = 1

      If rptSvc.dbFields.ContainsValue("TotalCostsNet") Then totalCostsNet = 1
      If rptSvc.dbFields.ContainsValue("TotalCostsGross") Then totalCostsGross = 1
      If rptSvc.dbFields.ContainsValue("TotalCostsGrossUnbilled") Then totalCostsGrossUnbilled = 1
      If rptSvc.dbFields.ContainsValue("TotalNet") Then totalNet = 1
      If rptSvc.dbFields.ContainsValue("TotalGrossUnbilled") Then totalGrossUnbilled = 1
      If rptSvc.dbFields.ContainsValue("TotalGross") Then totalGross = 1
      If rptSvc.dbFields.ContainsValue("TotalGrossAfterWriteOff") Then totalGrossAfterWriteOff = 1
      If rptSvc.dbFields.ContainsValue("TotalCostsGrossAfterWriteOff") Then totalCostsGrossAfterWriteOff = 1
      If rptSvc.dbFields.ContainsValue("TotalCostsGrossAfterWriteOffNoOrder") Then totalCostsGrossAfterWriteOffNoOrder = 1

      ' REMAINING
      If rptSvc.dbFields.ContainsValue("HoursBilledRemaining") Then hours = 1
      If rptSvc.dbFields.ContainsValue("HoursBilledRemainingP") Then hours = 1
      If rptSvc.dbFields.ContainsValue("HoursBilledRemaining") Then hoursBilled = 1
      If rptSvc.dbFields.ContainsValue("HoursBilledRemainingP") Then hoursBilled = 1
      If rptSvc.dbFields.ContainsValue("HoursRemaining") Then hours = 1
      If rptSvc.dbFields.ContainsValue("HoursRemainingP") Then hours = 1
      If rptSvc.dbFields.ContainsValue("HoursAfterWriteOffRemaining") Then hours = 1
      If rptSvc.dbFields.ContainsValue("HoursAfterWriteOffRemainingP") Then hours = 1
      If rptSvc.dbFields.ContainsValue("HoursAfterWriteOffRemaining") Then hoursWriteOff = 1
      If rptSvc.dbFields.ContainsValue("HoursAfterWriteOffRemainingP") Then hoursWriteOff = 1

      If rptSvc.dbFields.ContainsValue("LaborNetRemaining") Then laborNet = 1
      If rptSvc.dbFields.ContainsValue("LaborNetRemainingP") Then laborNet = 1
      If rptSvc.dbFields.ContainsValue("LaborGrossRemaining") Then laborGross = 1
      If rptSvc.dbFields.ContainsValue("LaborGrossRemainingP") Then laborGross = 1
      If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOffRemaining") Then laborGross = 1
      If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOffRemainingP") Then laborGross = 1
      If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOffRemaining") Then laborWriteOff = 1
      If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOffRemainingP") Then laborWriteOff = 1

      ' The Costs...Remaining names map to the total cost flags rather than to flags of their own.
      If rptSvc.dbFields.ContainsValue("CostsNetRemaining") Then totalCostsNet = 1
      If rptSvc.dbFields.ContainsValue("CostsNetRemainingP") Then totalCostsNet = 1

      If rptSvc.dbFields.ContainsValue("CostsGrossRemaining") Then totalCostsGross = 1
      If rptSvc.dbFields.ContainsValue("CostsGrossRemainingP") Then totalCostsGross = 1
      If rptSvc.dbFields.ContainsValue("TotalCostsGrossUnbilledRemaining") Then totalCostsGrossUnbilled = 1
      If rptSvc.dbFields.ContainsValue("TotalCostsGrossUnbilledRemainingP") Then totalCostsGrossUnbilled = 1

      If rptSvc.dbFields.ContainsValue("GrossRemaining") Then totalGross = 1
      If rptSvc.dbFields.ContainsValue("GrossRemainingP") Then totalGross = 1

      If rptSvc.dbFields.ContainsValue("CostsGrossAfterWriteOffRemaining") Then totalCostsGrossAfterWriteOff = 1
      If rptSvc.dbFields.ContainsValue("CostsGrossAfterWriteOffRemainingP") Then totalCostsGrossAfterWriteOff = 1
      If rptSvc.dbFields.ContainsValue("CostsGrossAfterWriteOffNoOrderRemaining") Then totalCostsGrossAfterWriteOffNoOrder = 1
      If rptSvc.dbFields.ContainsValue("CostsGrossAfterWriteOffNoOrderRemainingP") Then totalCostsGrossAfterWriteOffNoOrder = 1

      ' ToBillRemaining and its P twin turn on three flags: totalGross, amountBilled and
      ' advanceBilledOpen.
      If rptSvc.dbFields.ContainsValue("ToBillRemaining") Then totalGross = 1
      If rptSvc.dbFields.ContainsValue("ToBillRemainingP") Then totalGross = 1
      If rptSvc.dbFields.ContainsValue("ToBillRemaining") Then amountBilled = 1
      If rptSvc.dbFields.ContainsValue("ToBillRemainingP") Then amountBilled = 1
      If rptSvc.dbFields.ContainsValue("ToBillRemaining") Then advanceBilledOpen = 1
      If rptSvc.dbFields.ContainsValue("ToBillRemainingP") Then advanceBilledOpen = 1

      'new logic for expanded columns.
      If totalCostsNet = 1 Then
        insideCostsNet = 1
        outsideCostsNet = 1
      End If
      'new logic for totalCostsGrossAfterWriteOffNoOrder
      If totalCostsGrossAfterWriteOffNoOrder <> Nothing Then
        totalCostsGross = 1
        expenseWriteOff = 1
      End If
      'new logic for TotalCostsNoOrderGthaw - groupTotal calc
      If totalCostsGrossAfterWriteOff <> Nothing Then
        totalCostsGross = 1
        expenseWriteOff = 1
        openOrdersGrossUninv = 1
      End If

      ' It runs after the two blocks above, so a total cost flag they set is still expanded into
      ' inside and outside gross.
      If totalCostsGross = 1 Then
        insideCostsGross = 1
        outsideCostsGross = 1
      End If
      If totalCostsGrossUnbilled = 1 Then
        insideCostsGrossUninv = 1
        outsideCostsGrossUninv = 1
      End If

      ' totalNet turns on every net component, including labor and open orders.
      If totalNet = 1 Then
        insideCostsNet = 1
        outsideCostsNet = 1
        laborNet = 1
        openOrdersNet = 1
      End If
      If totalGrossUnbilled = 1 Then
        insideCostsGrossUninv = 1
        outsideCostsGrossUninv = 1
        laborUnbilled = 1
        openOrdersGrossUninv = 1
      End If
      ' This sets totalGross, so it must stay above the totalGross expansion for the gross
      ' components to be requested.
      If totalGrossAfterWriteOff = 1 Then
        totalGross = 1
        laborWriteOff = 1
        expenseWriteOff = 1
      End If
      If totalGross = 1 Then
        insideCostsGross = 1
        outsideCostsGross = 1
        laborGross = 1
        openOrdersGrossUninv = 1
      End If

      ' Kept last so that outsideCostsNet set by the total blocks above also pulls in open orders.
      ' Example: only TotalCostsNet requested sets outsideCostsNet at the top, and this line then
      ' sets openOrdersNet. If this line ran first, openOrdersNet would stay 0.
      If outsideCostsNet = 1 Then openOrdersNet = 1
      ' Likewise, an outsideCostsGrossUninv set by totalCostsGrossUnbilled or totalGrossUnbilled
      ' also requests the unbilled open orders.
      If outsideCostsGrossUninv = 1 Then openOrdersGrossUninv = 1

      '***** end specific to report *****

      d.RemoveParameters(False)
      ' The report's company key goes first, then the two date strings as DateTime parameters.
      d.AddParameter("@CompanyKey", rptSvc.companyKey, 0, 0)
      d.AddParameter("@StartDate", SqlDbType.DateTime, 16, u.DBValue(startDate), 0, 0)
      d.AddParameter("@EndDate", SqlDbType.DateTime, 16, u.DBValue(endDate), 0, 0)

      ' One parameter per flag. Each parameter name must match a stored procedure parameter, and
      ' several differ from the local names, such as durationRate sent as @BGBCustomization.
      d.AddParameter("@Budget", budget, 0, 0)
      d.AddParameter("@Hours", hours, 0, 0)
      d.AddParameter("@HoursBilled", hoursBilled, 0, 0)
      d.AddParameter("@HoursInvoiced", hoursInvoiced, 0, 0)
      d.AddParameter("@HoursWriteOff", hoursWriteOff, 0, 0)
      d.AddParameter("@LaborNet", laborNet, 0, 0)
      d.AddParameter("@LaborGross", laborGross, 0, 0)
      d.AddParameter("@LaborBilled", laborBilled, 0, 0)
      d.AddParameter("@LaborInvoiced", laborInvoiced, 0, 0)
      d.AddParameter("@LaborUnbilled", laborUnbilled, 0, 0)
      d.AddParameter("@LaborWriteOff", laborWriteOff, 0, 0)
      d.AddParameter("@OpenOrdersNet", openOrdersNet, 0, 0)
      d.AddParameter("@OutsideCostsNet", outsideCostsNet, 0, 0)
      d.AddParameter("@InsideCostsNet", insideCostsNet, 0, 0)
      d.AddParameter("@OpenOrdersGrossUnbilled", openOrdersGrossUninv, 0, 0)
      d.AddParameter("@OutsideCostsGrossUnbilled", outsideCostsGrossUninv, 0, 0)
      d.AddParameter("@InsideCostsGrossUnbilled", insideCostsGrossUninv, 0, 0)
      d.AddParameter("@OutsideCostsGross", outsideCostsGross, 0, 0)
      d.AddParameter("@InsideCostsGross", insideCostsGross, 0, 0)
      d.AddParameter("@AdvanceBilled", advanceBilled, 0, 0)
      d.AddParameter("@AdvanceBilledOpen", advanceBilledOpen, 0, 0)
      d.AddParameter("@AmountBilled", amountBilled, 0, 0)
      d.AddParameter("@BilledDifference", billDifference, 0, 0)
      d.AddParameter("@ExpenseWriteOff", expenseWriteOff, 0, 0)
      d.AddParameter("@ExpenseBilled", expenseBilled, 0, 0)
      d.AddParameter("@ExpenseInvoiced", expenseInvoiced, 0, 0)
      d.AddParameter("@TransferInLabor", transferInLabor, 0, 0)
      d.AddParameter("@TransferOutLabor", transferOutLabor, 0, 0)
      d.AddParameter("@TransferInExpense", transferInExpense, 0, 0)
      d.AddParameter("@TransferOutExpense", transferOutExpense, 0, 0)
      d.AddParameter("@AllocatedHours", allocatedHours, 0, 0)
      d.AddParameter("@FutureAllocatedHours", futureAllocatedHours, 0, 0)
      d.AddParameter("@AllocatedGross", allocatedGross, 0, 0)
      d.AddParameter("@FutureAllocatedGross", futureAllocatedGross, 0, 0)
      d.AddParameter("@BGBCustomization", durationRate, 0, 0)
      d.AddParameter("@AmountPaid", amountPaid, 0, 0)
      d.AddParameter("@VendorAmountPaid", vendorAmountPaid, 0, 0)
      d.AddParameter("@CampaignAdvanceBilled", campaignAdvanceBilled, 0, 0)
      ' The stored procedure runs in the same session that created and filled #tRpt, so it can
      ' reach that table.
      d.ExecNonQuery("spRptProjectBudgetAnalysisMulti")
      If d.ReturnValue < 0 Then
        ' A value of -100 or lower is read as a row count with its sign flipped. For example -2500
        ' gives rowCount 2500, which is passed to tooManyRecordsMsg; an empty message adds no
        ' error. Values from -1 to -99 get the generic error text instead.
        If d.ReturnValue <= -100 Then
          Dim rowCount As Long = d.ReturnValue * -1
          Dim msg As String = rptSvc.tooManyRecordsMsg("project", "#tRpt", rowCount)
          If Len(msg) > 0 Then rptSvc.appendError(msg, "row", "", "")
        Else
          rptSvc.appendError("The report could not be run, error: " & CStr(d.ReturnValue), "row", "", "")
        End If
        Return
      End If

    End Sub

    ''' <summary>
    ''' Returns True only when the scalar from the preference query equals 1. The query treats a
    ''' null RestrictToGLCompany as 0, so a null setting gives False.
    ''' </summary>
    Private Function restrictToGLCompany(ByRef d As Global.GALTEVIO.Framework.DAL, ByVal userKey As Long) As Boolean
      'get the restrict GL Company from the user's preference or database company preference.
      Dim strSQL As String = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
      strSQL += " from tUser u (nolock) "
      ' The preference row comes from the user's owner company when OwnerCompanyKey is set, and
      ' from the user's own company otherwise.
      strSQL += " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
      strSQL += " Where u.UserKey = " & userKey
      d.RemoveParameters(False)
      ' The scalar is converted to Integer here, and the comparison below then works on that
      ' Integer.
      Dim returnVal As Integer = d.ExecScalar(CommandType.Text, strSQL)
      If returnVal = 1 Then
        Return True
      Else
        Return False
      End If
    End Function

  End Class

End Namespace
