' Gathers one company's configuration for a remote client and returns it as a single response made
' of many named tables. sendCompanyDetails first runs the inherited initRequest step, then reads a
' companyKey parameter. It runs a long series of SQL reads filtered by that key and passes each
' result to the inherited addTable under a fixed name. CustomFieldRefresh is called once per
' entity name and adds two more tables for that entity. The tables build up on the handler between
' initRequest and the final setResponse, so every addTable call must happen between those two
' steps, and a request without a usable key returns before any table is added.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Web
Imports MELVOTRO

Namespace WJAPP.Modules.Admin

  Partial Public Class LoadSettingsX
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Builds the company settings response. Each query is a text command with the company key
    ''' concatenated in, and nCompanyKey is a Long, so only a number reaches the SQL text. Tables
    ''' are added in the order the statements appear. The second argument to addTable is the name a
    ''' client reads the table by, so renaming one changes what callers receive.
    ''' </summary>
    Public Function sendCompanyDetails(request As ASObject) As ASObject

      Dim sSQL As String
      Dim nCompanyKey As Long
      Dim processed As Boolean

      processed = initRequest(request, False, False)
      If Not processed Then
        'not processed is good because it means a section of code handled
        'security, organized the parameters and data, etc.
        Return response
      End If
      ' The companyKey parameter is passed to u.OverrideBlank together with 0 and an empty string,
      ' and the result is assigned to a Long, so whatever it returns is converted implicitly on
      ' assignment.
      nCompanyKey = u.OverrideBlank(parms("companyKey"), 0, "")
      ' A key of 0 means no company was named. setResponse is returned at once with no tables
      ' added, so the caller gets an empty result rather than partial data.
      If nCompanyKey = 0 Then
        Return setResponse()
      End If

      'add tCompany Data
      sSQL = "Select * from tCompany (nolock) Where CompanyKey = " & nCompanyKey
      ' Sends the full tCompany row. If the key matches no company this table has zero rows, and
      ' every later query still runs and returns its own (likely empty) result.
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Company", "")
      'add tSecurityGroup Data
      sSQL = "Select * from tSecurityGroup (nolock) Where Active = 1 And CompanyKey = " & nCompanyKey
      sSQL = sSQL + " order by GroupName "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "SecurityGroup", "")

      'add tRightAssigned data
      sSQL = "select sg.SecurityGroupKey, r.RightGroup As RightSection  "
      sSQL = sSQL + ",r.RightKey As RightID "
      sSQL = sSQL + "from	tRightAssigned ra (nolock) "
      sSQL = sSQL + "inner join tSecurityGroup sg (nolock) "
      sSQL = sSQL + "on sg.SecurityGroupKey = ra.EntityKey "
      sSQL = sSQL + "inner join tRight r (nolock) on r.RightKey = ra.RightKey "
      sSQL = sSQL + "where   ra.EntityType = 'Security Group' "
      sSQL = sSQL + "and sg.Active = 1 And sg.CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "GroupRight", "")

      'add tGLAccount Data
      sSQL = "Select a.AccountNumber "
      sSQL = sSQL + ",a.AccountName "
      sSQL = sSQL + ",a.AccountType "
      sSQL = sSQL + ",a.Rollup "
      sSQL = sSQL + ",b.AccountNumber As ParentAccountNumber "
      sSQL = sSQL + "from    tGLAccount a (nolock) "
      sSQL = sSQL + "left outer join tGLAccount b (nolock) on a.ParentAccountKey = b.GLAccountKey "
      sSQL = sSQL + "where   a.CompanyKey = " & nCompanyKey
      sSQL = sSQL + " order by ParentAccountNumber, a.AccountNumber "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "GLAccount", "")

      'add tProjectType Data	
      sSQL = "select ProjectTypeName as Name from tProjectType where CompanyKey = " & nCompanyKey
      sSQL = sSQL + " order by ProjectTypeName "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "ProjectType", "")

      'add tTaskPriority data
      sSQL = "SELECT PriorityName, DisplayOrder, Active, IsDefault FROM tTaskPriority (nolock) WHERE CompanyKey = " & nCompanyKey
      sSQL = sSQL + " ORDER BY PriorityName"
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "TaskPriority", "")

      ' Report groups are sorted by DisplayOrder, and ReportGroupKey is kept so other data can
      ' refer to a group by key.
      sSQL = "select ReportGroupKey, GroupName As Name, DisplayOrder from tReportGroup (nolock) "
      sSQL = sSQL & " where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by DisplayOrder "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "ReportGroup", "")

      ' Add Terms
      sSQL = "select TermsDescription AS TermName, DueDays  from tPaymentTerms (nolock) "
      sSQL = sSQL & " where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by TermsDescription "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Term", "")

      'add tLeadOutCome data
      sSQL = "select Outcome As Name, isnull(PositiveOutcome, 0) as PositiveOutcome from tLeadOutcome (nolock) "
      sSQL = sSQL & " where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by Outcome "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "LeadOutCome", "")

      'add tLeadStage data
      sSQL = "select LeadStageName As Name, DisplayOrder from tLeadStage (nolock) "
      sSQL = sSQL & " where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by LeadStageName "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "LeadStage", "")

      'add tLeadStatus data
      sSQL = "select LeadStatusName As Name, DisplayOrder, Active from tLeadStatus (nolock) "
      sSQL = sSQL & " where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by DisplayOrder, Active "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "LeadStatus", "")

      'add tProjectStatus Data
      sSQL = "select ProjectStatusID, ProjectStatus, DisplayOrder, StatusCategory, "
      sSQL = sSQL & " IsActive, TimeActive, ExpenseActive, Locked, OnHold, IncludeInForecast "
      sSQL = sSQL & " from tProjectStatus  (nolock) "
      sSQL = sSQL & " where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by DisplayOrder, IsActive "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "ProjectStatusCode", "")

      'add tProjectBillingStatus Data 
      sSQL = "select ProjectBillingStatusID, ProjectBillingStatus, DisplayOrder "
      sSQL = sSQL & " from tProjectBillingStatus (nolock) "
      sSQL = sSQL & " where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by DisplayOrder "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "BillingStatusCode", "")

      'add tWorkType Data
      sSQL = "select wt.WorkTypeID, wt.WorkTypeName, gl.AccountNumber "
      sSQL = sSQL & " from    tWorkType wt (nolock) "
      sSQL = sSQL & " left outer join tGLAccount gl (nolock) "
      sSQL = sSQL & " on wt.GLAccountKey = gl.GLAccountKey "
      sSQL = sSQL & " where wt.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by wt.WorkTypeID "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "WorkType", "")

      'add tService Data
      sSQL = "select s.ServiceCode As Code, s.Description As Name, s.HourlyCost, s.HourlyRate1,  "
      sSQL = sSQL & " s.HourlyRate2, s.HourlyRate3,  s.HourlyRate4, s.HourlyRate5, wt.WorkTypeID, "
      sSQL = sSQL & " gl.AccountNumber, c.ClassID "
      sSQL = sSQL & " from tService s (nolock) "
      sSQL = sSQL & " left outer join tWorkType wt (nolock) on s.WorkTypeKey = wt.WorkTypeKey "
      sSQL = sSQL & " left outer join tGLAccount gl (nolock) on s.GLAccountKey = gl.GLAccountKey "
      sSQL = sSQL & " left outer join tClass c (nolock) on s.ClassKey = c.ClassKey "
      sSQL = sSQL & " where s.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by s.ServiceCode "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Service", "")

      'add time rate sheets
      sSQL = "select TimeRateSheetKey, RateSheetName from tTimeRateSheet (nolock) "
      sSQL = sSQL & " where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " order by RateSheetName "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "TimeRateSheet", "")

      '-----------------------------------------------tItem
      'add tItem Data
      sSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, "
      sSQL = sSQL & " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, "
      sSQL = sSQL & " 	gl.AccountNumber, wt.WorkTypeID, "
      sSQL = sSQL & " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID "
      sSQL = sSQL & " from tItem i (nolock) "
      sSQL = sSQL & " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey "
      sSQL = sSQL & " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey "
      sSQL = sSQL & " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey "
      sSQL = sSQL & " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey "
      sSQL = sSQL & " where i.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and i.ItemType = 0 "
      sSQL = sSQL & " order by i.ItemID "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Item", "")

      'add tItem expense receipt Data
      sSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, "
      sSQL = sSQL & " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, "
      sSQL = sSQL & " 	gl.AccountNumber, wt.WorkTypeID, "
      sSQL = sSQL & " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID "
      sSQL = sSQL & " from tItem i (nolock) "
      sSQL = sSQL & " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey "
      sSQL = sSQL & " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey "
      sSQL = sSQL & " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey "
      sSQL = sSQL & " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey "
      sSQL = sSQL & " where i.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and i.ItemType = 3 "
      sSQL = sSQL & " order by i.ItemID "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "ExpenseReceiptItem", "")

      'add tItem media Data
      sSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, "
      sSQL = sSQL & " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, "
      sSQL = sSQL & " 	gl.AccountNumber, wt.WorkTypeID, "
      sSQL = sSQL & " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID "
      sSQL = sSQL & " from tItem i (nolock) "
      sSQL = sSQL & " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey "
      sSQL = sSQL & " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey "
      sSQL = sSQL & " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey "
      sSQL = sSQL & " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey "
      sSQL = sSQL & " where i.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and i.ItemType in (1, 2) "
      sSQL = sSQL & " order by i.ItemID "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "MediaItem", "")

      'add tProject Data
      sSQL = "select p.*, pt.ProjectTypeName"
      sSQL = sSQL & " from tProject p (nolock) "
      sSQL = sSQL & " left outer join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey "
      sSQL = sSQL & " left outer join tProjectType pt (nolock) on p.ProjectTypeKey = pt.ProjectTypeKey "
      sSQL = sSQL & " where p.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and p.Template = 1 and ISNULL(p.TemplateActive, 1) = 1 "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Project", "")

      'add tTask Data
      sSQL = "select t.*, p.ProjectNumber, t2.TaskID As SummaryTaskID, t3.TaskID As BudgetTaskID, wt.WorkTypeID  "
      sSQL = sSQL & " from tTask t (nolock) "
      sSQL = sSQL & " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey "
      sSQL = sSQL & " left outer join tTask t2 (nolock) on t.SummaryTaskKey = t2.TaskKey "
      sSQL = sSQL & " left outer join tTask t3 (nolock) on t.BudgetTaskKey = t3.TaskKey "
      sSQL = sSQL & " left outer join tWorkType wt (nolock) on t.WorkTypeKey = wt.WorkTypeKey "
      sSQL = sSQL & " where p.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and p.Template = 1 "
      sSQL = sSQL & " order by t.SummaryTaskKey "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Task", "")

      'add tTaskPredecessor Data
      sSQL = "select tp.* "
      sSQL = sSQL & " from tTaskPredecessor tp (nolock) "
      sSQL = sSQL & " inner join tTask t (nolock) on tp.TaskKey = t.TaskKey "
      sSQL = sSQL & " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey "
      sSQL = sSQL & " where p.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and p.Template = 1 "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "TaskPredecessor", "")

      'add tPreference Data
      sSQL = "select tPreference.*, pt.TermsDescription "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultARAccountKey) as DefaultARAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultSalesAccountKey) as DefaultSalesAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultAPAccountKey) as DefaultAPAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultExpenseAccountKey) as DefaultExpenseAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultCashAccountKey) as DefaultCashAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WriteOffAccountKey) as WriteOffAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.AdvBillAccountKey) as AdvBillAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.UnappliedCashAccountKey) as UnappliedCashAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.UnappliedPaymentAccountKey) as UnappliedPaymentAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DiscountAccountKey) as DiscountAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborAssetAccountKey) as WIPLaborAssetAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborIncomeAccountKey) as WIPLaborIncomeAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborWOAccountKey) as WIPLaborWOAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseAssetAccountKey) as WIPExpenseAssetAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseIncomeAccountKey) as WIPExpenseIncomeAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseWOAccountKey) as WIPExpenseWOAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPMediaAssetAccountKey) as WIPMediaAssetAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPMediaWOAccountKey) as WIPMediaWOAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.LaborOverUnderAccountKey) as LaborOverUnderAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPVoucherAssetAccountKey) as WIPVoucherAssetAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPVoucherWOAccountKey) as WIPVoucherWOAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.ExpenseOverUnderAccountKey) as ExpenseOverUnderAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.POAccruedExpenseAccountKey) as POAccruedExpenseAccountNumber "
      sSQL = sSQL + " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.POPrebillAccrualAccountKey) as POPrebillAccrualAccountNumber "
      sSQL = sSQL + " from tPreference (nolock) "
      sSQL = sSQL + " left outer join tPaymentTerms pt (nolock) on tPreference.PaymentTermsKey = pt.PaymentTermsKey "
      sSQL = sSQL + " where tPreference.CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Preferences", "")

      'add tTimeOption Data
      sSQL = "select * "
      sSQL = sSQL + " from tTimeOption (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "TimeOptions", "")

      'add tCompanyType Data
      sSQL = "select * "
      sSQL = sSQL + " from tCompanyType (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "CompanyType", "")

      'add tCalendarType Data
      sSQL = "select * "
      sSQL = sSQL + " from tCalendarType (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "CalendarType", "")

      'add tCalendarResource Data
      sSQL = "select * "
      sSQL = sSQL + " from tCalendarResource (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "CalendarResource", "")

      'add tSkillSpecialty Data
      sSQL = "select ss.*, s.SkillName "
      sSQL = sSQL + " from tSkillSpecialty ss (nolock) "
      sSQL = sSQL + " inner join tSkill s (nolock) on s.SkillKey = ss.SkillKey "
      sSQL = sSQL + " where companyKey = " & nCompanyKey
      sSQL = sSQL + "  order by s.SkillName, ss.SpecialtyName "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Skill", "")

      'add tSalesTax Data
      sSQL = "select st.*, gl.AccountNumber as PayableAccountNumber"
      sSQL = sSQL + " from tSalesTax st (nolock) "
      sSQL = sSQL + " left outer join tGLAccount gl (nolock) on st.PayableGLAccountKey = gl.GLAccountKey "
      sSQL = sSQL + " where st.CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "SalesTaxRate", "")

      'add tCheckMethod Data
      sSQL = "select * "
      sSQL = sSQL + " from tCheckMethod (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "CheckMethod", "")

      'add tWriteOffReason Data
      sSQL = "select * "
      sSQL = sSQL + " from tWriteOffReason (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "WriteOffReason", "")

      'add tInvoiceTemplate Data
      sSQL = "select * "
      sSQL = sSQL + " from tInvoiceTemplate (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "InvoiceTemplate", "")

      'add tEstimateTemplate Data
      sSQL = "select * "
      sSQL = sSQL + " from tEstimateTemplate (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "EstimateTemplate", "")

      'add tMediaMarket Data
      sSQL = "select * "
      sSQL = sSQL + " from tMediaMarket (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "MediaMarket", "")

      'Custom Field Refresh
      CustomFieldRefresh(nCompanyKey, "Spec")
      CustomFieldRefresh(nCompanyKey, "PO_Header")
      CustomFieldRefresh(nCompanyKey, "PO_Detail")
      CustomFieldRefresh(nCompanyKey, "RequestDef")
      CustomFieldRefresh(nCompanyKey, "General")
      CustomFieldRefresh(nCompanyKey, "Company")
      CustomFieldRefresh(nCompanyKey, "Contact")
      CustomFieldRefresh(nCompanyKey, "Employees")
      CustomFieldRefresh(nCompanyKey, "Project")
      CustomFieldRefresh(nCompanyKey, "Activity")
      CustomFieldRefresh(nCompanyKey, "Campaign")
      CustomFieldRefresh(nCompanyKey, "Forms")
      CustomFieldRefresh(nCompanyKey, "Lead")
      CustomFieldRefresh(nCompanyKey, "Retainer")
      CustomFieldRefresh(nCompanyKey, "Deliverable")
      CustomFieldRefresh(nCompanyKey, "DeliverableType")
      CustomFieldRefresh(nCompanyKey, "ChangeDef")

      'add tPurchaseOrderType Data
      sSQL = "select * from tPurchaseOrderType (nolock) "
      sSQL = sSQL + " where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "POTypes", "")

      'add tStringCompany data
      sSQL = "select * from tStringCompany (NOLOCK) where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "StringCompany", "")

      'add tCheckFormat data
      sSQL = "select * from tCheckFormat (NOLOCK) where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "CheckFormat", "")

      'add tMediaRevisionReason data
      sSQL = "select * from tMediaRevisionReason (NOLOCK) where Active = 1 And CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "MediaRevisionReason", "")

      'add tWidgetCompany data
      sSQL = "select WidgetKey, Settings from tWidgetCompany (NOLOCK) where CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "WidgetCompany", "")

      'add tWidgetSecurity data
      sSQL = "select sg.GroupName, ws.* from tWidgetSecurity ws (NOLOCK) inner join tSecurityGroup sg (nolock) on ws.SecurityGroupKey = sg.SecurityGroupKey where sg.CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "WidgetSecurity", "")

      'add tLayout data
      sSQL = "select * from tLayout (NOLOCK) where CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and Active = 1 "
      sSQL = sSQL & " and UPPER(LayoutName) not like '%TESTING%' "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Layout", "")

      'add tLayoutReport data
      sSQL = "select l.LayoutName "
      sSQL = sSQL + "	  ,b.* "
      sSQL = sSQL + "from   tLayout l (nolock) "
      sSQL = sSQL + "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey "
      sSQL = sSQL + "where l.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and l.Active = 1 "
      sSQL = sSQL & " and UPPER(l.LayoutName) not like '%TESTING%' "
      sSQL = sSQL + " order by l.LayoutName , b.Entity "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "LayoutReport", "")

      'add tLayoutSection data
      sSQL = "select l.LayoutName "
      sSQL = sSQL + "	  ,c.* "
      sSQL = sSQL + "from   tLayout l (nolock) "
      sSQL = sSQL + "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey "
      sSQL = sSQL + "inner join tLayoutSection c (nolock) on b.LayoutReportKey = c.LayoutReportKey "
      sSQL = sSQL + "where l.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and l.Active = 1 "
      sSQL = sSQL & " and UPPER(l.LayoutName) not like '%TESTING%' "
      sSQL = sSQL + " order by l.LayoutName , c.LayoutReportKey, c.ElementID "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "LayoutSection", "")

      'add tLayoutItems data
      sSQL = "select l.LayoutName "
      sSQL = sSQL + "	  ,c.* "
      sSQL = sSQL + "from   tLayout l (nolock) "
      sSQL = sSQL + "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey "
      sSQL = sSQL + "inner join tLayoutItems c (nolock) on b.LayoutReportKey = c.LayoutReportKey "
      sSQL = sSQL + "where l.CompanyKey = " & nCompanyKey
      sSQL = sSQL & " and l.Active = 1 "
      sSQL = sSQL & " and UPPER(l.LayoutName) not like '%TESTING%' "
      sSQL = sSQL + " order by l.LayoutName , c.LayoutReportKey, c.ElementID "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "LayoutItems", "")

      'add tRequestDef data
      sSQL = "SELECT * "
      sSQL = sSQL + "FROM tRequestDef (nolock) "
      sSQL = sSQL + "WHERE CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "RequestDef", "")
      'add tRequestDefSpec data
      sSQL = "SELECT rds.* "
      sSQL = sSQL + "FROM tRequestDefSpec rds (nolock) "
      sSQL = sSQL + "INNER JOIN tRequestDef rd (nolock) ON rd.RequestDefKey = rds.RequestDefKey "
      sSQL = sSQL + "WHERE CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "RequestDefSpec", "")

      ' tReport rows are split by ReportType: type 3 goes to Graphs with a fixed list of columns,
      ' and types below 3 go to Reports with every column. A row with a type above 3 appears in
      ' neither table.
      sSQL = "Select ViewKey, Name, ReportHeading1, ReportHeading1Align, ReportID, Description, XPos, YPos, Width, Height, DisplayType, TabName, XAxisLabel, YAxisLabel, MaxItemCount, DataTargetUpper, DataTargetLower, FieldDefinition, ConditionDefinition "
      sSQL = sSQL + "from tReport (NOLOCK) Where ReportType = 3 And CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Graphs", "")
      sSQL = "Select * from tReport (NOLOCK) Where ReportType < 3 And CompanyKey = " & nCompanyKey
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "Reports", "")
      ' ReportSecurity has one row per pairing of report and security group for the reports sent
      ' in Reports, with the group's name added.
      sSQL = "select rg.ReportKey, rg.SecurityGroupKey, sg.GroupName from tRptSecurityGroup rg "
      sSQL = sSQL & "inner join tReport r on r.ReportKey = rg.ReportKey inner join tSecurityGroup sg on sg.SecurityGroupKey = rg.SecurityGroupKey "
      sSQL = sSQL & "Where r.CompanyKey = " & nCompanyKey & " and r.ReportType < 3 "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "ReportSecurity", "")

      ' Every table has been added at this point, so setResponse builds the reply from all of
      ' them.
      Return setResponse()
    End Function

    ''' <summary>
    ''' Adds the custom field definitions and field sets for one entity name, matching the company
    ''' key against OwnerEntityKey. Replace doubles any single quote so the name stays inside the
    ''' SQL string literal: O'Neil becomes 'O''Neil'.
    ''' </summary>
    Protected Sub CustomFieldRefresh(ByVal CompanyKey As Long, ByVal AssociatedEntity As String)
      Dim sSQL As String

      'add tFieldDef Data
      sSQL = "Select * from tFieldDef (nolock) "
      sSQL = sSQL & " where OwnerEntityKey = " & CompanyKey
      sSQL = sSQL & " And AssociatedEntity = '" & Replace(AssociatedEntity, "'", "''") & "' "
      sSQL = sSQL & " and Active = 1 "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "FieldDef" & AssociatedEntity, "")

      'add tFieldSet Data
      sSQL = "select fs.FieldSetKey, fs.FieldSetName "
      sSQL = sSQL & " , isnull(fsf.FieldDefKey, 0) as FieldDefKey "
      sSQL = sSQL & " , isnull(fsf.DisplayOrder, 0) as DisplayOrder "
      sSQL = sSQL & " from tFieldSet fs (nolock) "
      sSQL = sSQL & " left outer join tFieldSetField fsf (nolock) "
      sSQL = sSQL & " on fs.FieldSetKey = fsf.FieldSetKey "
      sSQL = sSQL & " where fs.OwnerEntityKey = " & CompanyKey
      sSQL = sSQL & " and  fs.AssociatedEntity = '" & Replace(AssociatedEntity, "'", "''") & "' "
      sSQL = sSQL & " and  fs.Active = 1 "
      MyBase.addTable(d.ExecuteDataTable(System.Data.CommandType.Text, sSQL), "FieldSet" & AssociatedEntity, "")

    End Sub


  End Class

End Namespace
