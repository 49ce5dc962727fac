' Builds the project budget analysis report in three SQL steps on one connection that is kept
' open. It creates the #tRpt temp table, inserts one row for each project that passes the chosen
' filters, and then calls spRptProjectBudgetAnalysisMulti to fill in the figures. run reads the
' filters from rptSvc.rptOptions and turns the filters that are set into WHERE conditions and
' readable condition text. It also works out which figure groups the chosen fields need, following
' each total and remaining field down to its parts. restrictToGLCompany is called once near the
' start of run and decides whether the user's GL company access list limits the projects when no
' single company is chosen. Errors from any step go to rptSvc.appendError, and a failed step skips
' the steps after it.
#Region " Namespaces "

#End Region


Namespace WJAPP.Modules.Reports.DynamicReports
''' <summary>
''' Dynamic report that loads the chosen projects into #tRpt, then has
''' spRptProjectBudgetAnalysisMulti fill in only the budget and actual figure groups the chosen
''' fields need.
''' </summary>
Public Class ProjectBudgetAnalysis
    Inherits GALTEVIO.Reports.Framework.DynamicReportBase

#Region "Report"

    ''' <summary>
    ''' Runs in three steps: create #tRpt, insert the filtered projects, then run the procedure. A
    ''' negative result at any step adds an error and stops the steps after it.
    ''' </summary>
    Public Overrides Sub run(ByRef rptSvc As GALTEVIO.Reports.Framework.Services, ByRef d As GALTEVIO.Framework.DAL)
        ' sql holds only the create table statement. The four fragment builders below are created
        ' only after the table exists, and the insert is sent as their concatenation.
        Dim sql As System.Text.StringBuilder
        Dim sqlSelect As System.Text.StringBuilder
        Dim sqlFrom As System.Text.StringBuilder
        Dim sqlWhere As System.Text.StringBuilder
        Dim sqlGroupBy As System.Text.StringBuilder
        ' Used only when the procedure returns -100 or lower, to turn the negative result into a
        ' row count and a message.
        Dim rowCount As Long
        Dim errMsg As String
        ' Collects the readable filter list for rptSvc.dynamicConditions. Every append adds ", "
        ' only when the text is already non-empty, so the first entry has no leading separator.
        Dim conditions As New System.Text.StringBuilder
        ' Used only for lookups: the GL company row, which gives the name and report logo, and the
        ' office, company, project type, team, campaign, division, product and user names printed
        ' in the condition text.
        Dim f As New GALTEVIO.Framework.Functions
        ' Both dates stay strings in this method. An empty string means no date: it prints no
        ' condition text, and it is what u.DBValue receives for the procedure's date parameters.
        Dim startDate As String = u.OverrideBlank(rptSvc.rptOptions("startDate"))
        Dim endDate As String = u.OverrideBlank(rptSvc.rptOptions("endDate"))
        ' Only the value 0 is tested, and it blanks both dates below. Any other value leaves the
        ' dates as given.
        Dim dateRangeValue As Short = u.OverrideBlank(rptSvc.rptOptions("dateRangeValue"), 0, "")
        ' For these key options, -1 leaves the filter off, 0 matches projects where the column is
        ' null or 0 (through isnull), and a positive value matches that key. The same -1, 0 and
        ' positive cases drive the condition text further down.
        Dim GLCompanyKey As Long = u.OverrideBlank(rptSvc.rptOptions("GLCompanyKey"), -1, "")
        Dim officeKey As Long = u.OverrideBlank(rptSvc.rptOptions("officeKey"), -1, "")
        Dim parentClientKey As Long = u.OverrideBlank(rptSvc.rptOptions("parentClientKey"), -1, "")
        Dim projectTypeKey As Long = u.OverrideBlank(rptSvc.rptOptions("projectTypeKey"), -1, "")
        ' A non-empty value turns on the status filter, and the empty string leaves it off. The
        ' string may hold several keys, which are parsed further down.
        Dim projectStatusKeys As String = u.OverrideBlank(rptSvc.rptOptions("projectStatusKeys"), "")
        Dim projectTeamKey As Long = u.OverrideBlank(rptSvc.rptOptions("projectTeamKey"), -1, "")
        Dim clientKey As Long = u.OverrideBlank(rptSvc.rptOptions("clientKey"), -1, "")
        Dim campaignKey As Long = u.OverrideBlank(rptSvc.rptOptions("campaignKey"), -1, "")
        ' Only a value of 1 counts. Any other value keeps projects whatever their campaign status.
        Dim activeCampaignsOnly As Integer = u.OverrideBlank(rptSvc.rptOptions("activeCampaignsOnly"), 0, "")
        Dim clientDivisionKey As Long = u.OverrideBlank(rptSvc.rptOptions("clientDivisionKey"), -1, "")
        Dim clientProductKey As Long = u.OverrideBlank(rptSvc.rptOptions("clientProductKey"), -1, "")
        Dim accountManagerKey As Long = u.OverrideBlank(rptSvc.rptOptions("accountManagerKey"), -1, "")
        Dim projectBillingStatusKey As Long = u.OverrideBlank(rptSvc.rptOptions("projectBillingStatusKey"), -1, "")
        Dim active As Long = u.OverrideBlank(rptSvc.rptOptions("active"), -1, "")
        Dim closed As Long = u.OverrideBlank(rptSvc.rptOptions("closed"), -1, "")
        ' Used for the preference lookup and in the GL company access subquery. Because it is a
        ' Long, it reaches the SQL text as plain digits.
        Dim userKey As Long = u.OverrideBlank(rptSvc.rptOptions("userKey"), 0, "")
        ' Read on every run, but used only when multiCurrency is 1.
        Dim currencyID As String = u.OverrideBlank(rptSvc.rptOptions("currencyID"), "")
        ' Only a value of 1 turns on the currency filter and the currency condition.
        Dim multiCurrency As Long = u.OverrideBlank(rptSvc.rptOptions("multiCurrency"), 0, "")
        ' This is looked up on every run, but it only matters when no GL company is chosen.
        Dim restrictToGLCo As Boolean = restrictToGLCompany(d, userKey)
        ' Set only when a positive GLCompanyKey is chosen, from the company row's GLCompanyName.
        ' It supplies the "Company = " condition text, so no second lookup is needed there.
        Dim glCoName As String = ""

        ' Group flags. Like all Visual Basic numeric locals they start at 0, and the code below
        ' sets them to 1. The iTotal flags are never passed to the procedure. They only switch on
        ' the part flags that each total is built from, in the expansion blocks near the end.
        Dim iBudget As Integer
        Dim iHours As Integer
        Dim iHoursBilled As Integer
        Dim iHoursInvoiced As Integer
        Dim iHoursWriteOff As Integer
        Dim iHoursAfterWriteOff As Integer
        Dim iLaborNet As Integer
        Dim iLaborGross As Integer
        Dim iLaborBilled As Integer
        Dim iLaborInvoiced As Integer
        Dim iLaborUnbilled As Integer
        Dim iLaborWriteOff As Integer
        Dim iLaborGrossAfterWriteOff As Integer
        Dim iOpenOrdersNet As Integer
        Dim iOutsideCostsNet As Integer
        Dim iInsideCostsNet As Integer
        Dim iOpenOrdersGrossUnbilled As Integer
        Dim iOutsideCostsGrossUnbilled As Integer
        Dim iInsideCostsGrossUnbilled As Integer
        Dim iOutsideCostsGross As Integer
        Dim iInsideCostsGross As Integer
        Dim iExpenseWriteOff As Integer
        Dim iExpenseBilled As Integer
        Dim iExpenseInvoiced As Integer
        Dim iAdvanceBilled As Integer
        Dim iAdvanceBilledOpen As Integer
        Dim iAmountBilled As Integer
        Dim iBilledDifference As Integer
        Dim iCampaignAdvanceBilled As Integer
        Dim iTransferInLabor As Integer
        Dim iTransferOutLabor As Integer
        Dim iTransferInExpense As Integer
        Dim iTransferOutExpense As Integer
        Dim iLORROLIXCustomization As Integer
        Dim iAllocatedHours As Integer
        Dim iFutureAllocatedHours As Integer
        Dim iAllocatedGross As Integer
        Dim iFutureAllocatedGross As Integer
        Dim iAmountPaid As Integer
        Dim iVendorAmountPaid As Integer
        Dim iTotalCostsNet As Integer
        Dim iTotalCostsGross As Integer
        Dim iTotalCostsGrossUnbilled As Integer
        Dim iTotalNet As Integer
        Dim iTotalGrossUnbilled As Integer
        Dim iTotalGross As Integer
        Dim iTotalGrossAfterWriteOff As Integer
        Dim iTotalCostsGrossAfterWriteOff As Integer
        Dim iTotalCostsGrossAfterWriteOffNoOrder As Integer

        ' A date range value of 0 clears both dates. No date conditions are then printed, and the
        ' procedure gets blank @StartDate and @EndDate.
        If dateRangeValue = 0 Then
            startDate = ""
            endDate = ""
        End If

        ' Every name in this list is a #tRpt column created below.
        rptSvc.userFields = New String() {"ProjectKey", _
                                     "ProjectName", _
                                     "ClientProjectNumber", _
                                     "NonBillable", _
                                     "ProjectStartDate", _
                                     "ProjectDueDate", _
                                     "ProjectCloseDate", _
                                     "TaskKey", _
                                     "Entity", _
                                     "EntityKey"}

        ' The group-by list also carries ProjectNumber and the retainer dates, which the field
        ' list above does not have.
        rptSvc.userGroupBy = New String() {"ProjectKey", _
                                     "ProjectName", _
                                     "ProjectNumber", _
                                     "ClientProjectNumber", _
                                     "NonBillable", _
                                     "ProjectStartDate", _
                                     "ProjectDueDate", _
                                     "ProjectCloseDate", _
                                     "TaskKey", _
                                     "Entity", _
                                     "EntityKey", _
                                     "RetainerStartDate", _
                                     "RetainerEndDate"}

        ' The value "General" matches the prefix of the General_CustomFieldKey column, which the
        ' insert fills from the project's CustomFieldKey.
        rptSvc.dfltCFEntity = "General"

        d.RemoveParameters(False)
        ' The #tRpt temp table lives only as long as this connection's session, so the connection
        ' must stay open across the create, the insert and the procedure call below. If it closed
        ' in between, the table would be dropped and the later steps could not see it.
        d.AutoCloseConnection = False

        sql = New System.Text.StringBuilder
        ' The numeric and text columns beyond those in the insert below stay null from this code.
        ' Their names must match the columns and fields the report reads back.
        sql.Append("create table #tRpt (")
        sql.Append("ProjectKey int null")
        sql.Append(",General_CustomFieldKey int null")
        sql.Append(",Campaign_CustomFieldKey int null")
        sql.Append(", TaskKey int null")
        sql.Append(", Entity VARCHAR(20) null")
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
        sql.Append(",ProjectStatusNotes varchar(100) null")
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
        sql.Append(",CurrentBudgetHours Decimal(24,4) null")
        sql.Append(",CurrentBudgetLaborNet money null")
        sql.Append(",CurrentBudgetLaborGross money null")
        sql.Append(",CurrentBudgetExpenseNet money null")
        sql.Append(",CurrentBudgetExpenseGross money null")
        sql.Append(",CurrentBudgetContingency money null")
        sql.Append(",CurrentTotalBudget money null")
        sql.Append(",CurrentTotalBudgetCont money null")
        sql.Append(",CurrentTotalBudgetNoTax money null")
        sql.Append(",CurrentBudgetExpenseQuantity decimal(24,4)")
        sql.Append(",COBudgetHours Decimal(24,4) null")
        sql.Append(",COBudgetLaborNet money null")
        sql.Append(",COBudgetLaborGross money null")
        sql.Append(",COBudgetExpenseNet money null")
        sql.Append(",COBudgetExpenseGross money null")
        sql.Append(",COBudgetContingency money null")
        sql.Append(",COTotalBudget money null")
        sql.Append(",COTotalBudgetCont money null")
        sql.Append(",OriginalBudgetHours Decimal(24,4) null")
        sql.Append(",OriginalBudgetLaborNet money null")
        sql.Append(",OriginalBudgetLaborGross money null")
        sql.Append(",OriginalBudgetExpenseNet money null")
        sql.Append(",OriginalBudgetExpenseGross money null")
        sql.Append(",OriginalBudgetContingency money null")
        sql.Append(",OriginalTotalBudget money null")
        sql.Append(",OriginalTotalBudgetCont money null")
        sql.Append(",Hours Decimal(24,4) null")
        sql.Append(",HoursBilled Decimal(24,4) null")
        sql.Append(",HoursInvoiced Decimal(24,4) null")
        sql.Append(",HoursWriteOff Decimal(24,4) null")
        sql.Append(",HoursAfterWriteOff Decimal(24,4) null")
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
        sql.Append(",HoursBilledRemaining Decimal(24,4) null")
        sql.Append(",HoursBilledRemainingP Decimal(24,4) null")
        sql.Append(",HoursRemaining Decimal(24,4) null")
        sql.Append(",HoursRemainingP Decimal(24,4) null")
        sql.Append(",HoursAfterWriteOffRemaining Decimal(24,4) null")
        sql.Append(",HoursAfterWriteOffRemainingP Decimal(24,4) null")
        sql.Append(",LaborNetRemaining money null")
        sql.Append(",LaborNetRemainingP Decimal(24,4) null")
        sql.Append(",LaborGrossRemaining money null")
        sql.Append(",LaborGrossRemainingP Decimal(24,4) null")
        sql.Append(",LaborGrossAfterWriteOffRemaining money null")
        sql.Append(",LaborGrossAfterWriteOffRemainingP Decimal(24,4) null")
        sql.Append(",CostsGrossAfterWriteOffRemaining money null")
        sql.Append(",CostsGrossAfterWriteOffRemainingP Decimal(24,4) null")
        sql.Append(",CostsGrossAfterWriteOffNoOrderRemaining  money null")
        sql.Append(",CostsGrossAfterWriteOffNoOrderRemainingP Decimal(24,4) null")
        sql.Append(",CostsNetRemaining money null")
        sql.Append(",CostsNetRemainingP Decimal(24,4) null")
        sql.Append(",CostsGrossRemaining money null")
        sql.Append(",CostsGrossRemainingP Decimal(24,4) null")
        sql.Append(",ToBillRemaining money null")
        sql.Append(",ToBillRemainingP Decimal(24,4) null")
        sql.Append(",GrossRemaining money null")
        sql.Append(",GrossRemainingP Decimal(24,4) null")
        sql.Append(",BilledDifference money null")
        sql.Append(",ProjectStatus nvarchar(200) null")
        sql.Append(",DetailedNotes varchar(4000) null")
        sql.Append(",TransferInLabor money null")
        sql.Append(",TransferOutLabor money null")
        sql.Append(",TransferInExpense money null")
        sql.Append(",TransferOutExpense money null")
        sql.Append(",AllocatedHours Decimal(24,4) null")
        sql.Append(",FutureAllocatedHours Decimal(24,4) null")
        sql.Append(",AllocatedGross money null")
        sql.Append(",FutureAllocatedGross money null")
        sql.Append(",LORROLIXPrevYearGross money null")
        sql.Append(",LORROLIXCurrYearGross money null")
        sql.Append(",LORROLIXPastWeekLaborGross money null")
        sql.Append(",LORROLIXPastWeekExpenseGross money null")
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
        sql.Append(",Company_CustomFieldKey int null")
        ' Calculated and custom field columns are added inside the column list, so they must come
        ' before the closing parenthesis appended next.
        rptSvc.addTempTableCalcFields(sql)
        rptSvc.addTempTableCustomFields(sql)
        sql.Append(")")

        d.ExecNonQuery(CommandType.Text, sql.ToString, True)

        ' A negative return means the temp table was not created, so nothing else runs.
        If d.ReturnValue < 0 Then
            rptSvc.appendError("The report could Not be run, Error: " & d.ReturnValue, "row", "", "")
        Else

            sqlSelect = New System.Text.StringBuilder
            sqlFrom = New System.Text.StringBuilder
            sqlWhere = New System.Text.StringBuilder
            sqlGroupBy = New System.Text.StringBuilder

            ' The insert column list and the select list are matched by position, 28 columns each.
            ' Adding or moving a column means changing both lists in the same order.
            sqlSelect.Append("insert #tRpt (ProjectKey, General_CustomFieldKey, Campaign_CustomFieldKey, ProjectBillingStatusKey, ClientKey, GLCompanyKey, OfficeKey, ProjectStatus, DetailedNotes, CompanyTypeName, ProjectTeamKey, ProjectTeamName, ProjectStartDate, ProjectDueDate, ProjectCloseDate")
            sqlSelect.Append(" , RetainerName, RetainerAmount, RetainerStartDate, RetainerEndDate, CurrencyID, KeyPeople1, KeyPeople2, KeyPeople3, KeyPeople4, KeyPeople5, KeyPeople6, ProjectDescription, CampaignDescription)")
            ' The select fills the columns in insert order. p.CustomFieldKey goes to
            ' General_CustomFieldKey, camp.CustomFieldKey goes to Campaign_CustomFieldKey, and
            ' t.TeamKey and t.TeamName go to the ProjectTeam columns. Team values are null when no
            ' team row matches. Campaign values are null in the same way, unless the
            ' active-campaigns inner join is used.
            sqlSelect.Append(" select p.ProjectKey, p.CustomFieldKey, camp.CustomFieldKey, p.ProjectBillingStatusKey, p.ClientKey, p.GLCompanyKey, p.OfficeKey, ps.ProjectStatus, p.DetailedNotes, ct.CompanyTypeName, t.TeamKey, t.TeamName")
            ' The month/day/year string cast back to smalldatetime drops the time of day, so 3/14
            ' at 15:30 becomes 3/14 at midnight. The cast reads the string correctly only under a
            ' month-first date format. A null date stays null, because concatenating with null
            ' gives null.
            sqlSelect.Append(" , Cast(Cast(Month(p.StartDate) as varchar) + '/' + Cast(Day(p.StartDate) as varchar) + '/' + Cast(Year(p.StartDate) as varchar) as smalldatetime)")
            ' The project's CompleteDate fills ProjectDueDate, because that is the column at this
            ' position of the insert list.
            sqlSelect.Append(" , Cast(Cast(Month(p.CompleteDate) as varchar) + '/' + Cast(Day(p.CompleteDate) as varchar) + '/' + Cast(Year(p.CompleteDate) as varchar) as smalldatetime)")
            sqlSelect.Append(" , Cast(Cast(Month(p.ProjectCloseDate) as varchar) + '/' + Cast(Day(p.ProjectCloseDate) as varchar) + '/' + Cast(Year(p.ProjectCloseDate) as varchar) as smalldatetime)")
            ' Title and AmountPerPeriod fill RetainerName and RetainerAmount. Both are null for a
            ' project with no retainer, because of the left join.
            sqlSelect.Append(" , rt.Title, rt.AmountPerPeriod ")
            sqlSelect.Append(" , Cast(Cast(Month(rt.StartDate) as varchar) + '/' + Cast(Day(rt.StartDate) as varchar) + '/' + Cast(Year(rt.StartDate) as varchar) as smalldatetime)")
            ' The retainer's LastBillingDate fills RetainerEndDate and gets the same time-dropping
            ' cast as the dates above.
            sqlSelect.Append(" , Cast(Cast(Month(rt.LastBillingDate) as varchar) + '/' + Cast(Day(rt.LastBillingDate) as varchar) + '/' + Cast(Year(rt.LastBillingDate) as varchar) as smalldatetime)")
            ' Copied for every project, whether or not the currency filter is on.
            sqlSelect.Append(" , p.CurrencyID")
            ' If either name part is null, the whole KeyPeople value is null.
            sqlSelect.Append(" , u1.FirstName + ' ' + u1.LastName as KeyPeople1")
            sqlSelect.Append(" , u2.FirstName + ' ' + u2.LastName as KeyPeople2")
            sqlSelect.Append(" , u3.FirstName + ' ' + u3.LastName as KeyPeople3")
            sqlSelect.Append(" , u4.FirstName + ' ' + u4.LastName as KeyPeople4")
            sqlSelect.Append(" , u5.FirstName + ' ' + u5.LastName as KeyPeople5")
            sqlSelect.Append(" , u6.FirstName + ' ' + u6.LastName as KeyPeople6")
            ' The aliases here do not steer the insert, only position does, so these two values
            ' land in the last two insert columns.
            sqlSelect.Append(" , p.Description as ProjectDescription, camp.Description as CampaignDescription")

            ' The inner joins on status and company keep only projects whose status and client
            ' rows exist.
            sqlFrom.Append(" from tProject p (nolock) inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey ")
            ' The alias c is used by the company type join, by the parent company join that may be
            ' added later, and by the client filter.
            sqlFrom.Append(" inner join tCompany c (nolock) on p.ClientKey = c.CompanyKey ")
            sqlFrom.Append(" left outer join tCompanyType ct (nolock) on c.CompanyTypeKey = ct.CompanyTypeKey ")
            ' Every table in this statement is read with the nolock hint. That hint reads without
            ' taking shared locks, so rows from transactions not yet committed can be included.
            sqlFrom.Append(" left outer join tRetainer rt (nolock) on p.RetainerKey = rt.RetainerKey ")
            sqlFrom.Append(" left outer join tTeam t (nolock) on p.TeamKey = t.TeamKey ")
            ' One tUser alias for each KeyPeople slot. A slot with no matching user leaves its
            ' name null, and because these are left joins, they never drop the project.
            sqlFrom.Append(" left outer join tUser u1 (nolock) on p.KeyPeople1 = u1.UserKey ")
            sqlFrom.Append(" left outer join tUser u2 (nolock) on p.KeyPeople2 = u2.UserKey ")
            sqlFrom.Append(" left outer join tUser u3 (nolock) on p.KeyPeople3 = u3.UserKey ")
            sqlFrom.Append(" left outer join tUser u4 (nolock) on p.KeyPeople4 = u4.UserKey ")
            sqlFrom.Append(" left outer join tUser u5 (nolock) on p.KeyPeople5 = u5.UserKey ")
            sqlFrom.Append(" left outer join tUser u6 (nolock) on p.KeyPeople6 = u6.UserKey ")

            ' With the inner join, projects with no campaign at all are dropped along with those
            ' on inactive campaigns. Without the option, the left join keeps them with null
            ' campaign columns.
            If activeCampaignsOnly = 1 Then
                sqlFrom.Append(" inner join tCampaign camp (nolock) on p.CampaignKey = camp.CampaignKey and camp.Active = 1 ")
            Else
                sqlFrom.Append(" left outer join tCampaign camp (nolock) on p.CampaignKey = camp.CampaignKey ")
            End If


            ' The restrict clause opens the WHERE. Every filter after it begins with " and", so it
            ' must stay first.
            sqlWhere.Append(" where " & rptSvc.restrictWhereClause)
            If GLCompanyKey > -1 Then
                sqlWhere.Append(" and isnull(p.GLCompanyKey, 0) = " & GLCompanyKey)
                ' Key 0 selects projects with no GL company, and it skips this lookup. glCoName
                ' then stays empty, and rptSvc.glCompanyLogo is not set here.
                If GLCompanyKey > 0 Then
                    Dim glCompRow As DataRow = f.GetGLCompanyRow(GLCompanyKey)
                    glCoName = u.OverrideNull(glCompRow("GLCompanyName"), "")
                    rptSvc.glCompanyLogo = u.OverrideNull(glCompRow("ReportLogo"), "")
                End If
            Else
                ' The user's company access list is applied only when no single company was
                ' chosen.
                If restrictToGLCo Then
                    ' Because the project side is wrapped in ISNULL, a project with no GL company
                    ' passes only if the user has an access row whose GLCompanyKey is 0.
                    sqlWhere.Append(" AND ISNULL(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")")
                End If
            End If

            If officeKey > -1 Then
                sqlWhere.Append(" and isnull(p.OfficeKey, 0) = " & officeKey)
            End If

            If projectTypeKey > -1 Then
                sqlWhere.Append(" and isnull(p.ProjectTypeKey, 0) = " & projectTypeKey)
            End If

            ' Keys may be separated by | or a comma. Pieces that do not parse as a whole number
            ' are dropped, so "1|3, x|7" becomes "1,3,7".
            If projectStatusKeys.Length > 0 Then
                Dim pStatus As String = Replace(projectStatusKeys, "|", ",")
                Dim statusList As New List(Of String)
                For Each statusKey As String In Split(pStatus, ",")
                    Dim statusValue As Long
                    ' Parsing each piece and writing it back normalises the key. " 12 " becomes
                    ' "12" and "007" becomes "7", so the list holds only what Long.ToString
                    ' produces.
                    If Long.TryParse(Trim(statusKey), statusValue) Then statusList.Add(statusValue.ToString())
                Next
                sqlWhere.Append(" and isnull(p.ProjectStatusKey, 0) in (" & String.Join(",", statusList) & ")")
            End If


            If projectTeamKey > -1 Then
                sqlWhere.Append(" and isnull(p.TeamKey, 0) = " & projectTeamKey)
            End If

            If projectBillingStatusKey > -1 Then
                sqlWhere.Append(" and isnull(p.ProjectBillingStatusKey, 0) = " & projectBillingStatusKey)
            End If

            ' Unlike the key filters, Active and Closed are compared without isnull. A project
            ' whose value is null therefore matches neither 0 nor 1.
            If active > -1 Then
                sqlWhere.Append(" and p.Active = " & active)
            End If

            If closed > -1 Then
                sqlWhere.Append(" and p.Closed = " & closed)
            End If

            ' The parent company join is added only when this filter is set. Unfiltered runs
            ' therefore keep clients that have no parent company. It goes into sqlFrom after the
            ' campaign join, and SQL Server accepts that because the joins come before the WHERE.
            If parentClientKey > -1 Then
                sqlFrom.Append(" left outer join tCompany pc (nolock) on c.ParentCompanyKey = pc.CompanyKey")
                ' With the left join, a client with no parent company gives a null pc.CompanyKey,
                ' and isnull turns that into 0. So parent key 0 picks clients without a parent.
                sqlWhere.Append(" and isnull(pc.CompanyKey, 0) = " & parentClientKey)
                ' The client condition is the same in both branches, so the client filter works
                ' alone or together with the parent filter.
                If clientKey > -1 Then
                    sqlWhere.Append(" and isnull(c.CompanyKey, 0) = " & clientKey)
                End If
            Else
                If clientKey > -1 Then
                    sqlWhere.Append(" and isnull(c.CompanyKey, 0) = " & clientKey)
                End If
            End If

            ' With the active-campaigns inner join, projects whose CampaignKey is null are already
            ' dropped. Key 0 can then keep only projects whose CampaignKey is 0 and that have a
            ' matching active campaign row.
            If campaignKey > -1 Then
                sqlWhere.Append(" and isnull(p.CampaignKey, 0) = " & campaignKey)
            End If


            If clientDivisionKey > -1 Then
                sqlWhere.Append(" and isnull(p.ClientDivisionKey, 0) = " & clientDivisionKey)
            End If

            If clientProductKey > -1 Then
                sqlWhere.Append(" and isnull(p.ClientProductKey, 0) = " & clientProductKey)
            End If

            If accountManagerKey > -1 Then
                ' The project's AccountManager column is compared with a user key. GetUserName
                ' later receives the same key for the condition text.
                sqlWhere.Append(" and isnull(p.AccountManager, 0) = " & accountManagerKey)
            End If

            ' currencyID
            If multiCurrency = 1 Then
                ' The currency filter applies only in multi-currency mode. Single quotes are
                ' doubled so the value stays one string literal. A blank currency matches projects
                ' whose CurrencyID is null or empty.
                sqlWhere.Append(" and isnull(p.CurrencyID, '') = '" & Replace(currencyID, "'", "''") & "' ")
            End If

            ' Dynamic Report Conditions
            If startDate.Length > 0 Then _
                conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Start Date = " & u.FormatDate(startDate, rptSvc.culture, 0))

            ' The insert has no date condition. The dates reach only this text and the procedure's
            ' parameters.
            If endDate.Length > 0 Then _
                conditions.Append(IIf(conditions.Length > 0, ", ", "") & "End Date = " & u.FormatDate(endDate, rptSvc.culture, 0))

            ' The condition text follows this fixed order, not the order in which options were
            ' chosen. For example, officeKey 0 and clientKey 12, with every other key at -1, give
            ' "Office is blank, Client = " followed by the name GetCompanyName returns for 12.
            Select Case officeKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Office is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Office = " & f.GetOfficeName(officeKey))
            End Select

            Select Case GLCompanyKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Company is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Company = " & glCoName)
            End Select

            ' GetCompanyName serves both the parent client and the client, because both keys are
            ' matched against tCompany.
            Select Case parentClientKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Parent Client is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Parent Client = " & f.GetCompanyName(parentClientKey))
            End Select

            Select Case projectTypeKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Project Type is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Project Type = " & f.GetProjectTypeName(projectTypeKey))
            End Select


            Select Case projectTeamKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Project Team is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Project Team = " & f.GetTeamName(projectTeamKey))
            End Select

            ' Only 0 and 1 add text here. -1 adds none, which matches the case where the filter is
            ' off.
            Select Case active
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Active = No")
                Case 1 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Active = Yes")
            End Select

            Select Case closed
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Closed = No")
                Case 1 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Closed = Yes")
            End Select

            Select Case campaignKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Campaign is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Campaign = " & f.GetCampaignName(campaignKey))
            End Select

            If activeCampaignsOnly = 1 Then _
                conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Active Campaigns only")

            Select Case clientDivisionKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Division is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Division = " & f.GetClientDivisionName(clientDivisionKey))
            End Select

            Select Case accountManagerKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Account Manager is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Account Manager = " & f.GetUserName(accountManagerKey))
            End Select

            Select Case clientProductKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Product is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Product = " & f.GetClientProductName(clientProductKey))
            End Select

            Select Case clientKey
                Case 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Client is blank")
                Case Is > 0 : conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Client = " & f.GetCompanyName(clientKey))
            End Select

            ' In multi-currency mode a blank currency still filters through the isnull condition
            ' above, but it adds no text here.
            If multiCurrency = 1 And currencyID.Length > 0 Then
                conditions.Append(IIf(conditions.Length > 0, ", ", "") & "Currency = " & currencyID)
            End If

            ' Stored before the insert runs, so it is set even when the insert or the procedure
            ' fails later.
            rptSvc.dynamicConditions = conditions.ToString()

            ' Set before the insert. Nothing in this method resets it, so the procedure call also
            ' runs under it.
            d.CommandTimeOut = 300
            ' The insert carries its values in the SQL text, so it runs with an empty parameter
            ' list.
            d.RemoveParameters(False)

            ' Each fragment starts with a space, so they can be joined directly in select, from,
            ' where order.
            d.ExecNonQuery(CommandType.Text, sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString, True)

            ' When the insert fails, no flags are worked out and the procedure is not called.
            If d.ReturnValue < 0 Then
                rptSvc.appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
            Else
                ' Each flag tells spRptProjectBudgetAnalysisMulti to work out one group of
                ' figures. A flag is set when any chosen field needs that group, either directly
                ' or through a derived field. iBudget is always 1.
                rptSvc.getDBFields()
                ' getDBFields is called right before the checks, which read rptSvc.dbFields.
                ' ContainsValue looks for each field name among the collection's values, not its
                ' keys.
                iBudget = 1
                ' Most fields map one to one onto a flag with the same name. The lines where a
                ' field sets a flag with a different name are the dependencies.
                If rptSvc.dbFields.ContainsValue("Hours") Then iHours = 1
                If rptSvc.dbFields.ContainsValue("HoursBilled") Then iHoursBilled = 1
                If rptSvc.dbFields.ContainsValue("HoursInvoiced") Then iHoursInvoiced = 1
                If rptSvc.dbFields.ContainsValue("HoursWriteOff") Then iHoursWriteOff = 1
                ' HoursAfterWriteOff has no procedure parameter of its own. It is built from Hours
                ' and HoursWriteOff, so it turns on both.
                If rptSvc.dbFields.ContainsValue("HoursAfterWriteOff") Then iHours = 1
                If rptSvc.dbFields.ContainsValue("HoursAfterWriteOff") Then iHoursWriteOff = 1
                If rptSvc.dbFields.ContainsValue("LaborNet") Then iLaborNet = 1
                If rptSvc.dbFields.ContainsValue("LaborGross") Then iLaborGross = 1
                If rptSvc.dbFields.ContainsValue("LaborBilled") Then iLaborBilled = 1
                If rptSvc.dbFields.ContainsValue("LaborInvoiced") Then iLaborInvoiced = 1
                If rptSvc.dbFields.ContainsValue("LaborUnbilled") Then iLaborUnbilled = 1
                If rptSvc.dbFields.ContainsValue("LaborWriteOff") Then iLaborWriteOff = 1
                ' LaborGrossAfterWriteOff likewise turns on LaborGross and LaborWriteOff.
                If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOff") Then iLaborGross = 1
                If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOff") Then iLaborWriteOff = 1
                If rptSvc.dbFields.ContainsValue("OpenOrdersNet") Then iOpenOrdersNet = 1
                If rptSvc.dbFields.ContainsValue("OutsideCostsNet") Then iOutsideCostsNet = 1
                If rptSvc.dbFields.ContainsValue("InsideCostsNet") Then iInsideCostsNet = 1
                If rptSvc.dbFields.ContainsValue("OpenOrdersGrossUnbilled") Then iOpenOrdersGrossUnbilled = 1
                If rptSvc.dbFields.ContainsValue("OutsideCostsGrossUnbilled") Then iOutsideCostsGrossUnbilled = 1
                If rptSvc.dbFields.ContainsValue("InsideCostsGrossUnbilled") Then iInsideCostsGrossUnbilled = 1
                If rptSvc.dbFields.ContainsValue("OutsideCostsGross") Then iOutsideCostsGross = 1
                If rptSvc.dbFields.ContainsValue("InsideCostsGross") Then iInsideCostsGross = 1
                If rptSvc.dbFields.ContainsValue("ExpenseWriteOff") Then iExpenseWriteOff = 1
                If rptSvc.dbFields.ContainsValue("ExpenseBilled") Then iExpenseBilled = 1
                If rptSvc.dbFields.ContainsValue("ExpenseInvoiced") Then iExpenseInvoiced = 1
                If rptSvc.dbFields.ContainsValue("AdvanceBilled") Then iAdvanceBilled = 1
                If rptSvc.dbFields.ContainsValue("AdvanceBilledOpen") Then iAdvanceBilledOpen = 1
                If rptSvc.dbFields.ContainsValue("AmountBilled") Then iAmountBilled = 1
                ' AmountBilledNoTax shares the AmountBilled group, so both fields set the same
                ' flag.
                If rptSvc.dbFields.ContainsValue("AmountBilledNoTax") Then iAmountBilled = 1
                If rptSvc.dbFields.ContainsValue("BilledDifference") Then iBilledDifference = 1
                If rptSvc.dbFields.ContainsValue("CampaignAdvanceBilled") Then iCampaignAdvanceBilled = 1
                ' The billed and open campaign advance fields share one flag.
                If rptSvc.dbFields.ContainsValue("CampaignAdvanceBilledOpen") Then iCampaignAdvanceBilled = 1
                If rptSvc.dbFields.ContainsValue("TransferInLabor") Then iTransferInLabor = 1
                If rptSvc.dbFields.ContainsValue("TransferOutLabor") Then iTransferOutLabor = 1
                If rptSvc.dbFields.ContainsValue("TransferInExpense") Then iTransferInExpense = 1
                If rptSvc.dbFields.ContainsValue("TransferOutExpense") Then iTransferOutExpense = 1
                ' All four LORROLIX fields share the single @LORROLIXCustomization flag. Choosing
                ' any one of them makes the procedure work out the whole group.
                If rptSvc.dbFields.ContainsValue("LORROLIXPrevYearGross") Then iLORROLIXCustomization = 1
                If rptSvc.dbFields.ContainsValue("LORROLIXCurrYearGross") Then iLORROLIXCustomization = 1
                If rptSvc.dbFields.ContainsValue("LORROLIXPastWeekLaborGross") Then iLORROLIXCustomization = 1
                If rptSvc.dbFields.ContainsValue("LORROLIXPastWeekExpenseGross") Then iLORROLIXCustomization = 1
                If rptSvc.dbFields.ContainsValue("AllocatedHours") Then iAllocatedHours = 1
                If rptSvc.dbFields.ContainsValue("FutureAllocatedHours") Then iFutureAllocatedHours = 1
                If rptSvc.dbFields.ContainsValue("AllocatedGross") Then iAllocatedGross = 1
                If rptSvc.dbFields.ContainsValue("FutureAllocatedGross") Then iFutureAllocatedGross = 1
                If rptSvc.dbFields.ContainsValue("AmountPaid") Then iAmountPaid = 1
                If rptSvc.dbFields.ContainsValue("VendorAmountPaid") Then iVendorAmountPaid = 1
                If rptSvc.dbFields.ContainsValue("TotalCostsNet") Then iTotalCostsNet = 1
                If rptSvc.dbFields.ContainsValue("TotalCostsGross") Then iTotalCostsGross = 1
                If rptSvc.dbFields.ContainsValue("TotalCostsGrossUnbilled") Then iTotalCostsGrossUnbilled = 1
                If rptSvc.dbFields.ContainsValue("TotalNet") Then iTotalNet = 1
                If rptSvc.dbFields.ContainsValue("TotalGrossUnbilled") Then iTotalGrossUnbilled = 1
                If rptSvc.dbFields.ContainsValue("TotalGross") Then iTotalGross = 1
                If rptSvc.dbFields.ContainsValue("TotalGrossAfterWriteOff") Then iTotalGrossAfterWriteOff = 1
                If rptSvc.dbFields.ContainsValue("TotalCostsGrossAfterWriteOff") Then iTotalCostsGrossAfterWriteOff = 1
                If rptSvc.dbFields.ContainsValue("TotalCostsGrossAfterWriteOffNoOrder") Then iTotalCostsGrossAfterWriteOffNoOrder = 1

                ' Each Remaining field compares an actual figure against the budget, so it turns
                ' on the actual it is built from. HoursBilledRemaining needs both Hours and
                ' HoursBilled.
                If rptSvc.dbFields.ContainsValue("HoursBilledRemaining") Then iHours = 1
                If rptSvc.dbFields.ContainsValue("HoursBilledRemainingP") Then iHours = 1

                If rptSvc.dbFields.ContainsValue("HoursBilledRemaining") Then iHoursBilled = 1
                If rptSvc.dbFields.ContainsValue("HoursBilledRemainingP") Then iHoursBilled = 1
                ' HoursRemaining needs only Hours. The after-write-off versions also need
                ' HoursWriteOff, which is set a few lines down.
                If rptSvc.dbFields.ContainsValue("HoursRemaining") Then iHours = 1
                If rptSvc.dbFields.ContainsValue("HoursRemainingP") Then iHours = 1
                If rptSvc.dbFields.ContainsValue("HoursAfterWriteOffRemaining") Then iHours = 1
                If rptSvc.dbFields.ContainsValue("HoursAfterWriteOffRemainingP") Then iHours = 1

                If rptSvc.dbFields.ContainsValue("HoursAfterWriteOffRemaining") Then iHoursWriteOff = 1
                If rptSvc.dbFields.ContainsValue("HoursAfterWriteOffRemainingP") Then iHoursWriteOff = 1

                If rptSvc.dbFields.ContainsValue("LaborNetRemaining") Then iLaborNet = 1
                If rptSvc.dbFields.ContainsValue("LaborNetRemainingP") Then iLaborNet = 1
                If rptSvc.dbFields.ContainsValue("LaborGrossRemaining") Then iLaborGross = 1
                If rptSvc.dbFields.ContainsValue("LaborGrossRemainingP") Then iLaborGross = 1
                If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOffRemaining") Then iLaborGross = 1
                If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOffRemainingP") Then iLaborGross = 1
                If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOffRemaining") Then iLaborWriteOff = 1
                If rptSvc.dbFields.ContainsValue("LaborGrossAfterWriteOffRemainingP") Then iLaborWriteOff = 1

                ' The cost remaining fields turn on a total flag rather than part flags, and the
                ' blocks below expand that total. For example, CostsNetRemaining sets
                ' iTotalCostsNet. That sets iInsideCostsNet and iOutsideCostsNet, and the outside
                ' flag then sets iOpenOrdersNet.
                If rptSvc.dbFields.ContainsValue("CostsNetRemaining") Then iTotalCostsNet = 1
                If rptSvc.dbFields.ContainsValue("CostsNetRemainingP") Then iTotalCostsNet = 1
                If rptSvc.dbFields.ContainsValue("CostsGrossRemaining") Then iTotalCostsGross = 1
                If rptSvc.dbFields.ContainsValue("CostsGrossRemainingP") Then iTotalCostsGross = 1
                If rptSvc.dbFields.ContainsValue("TotalCostsGrossUnbilledRemaining") Then iTotalCostsGrossUnbilled = 1
                If rptSvc.dbFields.ContainsValue("TotalCostsGrossUnbilledRemainingP") Then iTotalCostsGrossUnbilled = 1
                ' GrossRemaining goes through iTotalGross. Below, that flag turns on inside and
                ' outside gross costs, labor gross and open orders gross unbilled.
                If rptSvc.dbFields.ContainsValue("GrossRemaining") Then iTotalGross = 1
                If rptSvc.dbFields.ContainsValue("GrossRemainingP") Then iTotalGross = 1

                If rptSvc.dbFields.ContainsValue("CostsGrossAfterWriteOffRemaining") Then iTotalCostsGrossAfterWriteOff = 1
                If rptSvc.dbFields.ContainsValue("CostsGrossAfterWriteOffRemainingP") Then iTotalCostsGrossAfterWriteOff = 1
                If rptSvc.dbFields.ContainsValue("CostsGrossAfterWriteOffNoOrderRemaining") Then iTotalCostsGrossAfterWriteOffNoOrder = 1
                If rptSvc.dbFields.ContainsValue("CostsGrossAfterWriteOffNoOrderRemainingP") Then iTotalCostsGrossAfterWriteOffNoOrder = 1

                ' ToBillRemaining and its percentage need the total gross, the amount billed and
                ' the open advance billing.
                If rptSvc.dbFields.ContainsValue("ToBillRemaining") Then iTotalGross = 1
                If rptSvc.dbFields.ContainsValue("ToBillRemainingP") Then iTotalGross = 1
                If rptSvc.dbFields.ContainsValue("ToBillRemaining") Then iAmountBilled = 1
                If rptSvc.dbFields.ContainsValue("ToBillRemainingP") Then iAmountBilled = 1
                If rptSvc.dbFields.ContainsValue("ToBillRemaining") Then iAdvanceBilledOpen = 1
                If rptSvc.dbFields.ContainsValue("ToBillRemainingP") Then iAdvanceBilledOpen = 1

                ' From here on, totals are expanded into their parts, and the order matters. The
                ' after-write-off blocks set iTotalCostsGross, and iTotalGrossAfterWriteOff sets
                ' iTotalGross, before the blocks that expand those flags. The net and unbilled
                ' totals set their outside-cost flags before the open-order checks at the end.
                ' Moving a block above one that feeds it would leave parts off.
                If iTotalCostsNet = 1 Then
                    iInsideCostsNet = 1
                    iOutsideCostsNet = 1
                End If

                ' Gross costs after write-off without orders need the gross costs and the expense
                ' write-off. The next block adds open orders gross unbilled for the version that
                ' includes orders.
                If iTotalCostsGrossAfterWriteOffNoOrder <> 0 Then
                    iTotalCostsGross = 1
                    iExpenseWriteOff = 1
                End If

                If iTotalCostsGrossAfterWriteOff <> 0 Then
                    iTotalCostsGross = 1
                    iExpenseWriteOff = 1
                    iOpenOrdersGrossUnbilled = 1
                End If

                If iTotalCostsGross = 1 Then
                    iInsideCostsGross = 1
                    iOutsideCostsGross = 1
                End If

                If iTotalCostsGrossUnbilled = 1 Then
                    iInsideCostsGrossUnbilled = 1
                    iOutsideCostsGrossUnbilled = 1
                End If

                If iTotalNet = 1 Then
                    iInsideCostsNet = 1
                    iOutsideCostsNet = 1
                    iLaborNet = 1
                    iOpenOrdersNet = 1
                End If

                If iTotalGrossUnbilled = 1 Then
                    iInsideCostsGrossUnbilled = 1
                    iOutsideCostsGrossUnbilled = 1
                    iLaborUnbilled = 1
                    iOpenOrdersGrossUnbilled = 1
                End If

                If iTotalGrossAfterWriteOff = 1 Then
                    iTotalGross = 1
                    iLaborWriteOff = 1
                    iExpenseWriteOff = 1
                End If

                ' iTotalGross can come from the field itself, from GrossRemaining, from
                ' ToBillRemaining or from the block above.
                If iTotalGross = 1 Then
                    iInsideCostsGross = 1
                    iOutsideCostsGross = 1
                    iLaborGross = 1
                    iOpenOrdersGrossUnbilled = 1
                End If

                ' Outside net costs bring open orders net along, whether the outside flag came
                ' from the field itself or from a total above.
                If iOutsideCostsNet = 1 Then
                    iOpenOrdersNet = 1
                End If

                ' In the same way, outside gross unbilled costs bring open orders gross unbilled
                ' along.
                If iOutsideCostsGrossUnbilled = 1 Then
                    iOpenOrdersGrossUnbilled = 1
                End If

                ' The procedure parameters start from an empty list here, following the same
                ' pattern as the two text commands.
                d.RemoveParameters(False)
                ' @CompanyKey comes from rptSvc.companyKey, not from any report option.
                d.AddParameter("@CompanyKey", rptSvc.companyKey, 0, 0)
                ' Dates go in as DateTime parameters, not as SQL text.
                d.AddParameter("@StartDate", SqlDbType.DateTime, 16, u.DBValue(startDate), 0, 0)
                d.AddParameter("@EndDate", SqlDbType.DateTime, 16, u.DBValue(endDate), 0, 0)
                ' Every flag is sent as 0 or 1, unset groups included, so the procedure gets the
                ' full parameter list on every run.
                d.AddParameter("@Budget", iBudget, 0, 0)
                d.AddParameter("@Hours", iHours, 0, 0)
                d.AddParameter("@HoursBilled", iHoursBilled, 0, 0)
                d.AddParameter("@HoursInvoiced", iHoursInvoiced, 0, 0)
                d.AddParameter("@HoursWriteOff", iHoursWriteOff, 0, 0)
                d.AddParameter("@LaborNet", iLaborNet, 0, 0)
                d.AddParameter("@LaborGross", iLaborGross, 0, 0)
                d.AddParameter("@LaborBilled", iLaborBilled, 0, 0)
                d.AddParameter("@LaborInvoiced", iLaborInvoiced, 0, 0)
                d.AddParameter("@LaborUnbilled", iLaborUnbilled, 0, 0)
                d.AddParameter("@LaborWriteOff", iLaborWriteOff, 0, 0)
                d.AddParameter("@OpenOrdersNet", iOpenOrdersNet, 0, 0)
                d.AddParameter("@OutsideCostsNet", iOutsideCostsNet, 0, 0)
                d.AddParameter("@InsideCostsNet", iInsideCostsNet, 0, 0)
                d.AddParameter("@OpenOrdersGrossUnbilled", iOpenOrdersGrossUnbilled, 0, 0)
                d.AddParameter("@OutsideCostsGrossUnbilled", iOutsideCostsGrossUnbilled, 0, 0)
                d.AddParameter("@InsideCostsGrossUnbilled", iInsideCostsGrossUnbilled, 0, 0)
                d.AddParameter("@OutsideCostsGross", iOutsideCostsGross, 0, 0)
                d.AddParameter("@InsideCostsGross", iInsideCostsGross, 0, 0)
                d.AddParameter("@AdvanceBilled", iAdvanceBilled, 0, 0)
                d.AddParameter("@AdvanceBilledOpen", iAdvanceBilledOpen, 0, 0)
                d.AddParameter("@AmountBilled", iAmountBilled, 0, 0)
                d.AddParameter("@BilledDifference", iBilledDifference, 0, 0)
                d.AddParameter("@ExpenseWriteOff", iExpenseWriteOff, 0, 0)
                d.AddParameter("@ExpenseBilled", iExpenseBilled, 0, 0)
                d.AddParameter("@ExpenseInvoiced", iExpenseInvoiced, 0, 0)
                d.AddParameter("@TransferInLabor", iTransferInLabor, 0, 0)
                d.AddParameter("@TransferOutLabor", iTransferOutLabor, 0, 0)
                d.AddParameter("@TransferInExpense", iTransferInExpense, 0, 0)
                d.AddParameter("@TransferOutExpense", iTransferOutExpense, 0, 0)
                d.AddParameter("@AllocatedHours", iAllocatedHours, 0, 0)
                d.AddParameter("@FutureAllocatedHours", iFutureAllocatedHours, 0, 0)
                d.AddParameter("@AllocatedGross", iAllocatedGross, 0, 0)
                d.AddParameter("@FutureAllocatedGross", iFutureAllocatedGross, 0, 0)
                d.AddParameter("@LORROLIXCustomization", iLORROLIXCustomization, 0, 0)
                d.AddParameter("@AmountPaid", iAmountPaid, 0, 0)
                d.AddParameter("@VendorAmountPaid", iVendorAmountPaid, 0, 0)
                d.AddParameter("@CampaignAdvanceBilled", iCampaignAdvanceBilled, 0, 0)
                ' The procedure runs on the same open connection, so it can read and update #tRpt.
                d.ExecNonQuery("spRptProjectBudgetAnalysisMulti")

                If d.ReturnValue < 0 Then
                    ' A result of -100 or lower carries the row count as a negative number, so
                    ' -2500 means 2500 rows. Results from -1 to -99 are plain errors. If
                    ' tooManyRecordsMsg returns an empty string, no error is added.
                    If d.ReturnValue <= -100 Then
                        rowCount = d.ReturnValue * (-1)
                        errMsg = rptSvc.tooManyRecordsMsg("project", "#tRpt", rowCount)
                        If Len(errMsg) > 0 Then
                            rptSvc.appendError(errMsg, "row", "", "")
                        End If
                    Else
                        ' For results from -1 to -99, the raw number is shown in the message.
                        rptSvc.appendError("The report could not be run, error: " & d.ReturnValue, "row", "", "")
                    End If
                End If


            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns True only when the preference value is exactly 1. A null preference is read as 0
    ''' through ISNULL.
    ''' </summary>
    Private Function restrictToGLCompany(ByRef d As GALTEVIO.Framework.DAL, ByVal userKey As Long) As Boolean
        Dim sql As String
        Dim restrict As Integer

        sql = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        sql &= " from tUser u (nolock) "
        ' The preference row comes from the user's owner company when there is one, and from the
        ' user's own company otherwise.
        sql &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        ' userKey is a Long, so the query text gets a plain number.
        sql &= " Where u.UserKey = " & userKey

        d.RemoveParameters(False)
        ' Because of the inner join and the WHERE, no row comes back when the user does not exist
        ' or its company has no tPreference row.
        restrict = d.ExecScalar(CommandType.Text, sql)

        ' Any value other than 1, such as 2, gives False.
        If restrict = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region
End Class
End Namespace
