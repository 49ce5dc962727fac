' Exports one company's setup data into a single DataSet, writes it with its schema as an XML file
' under the site, and sends that file back as a download. The data covers security groups and
' rights, GL accounts, statuses, services, items, template projects and tasks, preferences,
' layouts, custom fields and more. RefreshData drives the export: it reuses one command and one
' adapter for every query, and each Fill adds a named table. It passes that command, adapter and
' DataSet to CustomFieldRefresh, which adds a parameter for its own queries and removes it again
' before returning. Most joins replace internal keys with account numbers, IDs or names in the
' output. DefaultDD builds HTML option markup from LoadTypes.xml, and getBaseFileName with
' prependZero builds timestamped file names.
#Region " Imports "

Imports GALTEVIO
Imports GALTEVIO.Framework

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Xml

#End Region

Namespace DataExchange
Partial Class load_standard
	Inherits Framework.Page

#Region "Variables"

#End Region


	''' <summary>
	''' Refreshes the current file used by the specific lDataKey with the contents of our file download
	''' </summary>

	Protected Sub RefreshData(ByVal lCompanyKey As Long, ByVal sFileName As String)

		' The DAL object is used only to supply the connection string. The connection is never
		' opened explicitly, because SqlDataAdapter.Fill opens a closed connection and closes it
		' again, so every query below runs as its own round trip.
		Dim oDAL As New DAL()
		Dim oConnection As New SqlClient.SqlConnection(oDAL.Connection.ConnectionString)
		Dim oCommand As SqlClient.SqlCommand
		Dim oAdapter As New SqlClient.SqlDataAdapter
		Dim oDS As New DataSet
		Dim sSQL As String

		' One command object serves every query in this method and in CustomFieldRefresh. Only its
		' CommandText (and, briefly, its parameters) changes between fills.
		oCommand = oConnection.CreateCommand
		With oCommand
			.CommandType = CommandType.Text
			' The timeout is in seconds and applies to every query that reuses this command.
			.CommandTimeout = 740
		End With

		' Because the adapter holds a reference to the command, each Fill runs whatever
		' CommandText was assigned just before it. The text must therefore be set before every
		' Fill.
		oAdapter.SelectCommand = oCommand

		''Get the Default data we need to fill the UI with
		' tSecurityGroup
		sSQL = "Select * from tSecurityGroup (nolock) " &
			   "Where Active = 1 And CompanyKey = " & lCompanyKey
		sSQL &= " order by GroupName "
		oCommand.CommandText = sSQL
		' Each Fill creates a table under the given name. These names become the element names in
		' the written XML, so renaming one changes the file's layout.
		oAdapter.Fill(oDS, "SecurityGroup")

		'group rights
		sSQL = "select sg.SecurityGroupKey, r.RightGroup As RightSection  "
		' The aliases RightSection and RightID set the column names that appear in the export.
		sSQL &= ",r.RightKey As RightID "
		sSQL &= "from	tRightAssigned ra (nolock) "
		sSQL &= "inner join tSecurityGroup sg (nolock) "
		sSQL &= "on sg.SecurityGroupKey = ra.EntityKey "
		sSQL &= "inner join tRight r (nolock) on r.RightKey = ra.RightKey "
		' Only rights assigned to security groups are kept, and only for active groups, so every
		' row matches a group in the SecurityGroup table above.
		sSQL &= "where   ra.EntityType = 'Security Group' "
		sSQL &= "and sg.Active = 1 And sg.CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "GroupRight")

		'tGLAccount
		sSQL = "Select a.AccountNumber " &
			   ",a.AccountName " &
			   ",a.AccountType " &
			   ",a.Rollup " &
			   ",b.AccountNumber As ParentAccountNumber " &
			   "from    tGLAccount a (nolock) " &
			   "left outer join tGLAccount b (nolock) on a.ParentAccountKey = b.GLAccountKey " &
			   "where   a.CompanyKey = " & lCompanyKey
		' In SQL Server, ascending order sorts nulls first. Top-level accounts have a null
		' ParentAccountNumber from the left join, so they come first, followed by child accounts
		' grouped under each parent number; for example, 1000 comes first, then 1010 and 1020
		' under parent 1000.
		sSQL &= " order by ParentAccountNumber, a.AccountNumber "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "GLAccount")

		'tProjectType
		sSQL = "select ProjectTypeName as Name from tProjectType where CompanyKey = " & lCompanyKey
		sSQL &= " order by ProjectTypeName "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "ProjectType")

		'tReportGroup
		sSQL = "select GroupName As Name, DisplayOrder from tReportGroup (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		sSQL &= " order by DisplayOrder "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "ReportGroup")

		'tTerms
		sSQL = "select TermsDescription AS TermName, DueDays  from tPaymentTerms (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		sSQL &= " order by TermsDescription "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Term")

		'tLeadOutcome
		sSQL = "select Outcome As Name, isnull(PositiveOutcome, 0) as PositiveOutcome from tLeadOutcome (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		sSQL &= " order by Outcome "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "LeadOutCome")

		'tLeadStage
		sSQL = "select LeadStageName As Name, DisplayOrder from tLeadStage (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		' The rows are sorted by name even though DisplayOrder is also exported.
		sSQL &= " order by LeadStageName "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "LeadStage")

		'tLeadStatus
		sSQL = "select LeadStatusName As Name, DisplayOrder, Active from tLeadStatus (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		sSQL &= " order by DisplayOrder, Active "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "LeadStatus")

		'tProjectStatus
		sSQL = "select ProjectStatusID, ProjectStatus, DisplayOrder, StatusCategory,  IsActive, TimeActive, ExpenseActive, Locked, OnHold, IncludeInForecast "
		sSQL &= " from tProjectStatus  (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		sSQL &= " order by DisplayOrder, IsActive "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "ProjectStatusCode")

		'tProjectBillingStatus
		sSQL = "select ProjectBillingStatusID, ProjectBillingStatus, DisplayOrder "
		sSQL &= " from tProjectBillingStatus (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		sSQL &= " order by DisplayOrder "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "BillingStatusCode")

		'tWorkType
		sSQL = "select wt.WorkTypeID, wt.WorkTypeName, gl.AccountNumber "
		sSQL &= " from    tWorkType wt (nolock) "
		sSQL &= " left outer join tGLAccount gl (nolock) "
		sSQL &= " on wt.GLAccountKey = gl.GLAccountKey "
		sSQL &= " where wt.CompanyKey = " & lCompanyKey
		sSQL &= " order by wt.WorkTypeID "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "WorkType")

		'tService
		sSQL = "select s.ServiceCode As Code, s.Description As Name, s.HourlyCost, s.HourlyRate1,  " &
			   " s.HourlyRate2, s.HourlyRate3,  s.HourlyRate4, s.HourlyRate5, wt.WorkTypeID, " &
			   " gl.AccountNumber, c.ClassID " &
			   " from tService s (nolock) " &
			   " left outer join tWorkType wt (nolock) on s.WorkTypeKey = wt.WorkTypeKey " &
			   " left outer join tGLAccount gl (nolock) on s.GLAccountKey = gl.GLAccountKey " &
			   " left outer join tClass c (nolock) on s.ClassKey = c.ClassKey " &
			   " where s.CompanyKey = " & lCompanyKey
		sSQL &= " order by s.ServiceCode "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Service")

		'tTimeRateSheet
		sSQL = "select TimeRateSheetKey, RateSheetName from tTimeRateSheet (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		sSQL &= " order by RateSheetName "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "TimeRateSheet")

		'tItem (Expense type)
		sSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, " &
			   " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, " &
			   " 	gl.AccountNumber, wt.WorkTypeID, " &
			   " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID " &
			   " from tItem i (nolock) " &
			   " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey " &
			   " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey " &
			   " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey " &
			   " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey " &
			   " where i.CompanyKey = " & lCompanyKey
		sSQL &= " and i.ItemType = 0 "
		sSQL &= " order by i.ItemID "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Item")

		sSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, " &
			   " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, " &
			   " 	gl.AccountNumber, wt.WorkTypeID, " &
			   " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID " &
			   " from tItem i (nolock) " &
			   " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey " &
			   " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey " &
			   " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey " &
			   " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey " &
			   " where i.CompanyKey = " & lCompanyKey
		sSQL &= " and i.ItemType = 3 "
		sSQL &= " order by i.ItemID "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "ExpenseReceiptItem")

		'tItem (Media type)
		sSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, " &
			   " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, " &
			   " 	gl.AccountNumber, wt.WorkTypeID, " &
			   " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID " &
			   " from tItem i (nolock) " &
			   " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey " &
			   " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey " &
			   " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey " &
			   " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey " &
			   " where i.CompanyKey = " & lCompanyKey
		sSQL &= " and i.ItemType in (1, 2) "
		sSQL &= " order by i.ItemID "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "MediaItem")

		'	Project
		sSQL = "select p.*, pt.ProjectTypeName"
		sSQL &= " from tProject p (nolock) "
		sSQL &= " left outer join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey "
		sSQL &= " left outer join tProjectType pt (nolock) on p.ProjectTypeKey = pt.ProjectTypeKey "
		sSQL &= " where p.CompanyKey = " & lCompanyKey
		sSQL &= " and p.Template = 1 "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Project")

		'	Task
		sSQL = "select t.*, p.ProjectNumber, t2.TaskID As SummaryTaskID, t3.TaskID As BudgetTaskID, wt.WorkTypeID  "
		sSQL &= " from tTask t (nolock) "
		sSQL &= " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey "
		sSQL &= " left outer join tTask t2 (nolock) on t.SummaryTaskKey = t2.TaskKey "
		sSQL &= " left outer join tTask t3 (nolock) on t.BudgetTaskKey = t3.TaskKey "
		sSQL &= " left outer join tWorkType wt (nolock) on t.WorkTypeKey = wt.WorkTypeKey "
		sSQL &= " where p.CompanyKey = " & lCompanyKey
		sSQL &= " and p.Template = 1 "
		' With ascending order, tasks that have no summary task (null key) sort first.
		sSQL &= " order by t.SummaryTaskKey "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Task")

		'	Task Predecessor
		sSQL = "select tp.* " &
			   " from tTaskPredecessor tp (nolock) " &
			   " inner join tTask t (nolock) on tp.TaskKey = t.TaskKey " &
			   " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey " &
			   " where p.CompanyKey = " & lCompanyKey
		sSQL &= " and p.Template = 1 "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "TaskPredecessor")

		'	Preferences
		sSQL = "select tPreference.*, pt.TermsDescription "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultARAccountKey) as DefaultARAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultSalesAccountKey) as DefaultSalesAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultAPAccountKey) as DefaultAPAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultExpenseAccountKey) as DefaultExpenseAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultCashAccountKey) as DefaultCashAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WriteOffAccountKey) as WriteOffAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.AdvBillAccountKey) as AdvBillAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.UnappliedCashAccountKey) as UnappliedCashAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.UnappliedPaymentAccountKey) as UnappliedPaymentAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DiscountAccountKey) as DiscountAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborAssetAccountKey) as WIPLaborAssetAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborIncomeAccountKey) as WIPLaborIncomeAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborWOAccountKey) as WIPLaborWOAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseAssetAccountKey) as WIPExpenseAssetAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseIncomeAccountKey) as WIPExpenseIncomeAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseWOAccountKey) as WIPExpenseWOAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPMediaAssetAccountKey) as WIPMediaAssetAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPMediaWOAccountKey) as WIPMediaWOAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.LaborOverUnderAccountKey) as LaborOverUnderAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPVoucherAssetAccountKey) as WIPVoucherAssetAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPVoucherWOAccountKey) as WIPVoucherWOAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.ExpenseOverUnderAccountKey) as ExpenseOverUnderAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.POAccruedExpenseAccountKey) as POAccruedExpenseAccountNumber "
		sSQL &= " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.POPrebillAccrualAccountKey) as POPrebillAccrualAccountNumber "
		sSQL &= " from tPreference (nolock) "
		sSQL &= " left outer join tPaymentTerms pt (nolock) on tPreference.PaymentTermsKey = pt.PaymentTermsKey "
		sSQL &= " where tPreference.CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Preferences")

		'	Time Options
		sSQL = "select * " &
			   " from tTimeOption (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "TimeOptions")

		'	tCompanyType
		sSQL = "select * " &
			   " from tCompanyType (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "CompanyType")

		'	tCalendarType
		sSQL = "select * " &
			   " from tCalendarType (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "CalendarType")

		'	tCalendarResource
		sSQL = "select * " &
			   " from tCalendarResource (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "CalendarResource")

		'	tSkill
		sSQL = "select ss.*, s.SkillName " &
			   " from tSkillSpecialty ss (nolock) " &
			   " inner join tSkill s (nolock) on s.SkillKey = ss.SkillKey " &
			   " where s.CompanyKey = " & lCompanyKey
		' The inner join drops specialties whose skill is missing. The company filter applies to
		' the skill, not the specialty.
		sSQL &= "  order by s.SkillName, ss.SpecialtyName "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Skill")

		'	tSalesTaxRate
		sSQL = "select st.*, gl.AccountNumber as PayableAccountNumber" &
			   " from tSalesTax st (nolock) " &
			   " left outer join tGLAccount gl (nolock) on st.PayableGLAccountKey = gl.GLAccountKey " &
			   " where st.CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "SalesTaxRate")

		'		tCheckMethod
		sSQL = "select * " &
			   " from tCheckMethod (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "CheckMethod")

		'		tWriteOffReason
		sSQL = "select * " &
			   " from tWriteOffReason (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "WriteOffReason")

		'		tInvoiceTemplate
		sSQL = "select * " &
			   " from tInvoiceTemplate (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "InvoiceTemplate")

		'    tEstimateTemplate
		sSQL = "select * " &
			   " from tEstimateTemplate (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "EstimateTemplate")

		'	tMediaMarket
		sSQL = "select * " &
			   " from tMediaMarket (nolock) " &
			   " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "MediaMarket")

		' Each call adds two tables, named by the entity suffix, for example FieldDefSpec and
		' FieldSetSpec. This gives eight tables for the four entities. The shared command's
		' parameters are cleared on return, so the plain-text queries that follow run without
		' them.
		CustomFieldRefresh(lCompanyKey, "Spec", oCommand, oAdapter, oDS)
		CustomFieldRefresh(lCompanyKey, "PO_Header", oCommand, oAdapter, oDS)
		CustomFieldRefresh(lCompanyKey, "PO_Detail", oCommand, oAdapter, oDS)
		CustomFieldRefresh(lCompanyKey, "RequestDef", oCommand, oAdapter, oDS)

		'	Purchase Order Types
		sSQL = "select * from tPurchaseOrderType (nolock) "
		sSQL &= " where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "POTypes")

		'	tStringCompany
		sSQL = "select * from tStringCompany (NOLOCK) where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "StringCompany")

		'	tCheckFormat
		sSQL = "select * from tCheckFormat (NOLOCK) where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "CheckFormat")

		'	tMediaRevisionReason
		sSQL = "select * from tMediaRevisionReason (NOLOCK) where Active = 1 And CompanyKey = " & lCompanyKey
		' Only active revision reasons are exported.
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "MediaRevisionReason")

		'	tWidget
		sSQL = "select WidgetKey, Settings from tWidgetCompany (NOLOCK) where CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "WidgetCompany")

		'	tWidgetSecurity
		sSQL = "select sg.GroupName, ws.* from tWidgetSecurity ws (NOLOCK) inner join tSecurityGroup sg (nolock) on ws.SecurityGroupKey = sg.SecurityGroupKey where sg.CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "WidgetSecurity")

		'tLayout
		sSQL = "select * from tLayout (NOLOCK) where CompanyKey = " & lCompanyKey
		sSQL &= " and Active = 1 "
		sSQL &= " and UPPER(LayoutName) not like '%TESTING%' "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Layout")

		'tLayoutReport
		sSQL = "select l.LayoutName " &
				"	  ,b.* " &
				"from   tLayout l (nolock) " &
				"inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey " &
				"where l.CompanyKey = " & lCompanyKey
		sSQL &= " and l.Active = 1 "
		sSQL &= " and UPPER(l.LayoutName) not like '%TESTING%' "
		sSQL &= " order by l.LayoutName , b.Entity "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "LayoutReport")

		'tLayoutSection
		sSQL = "select l.LayoutName " &
				"	  ,c.* " &
				"from   tLayout l (nolock) " &
				"inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey " &
				"inner join tLayoutSection c (nolock) on b.LayoutReportKey = c.LayoutReportKey " &
				"where l.CompanyKey = " & lCompanyKey
		sSQL &= " and l.Active = 1 "
		sSQL &= " and UPPER(l.LayoutName) not like '%TESTING%' "
		sSQL &= " order by l.LayoutName , c.LayoutReportKey, c.ElementID "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "LayoutSection")

		'tLayoutItems
		sSQL = "select l.LayoutName " &
				"	  ,c.* " &
				"from   tLayout l (nolock) " &
				"inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey " &
				"inner join tLayoutItems c (nolock) on b.LayoutReportKey = c.LayoutReportKey " &
				"where l.CompanyKey = " & lCompanyKey
		sSQL &= " and l.Active = 1 "
		sSQL &= " and UPPER(l.LayoutName) not like '%TESTING%' "
		sSQL &= " order by l.LayoutName , c.LayoutReportKey, c.ElementID "
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "LayoutItems")

		'tRequestDef
		sSQL = "SELECT * " &
			   "FROM tRequestDef (nolock) " &
			   "WHERE CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "RequestDef")

		'tRequestDefSpec
		sSQL = "SELECT rds.* " &
			   "FROM tRequestDefSpec rds (nolock) " &
			   "INNER JOIN tRequestDef rd (nolock) ON rd.RequestDefKey = rds.RequestDefKey " &
			   "WHERE CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "RequestDefSpec")

		'tReportGraph
		sSQL = "Select ViewKey, Name, ReportHeading1, ReportHeading1Align, ReportID, Description, XPos, YPos, Width, Height, DisplayType, TabName, XAxisLabel, YAxisLabel, MaxItemCount, DataTargetUpper, DataTargetLower, FieldDefinition, ConditionDefinition "
		' Only reports of ReportType 3 are exported, and only the listed columns, under the table
		' name Graphs.
		sSQL &= "from tReport (NOLOCK) Where ReportType = 3 And CompanyKey = " & lCompanyKey
		oCommand.CommandText = sSQL
		oAdapter.Fill(oDS, "Graphs")

		'*************************************************************************************************************
		'	Cleanup
		'Write out the data file

		oDS.WriteXml(Me.Server.MapPath(sFileName), XmlWriteMode.WriteSchema)
		' Appends a link to the relative sFileName to the status text, offering a manual download
		' of the same file.
		msbStatus.Append("<br>Data file created. If your download does Not begin shortly, <a href=""" & sFileName & """ target=""_blank"">click here</a>")

		' FileInfo is used only for its Name, so the attachment header carries just the file name
		' without the folder part; for example, files/abc.xml becomes abc.xml.
		Dim fi As New IO.FileInfo(Me.Server.MapPath(sFileName))

		' Clearing drops any page output buffered so far, so the response body is only the XML
		' file. WriteFile reads the file just written through the same relative path.
		Me.Response.Clear()
		Me.Response.ContentType = "text/xml"
		Me.Response.AppendHeader("Content-Disposition", String.Format("attachment; filename={0}", fi.Name))
		Me.Response.WriteFile(sFileName)
		' Ending the response stops the page's processing, so nothing after this point is sent to
		' the client.
		Me.Response.End()

	End Sub

	''' <summary>
	''' Exports the active field definitions and field sets for one associated entity, adding them
	''' as tables to the DataSet passed in by RefreshData. It reuses that method's command and
	''' adapter.
	''' </summary>
	Protected Sub CustomFieldRefresh(ByVal CompanyKey As Long, ByVal AssociatedEntity As String, ByRef Command As SqlClient.SqlCommand, ByRef DA As SqlClient.SqlDataAdapter, ByRef DS As DataSet)

		' Clearing first guarantees that the only parameter present is @AssociatedEntity. Clearing
		' again at the end keeps the parameter from lingering on the shared command for the later
		' queries.
		Command.Parameters.Clear()
		' A null entity name is replaced before the value is bound.
		Command.Parameters.AddWithValue("@AssociatedEntity", If(AssociatedEntity, ""))

		'Field Definition
		Dim sSQL As String = "Select * from tFieldDef (nolock) "
		sSQL &= " where OwnerEntityKey = " & CompanyKey
		sSQL &= " And AssociatedEntity = @AssociatedEntity "
		sSQL &= " and Active = 1 "
		Command.CommandText = sSQL
		' The table name is built from the entity, so each entity gets its own table and repeated
		' calls with different entities do not merge rows.
		DA.Fill(DS, "FieldDef" & AssociatedEntity)

		'Field Set & Fields
		sSQL = "select fs.FieldSetKey, fs.FieldSetName "
		sSQL &= " , isnull(fsf.FieldDefKey, 0) as FieldDefKey "
		sSQL &= " , isnull(fsf.DisplayOrder, 0) as DisplayOrder "
		sSQL &= " from tFieldSet fs (nolock) "
		' The left join keeps field sets that have no fields. Such a set appears as one row with
		' FieldDefKey 0 and DisplayOrder 0 from the isnull calls.
		sSQL &= " left outer join tFieldSetField fsf (nolock) "
		sSQL &= " on fs.FieldSetKey = fsf.FieldSetKey "
		sSQL &= " where fs.OwnerEntityKey = " & CompanyKey
		sSQL &= " and  fs.AssociatedEntity = @AssociatedEntity "
		sSQL &= " and  fs.Active = 1 "
		Command.CommandText = sSQL
		DA.Fill(DS, "FieldSet" & AssociatedEntity)

		Command.Parameters.Clear()

	End Sub

	''' <summary>
	''' Builds option markup for a select box from the Firm table in LoadTypes.xml, then passes it
	''' to DDSetSelected together with msSettingsFile.
	''' </summary>
	Protected Function DefaultDD() As String
		'*******************************************************
		'loads firm types into HTML option list box and converts
		'to the format required by select box function.
		'*******************************************************
		Dim ds As New DataSet
		Try
			Dim lb As New StringBuilder
			' The XML file is located relative to the current request's path.
			ds.ReadXml(Me.Request.MapPath("LoadTypes.xml"))
			' If the file has no Firm table, dt is Nothing and the loop throws. The Catch then
			' writes the message, and the function returns Nothing.
			Dim dt As DataTable = ds.Tables("Firm")
			For Each dr As DataRow In dt.Rows
				' Each row becomes one option, with FilePath as its value and FirmType as its
				' visible text, both passed through OverrideBlank.
				lb.Append("<option value='" & OverrideBlank(dr("FilePath")) & "'>")
				lb.Append(OverrideBlank(dr("FirmType")) & "</option>")
			Next
			Return DDSetSelected(lb.ToString(), Me.msSettingsFile)
		Catch ex As Exception
			' On failure, the error text goes straight into the page output, and no option markup
			' is returned.
			Me.Response.Write(ex.Message)
		Finally
			' The DataSet is disposed on every path, including after the Return inside the Try.
			ds.Dispose()
		End Try
	End Function

	''' <summary>
	''' This builds a name from server local time, formatted as yyyyMMdd-HHmmss. For example,
	''' 9:05:07 gives "090507" for the time part. DateTime.Now is read once for all parts.
	''' </summary>
	Private Function getBaseFileName() As String
		Dim bFileName As String = ""
		' first set the time stamp
		Dim dtNow As DateTime = System.DateTime.Now
		Dim _YYYY As String = Year(dtNow).ToString()
		' Each date and time part except the year is left-padded to two digits, so the stamp has a
		' fixed width; for example, month 3 becomes "03".
		Dim _MM As String = prependZero(Month(dtNow).ToString(), 2)
		Dim _DD As String = prependZero(Day(dtNow).ToString(), 2)
		Dim _HH As String = prependZero(Hour(dtNow).ToString(), 2)
		Dim _MI As String = prependZero(Minute(dtNow).ToString(), 2)
		Dim _SS As String = prependZero(Second(dtNow).ToString(), 2)

		' The prefix depends on msRefresh. The value "1" gives the fixed "Backup-" prefix, and any
		' other value gives the CompanyKey and UserKey of s, each followed by a dash.
		If msRefresh = "1" Then
			bFileName = "Backup-" ' unique filename so that if multiple backups are done next to each other this will still work
		Else
			bFileName = s.CompanyKey & "-" & s.UserKey & "-"
		End If

		bFileName &= _YYYY & _MM & _DD & "-" & _HH & _MI & _SS

		Return bFileName

	End Function

	''' <summary>
	''' Adds "0" to the left until the string reaches length. A string already at or above that
	''' length is returned unchanged; for example, "7" becomes "07" and "12" stays "12".
	''' </summary>
	Private Function prependZero(ByVal number As String, Optional ByVal length As Integer = 2) As String

		Do While number.Length < length
			number = "0" & number
		Loop

		Return number

	End Function

End Class
End Namespace
