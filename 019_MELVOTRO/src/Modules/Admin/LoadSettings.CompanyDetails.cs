/*
 * Sends one company's settings to a caller whose site shares that company. sendCompanyDetails
 * reads a company key from the request and checks it against sharedCompanyKeys(). It then runs a
 * series of read queries against the company's tables and passes each result to addTable under a
 * fixed table name. The queries cover security, GL accounts, status codes, services, items,
 * template projects, preferences, layouts, reports, menus and templates. CustomFieldRefresh is a
 * helper that adds the active custom field definitions and field sets for one entity name, and the
 * main method calls it once per entity in a fixed list. initRequest must succeed before any
 * parameter is read, and setResponse builds the reply on every exit except a failed initRequest.
 */
using System;
using System.Linq;
using System.Text;

using com.TheSilentGroup.Fluorine;
using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin
{
    public partial class LoadSettings : RemoteObjectHandler
    {

        /// <summary>
        /// ASObject containers created empty with each handler instance, one per field; nothing in
        /// sendCompanyDetails or CustomFieldRefresh reads or writes them.
        /// </summary>
        protected ASObject mhTasks = new ASObject();
        protected ASObject mhProjects = new ASObject();
        protected ASObject mhFieldDefs = new ASObject();
        protected ASObject mhFieldSets = new ASObject();

        /// <summary>
        /// Public StringBuilder created empty with the handler; the methods shown here never append
        /// to it.
        /// </summary>
        public StringBuilder msbStatus = new StringBuilder();

        private ASObject reportGroupKeymap = new ASObject();

        public LoadSettings()
        {
        }

        /// <summary>
        /// Marked AllowAnonymous. The company check below is the only condition this method itself
        /// places on which company's data leaves the server.
        /// </summary>
        [AllowAnonymous]
        public ASObject sendCompanyDetails(ASObject request)
        {
            // If initRequest reports failure, the response object is returned as it stands and no
            // query runs; parms is read only after this succeeds.
            if (!initRequest(request, false, false)) return response;

            // The companyKey parameter is converted to a long, with 0 given as the fallback value.
            // A key of 0 ends the call with an empty response and no error, before the shared-key
            // check.
            long tnCompanyKey = u.OverrideBlank(parms["companyKey"], (long)0, "");
            if (tnCompanyKey == 0) return setResponse();
            // The key must be in the collection returned by sharedCompanyKeys(). For any other
            // nonzero key, the caller gets one error in the response and no company data.
            if (!sharedCompanyKeys().Contains(tnCompanyKey)) // Site policy enforcement
            {
                this.appendError("This site does not share that company's settings", "row", "", "");
                return this.setResponse();
            }

            // Every query below puts the numeric key straight into the SQL text, so key 42 gives
            // "... Where CompanyKey = 42". The second argument to addTable is the name the table
            // is filed under; a client that reads the response by these names must change with
            // them.
            string lcSQL = "Select * from tCompany (nolock) Where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Company", "");

            // Only active security groups, sorted by name, so the list matches the set of groups
            // the GroupRight query below draws from.
            lcSQL = "Select * from tSecurityGroup (nolock) Where Active = 1 And CompanyKey = " + tnCompanyKey;
            lcSQL += " order by GroupName ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "SecurityGroup", "");

            // Lists the rights assigned to the company's active security groups, one row per group
            // and right. Only assignments whose EntityType is 'Security Group' are read.
            // RightGroup and RightKey are renamed RightSection and RightID in the output.
            lcSQL = "select sg.SecurityGroupKey, r.RightGroup As RightSection  ";
            lcSQL += ",r.RightKey As RightID ";
            lcSQL += "from\ttRightAssigned ra (nolock) ";
            lcSQL += "inner join tSecurityGroup sg (nolock) ";
            lcSQL += "on sg.SecurityGroupKey = ra.EntityKey ";
            lcSQL += "inner join tRight r (nolock) on r.RightKey = ra.RightKey ";
            lcSQL += "where   ra.EntityType = 'Security Group' ";
            lcSQL += "and sg.Active = 1 And sg.CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "GroupRight", "");

            // Each account's parent is found with a self-join on ParentAccountKey, and its number
            // is returned in place of the key. A top-level account has no match, so
            // ParentAccountNumber is null. SQL Server sorts nulls first in ascending order, so
            // top-level accounts come before child accounts.
            lcSQL = "Select a.AccountNumber ";
            lcSQL += ",a.AccountName ";
            lcSQL += ",a.AccountType ";
            lcSQL += ",a.Rollup ";
            lcSQL += ",b.AccountNumber As ParentAccountNumber ";
            lcSQL += "from    tGLAccount a (nolock) ";
            lcSQL += "left outer join tGLAccount b (nolock) on a.ParentAccountKey = b.GLAccountKey ";
            lcSQL += "where   a.CompanyKey = " + tnCompanyKey;
            lcSQL += " order by ParentAccountNumber, a.AccountNumber ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "GLAccount", "");

            lcSQL = "select ProjectTypeName as Name from tProjectType where CompanyKey = " + tnCompanyKey;
            lcSQL += " order by ProjectTypeName ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "ProjectType", "");

            lcSQL = "SELECT PriorityName, DisplayOrder, Active, IsDefault FROM tTaskPriority (nolock) WHERE CompanyKey = " + tnCompanyKey;
            lcSQL += " ORDER BY PriorityName";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "TaskPriority", "");

            lcSQL = "select ReportGroupKey, GroupName As Name, DisplayOrder from tReportGroup (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            lcSQL += " order by DisplayOrder ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "ReportGroup", "");

            lcSQL = "select TermsDescription AS TermName, DueDays  from tPaymentTerms (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            lcSQL += " order by TermsDescription ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Term", "");

            // A null PositiveOutcome is sent as 0, so every row has a value the client can treat
            // as false.
            lcSQL = "select Outcome As Name, isnull(PositiveOutcome, 0) as PositiveOutcome from tLeadOutcome (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            lcSQL += " order by Outcome ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "LeadOutCome", "");

            lcSQL = "select LeadStageName As Name, DisplayOrder from tLeadStage (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            lcSQL += " order by LeadStageName ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "LeadStage", "");

            lcSQL = "select LeadStatusName As Name, DisplayOrder, Active from tLeadStatus (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            // Sorted by DisplayOrder first; Active only breaks ties between rows with the same
            // order.
            lcSQL += " order by DisplayOrder, Active ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "LeadStatus", "");

            lcSQL = "select ProjectStatusID, ProjectStatus, DisplayOrder, StatusCategory,  IsActive, TimeActive, ExpenseActive, Locked, OnHold, IncludeInForecast ";
            lcSQL += " from tProjectStatus  (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            lcSQL += " order by DisplayOrder, IsActive ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "ProjectStatusCode", "");

            lcSQL = "select ProjectBillingStatusID, ProjectBillingStatus, DisplayOrder ";
            lcSQL += " from tProjectBillingStatus (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            lcSQL += " order by DisplayOrder ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "BillingStatusCode", "");

            // Work types carry the account number of their GL account, not its key. The left join
            // keeps a work type that has no account, with a null AccountNumber.
            lcSQL = "select wt.WorkTypeID, wt.WorkTypeName, gl.AccountNumber ";
            lcSQL += " from    tWorkType wt (nolock) ";
            lcSQL += " left outer join tGLAccount gl (nolock) ";
            lcSQL += " on wt.GLAccountKey = gl.GLAccountKey ";
            lcSQL += " where wt.CompanyKey = " + tnCompanyKey;
            lcSQL += " order by wt.WorkTypeID ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "WorkType", "");

            // Services are sent with readable codes from the joined tables: WorkTypeID, the GL
            // AccountNumber and ClassID. Each join is a left join, so a missing link leaves that
            // column null and keeps the service row.
            lcSQL = "select s.ServiceCode As Code, s.Description As Name, s.HourlyCost, s.HourlyRate1,  ";
            lcSQL += " s.HourlyRate2, s.HourlyRate3,  s.HourlyRate4, s.HourlyRate5, wt.WorkTypeID, ";
            lcSQL += " gl.AccountNumber, c.ClassID ";
            lcSQL += " from tService s (nolock) ";
            lcSQL += " left outer join tWorkType wt (nolock) on s.WorkTypeKey = wt.WorkTypeKey ";
            lcSQL += " left outer join tGLAccount gl (nolock) on s.GLAccountKey = gl.GLAccountKey ";
            lcSQL += " left outer join tClass c (nolock) on s.ClassKey = c.ClassKey ";
            lcSQL += " where s.CompanyKey = " + tnCompanyKey;
            lcSQL += " order by s.ServiceCode ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Service", "");

            lcSQL = "select TimeRateSheetKey, RateSheetName from tTimeRateSheet (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            lcSQL += " order by RateSheetName ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "TimeRateSheet", "");

            // The Item, ExpenseReceiptItem and MediaItem queries return the same columns and
            // differ only in the ItemType filter: 0 here, 3 for expense receipt items, and 1 or 2
            // for media items. Items of any other type are in none of the three tables.
            lcSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, ";
            lcSQL += " \ti.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, ";
            lcSQL += " \tgl.AccountNumber, wt.WorkTypeID, ";
            lcSQL += " \tgl2.AccountNumber As SalesAccountNumber, c.ClassID ";
            lcSQL += " from tItem i (nolock) ";
            lcSQL += " \tleft outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey ";
            lcSQL += " \tleft outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey ";
            lcSQL += " \tleft outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey ";
            lcSQL += " \tleft outer join tClass c (nolock) on i.ClassKey = c.ClassKey ";
            lcSQL += " where i.CompanyKey = " + tnCompanyKey;
            lcSQL += " and i.ItemType = 0 ";
            lcSQL += " order by i.ItemID ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Item", "");

            lcSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, ";
            lcSQL += " \ti.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, ";
            lcSQL += " \tgl.AccountNumber, wt.WorkTypeID, ";
            lcSQL += " \tgl2.AccountNumber As SalesAccountNumber, c.ClassID ";
            lcSQL += " from tItem i (nolock) ";
            lcSQL += " \tleft outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey ";
            lcSQL += " \tleft outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey ";
            lcSQL += " \tleft outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey ";
            lcSQL += " \tleft outer join tClass c (nolock) on i.ClassKey = c.ClassKey ";
            lcSQL += " where i.CompanyKey = " + tnCompanyKey;
            lcSQL += " and i.ItemType = 3 ";
            lcSQL += " order by i.ItemID ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "ExpenseReceiptItem", "");

            lcSQL = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, ";
            lcSQL += " \ti.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, ";
            lcSQL += " \tgl.AccountNumber, wt.WorkTypeID, ";
            lcSQL += " \tgl2.AccountNumber As SalesAccountNumber, c.ClassID ";
            lcSQL += " from tItem i (nolock) ";
            lcSQL += " \tleft outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey ";
            lcSQL += " \tleft outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey ";
            lcSQL += " \tleft outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey ";
            lcSQL += " \tleft outer join tClass c (nolock) on i.ClassKey = c.ClassKey ";
            lcSQL += " where i.CompanyKey = " + tnCompanyKey;
            lcSQL += " and i.ItemType in (1, 2) ";
            lcSQL += " order by i.ItemID ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "MediaItem", "");

            // Only template projects are sent. A null TemplateActive counts as active through
            // ISNULL(..., 1), so only templates explicitly set to 0 are left out.
            lcSQL = "select p.*, pt.ProjectTypeName";
            lcSQL += " from tProject p (nolock) ";
            lcSQL += " left outer join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey ";
            lcSQL += " left outer join tProjectType pt (nolock) on p.ProjectTypeKey = pt.ProjectTypeKey ";
            lcSQL += " where p.CompanyKey = " + tnCompanyKey;
            lcSQL += " and p.Template = 1 and ISNULL(p.TemplateActive, 1) = 1 ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Project", "");

            // Tasks of the company's template projects, each with its project number and the
            // TaskIDs of its summary and budget tasks from two self-joins. This filter checks
            // Template only, not TemplateActive, so it can return tasks whose project is missing
            // from the Project table. Rows are sorted by SummaryTaskKey.
            lcSQL = "select t.*, p.ProjectNumber, t2.TaskID As SummaryTaskID, t3.TaskID As BudgetTaskID, wt.WorkTypeID  ";
            lcSQL += " from tTask t (nolock) ";
            lcSQL += " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey ";
            lcSQL += " left outer join tTask t2 (nolock) on t.SummaryTaskKey = t2.TaskKey ";
            lcSQL += " left outer join tTask t3 (nolock) on t.BudgetTaskKey = t3.TaskKey ";
            lcSQL += " left outer join tWorkType wt (nolock) on t.WorkTypeKey = wt.WorkTypeKey ";
            lcSQL += " where p.CompanyKey = " + tnCompanyKey;
            lcSQL += " and p.Template = 1 ";
            lcSQL += " order by t.SummaryTaskKey ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Task", "");

            // Predecessor links are tied to the company through task and then project, with the
            // same Template-only filter as the Task query.
            lcSQL = "select tp.* ";
            lcSQL += " from tTaskPredecessor tp (nolock) ";
            lcSQL += " inner join tTask t (nolock) on tp.TaskKey = t.TaskKey ";
            lcSQL += " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey ";
            lcSQL += " where p.CompanyKey = " + tnCompanyKey;
            lcSQL += " and p.Template = 1 ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "TaskPredecessor", "");

            // One correlated subquery per account key turns each default account key in
            // tPreference into an account number. A key with no matching account gives null in
            // that column. The payment terms left join adds TermsDescription and leaves it null
            // when no terms are set.
            lcSQL = "select tPreference.*, pt.TermsDescription ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultARAccountKey) as DefaultARAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultSalesAccountKey) as DefaultSalesAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultAPAccountKey) as DefaultAPAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultExpenseAccountKey) as DefaultExpenseAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultCashAccountKey) as DefaultCashAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WriteOffAccountKey) as WriteOffAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.AdvBillAccountKey) as AdvBillAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.UnappliedCashAccountKey) as UnappliedCashAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.UnappliedPaymentAccountKey) as UnappliedPaymentAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DiscountAccountKey) as DiscountAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborAssetAccountKey) as WIPLaborAssetAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborIncomeAccountKey) as WIPLaborIncomeAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborWOAccountKey) as WIPLaborWOAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseAssetAccountKey) as WIPExpenseAssetAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseIncomeAccountKey) as WIPExpenseIncomeAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseWOAccountKey) as WIPExpenseWOAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPMediaAssetAccountKey) as WIPMediaAssetAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPMediaWOAccountKey) as WIPMediaWOAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.LaborOverUnderAccountKey) as LaborOverUnderAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPVoucherAssetAccountKey) as WIPVoucherAssetAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPVoucherWOAccountKey) as WIPVoucherWOAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.ExpenseOverUnderAccountKey) as ExpenseOverUnderAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.POAccruedExpenseAccountKey) as POAccruedExpenseAccountNumber ";
            lcSQL += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.POPrebillAccrualAccountKey) as POPrebillAccrualAccountNumber ";
            lcSQL += " from tPreference (nolock) ";
            lcSQL += " left outer join tPaymentTerms pt (nolock) on tPreference.PaymentTermsKey = pt.PaymentTermsKey ";
            lcSQL += " where tPreference.CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Preferences", "");

            lcSQL = "select * ";
            lcSQL += " from tTimeOption (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "TimeOptions", "");

            lcSQL = "select * ";
            lcSQL += " from tCompanyType (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "CompanyType", "");

            lcSQL = "select * ";
            lcSQL += " from tCalendarType (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "CalendarType", "");

            lcSQL = "select * ";
            lcSQL += " from tCalendarResource (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "CalendarResource", "");

            lcSQL = "select ss.*, s.SkillName ";
            lcSQL += " from tSkillSpecialty ss (nolock) ";
            lcSQL += " inner join tSkill s (nolock) on s.SkillKey = ss.SkillKey ";
            lcSQL += " where companyKey = " + tnCompanyKey;
            lcSQL += "  order by s.SkillName, ss.SpecialtyName ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Skill", "");

            // The left join adds the number of each tax rate's payable account and keeps rates
            // that have no payable account.
            lcSQL = "select st.*, gl.AccountNumber as PayableAccountNumber";
            lcSQL += " from tSalesTax st (nolock) ";
            lcSQL += " left outer join tGLAccount gl (nolock) on st.PayableGLAccountKey = gl.GLAccountKey ";
            lcSQL += " where st.CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "SalesTaxRate", "");

            lcSQL = "select * ";
            lcSQL += " from tCheckMethod (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "CheckMethod", "");

            lcSQL = "select * ";
            lcSQL += " from tWriteOffReason (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "WriteOffReason", "");

            lcSQL = "select * ";
            lcSQL += " from tInvoiceTemplate (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "InvoiceTemplate", "");

            lcSQL = "select * ";
            lcSQL += " from tEstimateTemplate (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "EstimateTemplate", "");

            lcSQL = "select * ";
            lcSQL += " from tMediaMarket (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "MediaMarket", "");

            // Each call adds two tables, FieldDef<entity> and FieldSet<entity>, so these 17 calls
            // add 34 tables. For example, "PO_Header" gives FieldDefPO_Header and
            // FieldSetPO_Header.
            CustomFieldRefresh(tnCompanyKey, "Spec");
            CustomFieldRefresh(tnCompanyKey, "PO_Header");
            CustomFieldRefresh(tnCompanyKey, "PO_Detail");
            CustomFieldRefresh(tnCompanyKey, "RequestDef");
            CustomFieldRefresh(tnCompanyKey, "General");
            CustomFieldRefresh(tnCompanyKey, "Company");
            CustomFieldRefresh(tnCompanyKey, "Contact");
            CustomFieldRefresh(tnCompanyKey, "Employees");
            CustomFieldRefresh(tnCompanyKey, "Project");
            CustomFieldRefresh(tnCompanyKey, "Activity");
            CustomFieldRefresh(tnCompanyKey, "Campaign");
            CustomFieldRefresh(tnCompanyKey, "Forms");
            CustomFieldRefresh(tnCompanyKey, "Lead");
            CustomFieldRefresh(tnCompanyKey, "Retainer");
            CustomFieldRefresh(tnCompanyKey, "Deliverable");
            CustomFieldRefresh(tnCompanyKey, "DeliverableType");
            CustomFieldRefresh(tnCompanyKey, "ChangeDef");

            lcSQL = "select * from tPurchaseOrderType (nolock) ";
            lcSQL += " where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "POTypes", "");

            lcSQL = "select * from tStringCompany (NOLOCK) where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "StringCompany", "");

            lcSQL = "select * from tCheckFormat (NOLOCK) where CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "CheckFormat", "");

            lcSQL = "select * from tMediaRevisionReason (NOLOCK) where Active = 1 And CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "MediaRevisionReason", "");

            // Only active layouts are sent. A layout whose name contains TESTING in any letter
            // case is skipped, because UPPER is applied before the match. The LayoutReport,
            // LayoutSection and LayoutItems queries repeat the same three filters, so their child
            // rows belong only to layouts in this table.
            lcSQL = "select * from tLayout (NOLOCK) where CompanyKey = " + tnCompanyKey;
            lcSQL += " and Active = 1 ";
            lcSQL += " and UPPER(LayoutName) not like '%TESTING%' ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Layout", "");

            // Each report row is returned with the name of its layout, sorted by layout name and
            // then by Entity.
            lcSQL = "select l.LayoutName ";
            lcSQL += "\t  ,b.* ";
            lcSQL += "from   tLayout l (nolock) ";
            lcSQL += "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey ";
            lcSQL += "where l.CompanyKey = " + tnCompanyKey;
            lcSQL += " and l.Active = 1 ";
            lcSQL += " and UPPER(l.LayoutName) not like '%TESTING%' ";
            lcSQL += " order by l.LayoutName , b.Entity ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "LayoutReport", "");

            // Sections are reached through their layout report and sorted by layout name, report
            // key and ElementID. The LayoutItems query below uses the same path and order.
            lcSQL = "select l.LayoutName ";
            lcSQL += "\t  ,c.* ";
            lcSQL += "from   tLayout l (nolock) ";
            lcSQL += "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey ";
            lcSQL += "inner join tLayoutSection c (nolock) on b.LayoutReportKey = c.LayoutReportKey ";
            lcSQL += "where l.CompanyKey = " + tnCompanyKey;
            lcSQL += " and l.Active = 1 ";
            lcSQL += " and UPPER(l.LayoutName) not like '%TESTING%' ";
            lcSQL += " order by l.LayoutName , c.LayoutReportKey, c.ElementID ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "LayoutSection", "");

            lcSQL = "select l.LayoutName ";
            lcSQL += "\t  ,c.* ";
            lcSQL += "from   tLayout l (nolock) ";
            lcSQL += "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey ";
            lcSQL += "inner join tLayoutItems c (nolock) on b.LayoutReportKey = c.LayoutReportKey ";
            lcSQL += "where l.CompanyKey = " + tnCompanyKey;
            lcSQL += " and l.Active = 1 ";
            lcSQL += " and UPPER(l.LayoutName) not like '%TESTING%' ";
            lcSQL += " order by l.LayoutName , c.LayoutReportKey, c.ElementID ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "LayoutItems", "");

            lcSQL = "SELECT * ";
            lcSQL += "FROM tRequestDef (nolock) ";
            lcSQL += "WHERE CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "RequestDef", "");

            // Spec rows carry no company key of their own here, so the join to tRequestDef limits
            // them to the company's request definitions.
            lcSQL = "SELECT rds.* ";
            lcSQL += "FROM tRequestDefSpec rds (nolock) ";
            lcSQL += "INNER JOIN tRequestDef rd (nolock) ON rd.RequestDefKey = rds.RequestDefKey ";
            lcSQL += "WHERE CompanyKey = " + tnCompanyKey;

            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "RequestDefSpec", "");

            // ReportType 3 rows go out as Graphs, with a fixed column list. ReportType below 3
            // goes out as Reports with every column. Any type above 3 is in neither table.
            lcSQL = "Select ViewKey, Name, ReportHeading1, ReportHeading1Align, ReportID, Description, XPos, YPos, Width, Height, DisplayType, TabName, XAxisLabel, YAxisLabel, MaxItemCount, DataTargetUpper, DataTargetLower, FieldDefinition, ConditionDefinition ";
            lcSQL += "from tReport (NOLOCK) Where ReportType = 3 And CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Graphs", "");

            lcSQL = "Select * from tReport (NOLOCK) Where ReportType < 3 And CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Reports", "");

            // Report security uses the same ReportType below 3 filter as Reports, so each row
            // refers to a report in that table. The inner join to tSecurityGroup adds the group
            // name and drops rows with no matching group.
            lcSQL = "select rg.ReportKey, rg.SecurityGroupKey, sg.GroupName from tRptSecurityGroup rg ";
            lcSQL += "inner join tReport r on r.ReportKey = rg.ReportKey inner join tSecurityGroup sg on sg.SecurityGroupKey = rg.SecurityGroupKey ";
            lcSQL += "Where r.CompanyKey = " + tnCompanyKey + " and r.ReportType < 3 ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "ReportSecurity", "");

            // The inner join adds each menu's security group name. A menu whose EntityKey matches
            // no security group is left out.
            lcSQL = "select m.*, sg.GroupName from tAppMenu m inner join tSecurityGroup sg on m.EntityKey = sg.SecurityGroupKey Where m.CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "Menus", "");

            lcSQL = "SELECT * FROM tPaymentType (nolock) WHERE CompanyKey = " + tnCompanyKey;
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "PaymentType", "");
    
			lcSQL = "SELECT * FROM tEmailTemplate (nolock) WHERE CompanyKey = " + tnCompanyKey;
	        addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "EmailTemplate", "");

            // Email template sections are tied to the company through their parent template, like
            // the RequestDefSpec query.
            lcSQL = "SELECT ets.* ";
            lcSQL += "FROM tEmailTemplateSection ets (nolock) ";
            lcSQL += "INNER JOIN tEmailTemplate et (nolock) ON ets.EmailTemplateKey = et.EmailTemplateKey ";
            lcSQL += "WHERE et.CompanyKey = " + tnCompanyKey;
	        addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "EmailTemplateSection", "");

            // setResponse is called once, after every table has been added.
            return setResponse();
        }

        
        /// <summary>
        /// Adds two tables for one custom-field entity name. The first holds the company's active
        /// field definitions for that entity. The second holds its active field sets with their
        /// field links. OwnerEntityKey is matched against the company key in both queries.
        /// </summary>
        protected void CustomFieldRefresh(long CompanyKey, string AssociatedEntity)
        {
            string lcSQL = "Select * from tFieldDef (nolock) ";
            lcSQL += " where OwnerEntityKey = " + CompanyKey.ToString();
            // Single quotes in the entity name are doubled, so "Client's" becomes 'Client''s'
            // inside the SQL literal. A null entity name is matched as an empty string.
            lcSQL += " And AssociatedEntity = '" + (AssociatedEntity ?? "").Replace("'", "''") + "' ";
            lcSQL += " and Active = 1 ";
            // The table name uses AssociatedEntity as given. With a null entity the name is
            // "FieldDef", while the query compares against an empty string.
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "FieldDef" + AssociatedEntity, "");

            // One row per set and field link. Because of the left join, a set with no fields still
            // gives one row, with FieldDefKey 0 and DisplayOrder 0 from ISNULL. A client must
            // treat key 0 as "no field", not as a real definition.
            lcSQL = "select fs.FieldSetKey, fs.FieldSetName ";
            lcSQL += " , isnull(fsf.FieldDefKey, 0) as FieldDefKey ";
            lcSQL += " , isnull(fsf.DisplayOrder, 0) as DisplayOrder ";
            lcSQL += " from tFieldSet fs (nolock) ";
            lcSQL += " left outer join tFieldSetField fsf (nolock) ";
            lcSQL += " on fs.FieldSetKey = fsf.FieldSetKey ";
            lcSQL += " where fs.OwnerEntityKey = " + CompanyKey.ToString();
            lcSQL += " and  fs.AssociatedEntity = '" + (AssociatedEntity ?? "").Replace("'", "''") + "' ";
            lcSQL += " and  fs.Active = 1 ";
            addTable(d.ExecuteDataTable(System.Data.CommandType.Text, lcSQL), "FieldSet" + AssociatedEntity, "");
        }
    }
}
