/*
 * Handles admin remoting requests that pass ASObject values in and out: one method deletes a
 * company's data through stored procedures, one lists the top-level companies, and one gathers a
 * company's setup data into many named tables. Every public method calls initRequest first and
 * returns the response field as it stands when that call fails, so nothing further runs for that
 * request. Query results leave through addTable, each with a name string, and every path that gets
 * past the checks ends in setResponse. Errors are recorded with appendError and still end in
 * setResponse rather than leaving as an exception.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;


namespace MELVOTRO.Modules.Admin
{
    public partial class LoadSettings : RemoteObjectHandler
    {
        /// <summary>
        /// Deletes data for companyKey, the key the class already holds rather than a value from
        /// the request, after an Admin check and a match on options.P. The clearOption value picks
        /// the work: 1 and 2 call spCompanyDeleteTransactions, 3 and 4 call spCompanyDeleteAll. Any
        /// other value runs no procedure and returns a normal response with no error, including a
        /// missing one, since Convert.ToInt32(null) gives 0.
        /// </summary>
        public ASObject clearData(ASObject request)
        {
            // Here the second argument is true, while the two read methods below pass false.
            if (!initRequest(request, true, false))
                return response;

            // Callers without the Admin permission get the access-denied response before the
            // options are read.
            if (!this.permissions.Admin)
                return setResponseAccessDenied();

            // parms is indexed as a Hashtable for its options entry, which is cast to ASObject and
            // then indexed as a Hashtable itself for the P and clearOption keys.
            ASObject options = (ASObject)((System.Collections.Hashtable)parms)["options"];

            // P must equal a fixed string exactly, case included. On a mismatch an error is
            // appended and the response returns before any delete runs.
            if (((Hashtable)options)["P"].ToString() != "<clear-data-password>")
            {
                this.appendError("Incorect Password" , "row" , "" , "");
                return this.setResponse();
            }


            // Everything below sits in one try block, so a failed conversion of clearOption or a
            // failed procedure call becomes an appended error message instead of an exception
            // reaching the caller.
            try
            {
                // The four tests are separate ifs on the same value, so at most one block runs.
                // For example, clearOption 2 fails this test, passes the next, and fails the third
                // and fourth.
                if (Convert.ToInt32(((Hashtable)options)["clearOption"]) == 1)
                {
                    // Each block calls RemoveParameters first and then adds only the parameters
                    // its own procedure call needs.
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", (long)companyKey);
                    // The start date is passed as the literal string 1/1/1990, boxed to object,
                    // rather than as a DateTime.
                    d.AddParameter("@StartDate", (object)"1/1/1990");
                    // Options 1 and 2 differ only here: option 1 passes 1 for @GLTransOnly, and
                    // option 2 passes d.ZeroValue.
                    d.AddParameter("@GLTransOnly", (long)1);
                    d.ExecNonQuery("spCompanyDeleteTransactions");
                }

                if (Convert.ToInt32(((Hashtable)options)["clearOption"]) == 2)
                {
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", (long)companyKey);
                    d.AddParameter("@StartDate", (object)"1/1/1990");
                    d.AddParameter("@GLTransOnly", (long)d.ZeroValue);
                    d.ExecNonQuery("spCompanyDeleteTransactions");
                }

                if (Convert.ToInt32(((Hashtable)options)["clearOption"]) == 3)
                {
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", (long)companyKey);
                    // Option 3 passes d.ZeroValue for @DeleteSetupTables and option 4 passes 1.
                    // Both pass 1 for @DeleteTemplateProjects and @LeaveCoreCompany.
                    d.AddParameter("@DeleteSetupTables", (long)d.ZeroValue);
                    d.AddParameter("@DeleteTemplateProjects", (long)1);
                    d.AddParameter("@LeaveCoreCompany", (long)1);
                    d.ExecNonQuery("spCompanyDeleteAll");
                }

                if (Convert.ToInt32(((Hashtable)options)["clearOption"]) == 4)
                {
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", (long)companyKey);
                    d.AddParameter("@DeleteSetupTables", (long)1);
                    d.AddParameter("@DeleteTemplateProjects", (long)1);
                    d.AddParameter("@LeaveCoreCompany", (long)1);
                    d.ExecNonQuery("spCompanyDeleteAll");
                }

            }
            catch(Exception exc)
            {
                // Only the exception message is kept, filed in the same row form as the password
                // error above.
                this.appendError(exc.Message, "row", "", "");
            }

           

            // Reached both on success and after a caught exception, so the client can tell them
            // apart only by the appended errors.
            return this.setResponse();
        }

        /// <summary>
        /// Returns one table, companies, holding the key and name of each company with no
        /// OwnerCompanyKey and Locked = 0, sorted by name. The method makes no Admin check of its
        /// own.
        /// </summary>
        public ASObject sendCompanies(ASObject request)
        {
            if (!initRequest(request, false, false))
                return response;

            d.RemoveParameters(false);
            // The SQL is fixed text and no parameters are added after RemoveParameters.
            addTable(d.ExecuteDataTable(CommandType.Text, "Select CompanyKey, CompanyName from tCompany (nolock) Where OwnerCompanyKey is null and Locked = 0 Order By CompanyName"), "companies");

            return this.setResponse();
        }

        /// <summary>
        /// Collects the setup data of the company named by the request's companyKey into a long
        /// series of tables, one query per table, run in the fixed order below. Each query is plain
        /// SQL text with the key appended as a number, and its result goes to addTable under a name
        /// such as Company, GLAccount or Preferences. Nothing is written, and most reads carry the
        /// nolock table hint.
        /// </summary>
        public ASObject sendCompanyDetails(ASObject request)
        {
            if (!initRequest(request, false, false))
                return response;

            // who is built from the request's companyKey entry through OverrideBlank, with 0L
            // given as the default.
            long who = u.OverrideBlank(((Hashtable)parms)["companyKey"], 0L);
            // A key of 0 returns at once through setResponse with no tables added, so a request
            // without a company gets an empty result rather than an error.
            if (who == 0)
                return setResponse();

            string sSql;

            // who is a long, so concatenation writes its decimal digits into the SQL: a key of 42
            // gives "...CompanyKey = 42". Every later fragment that follows the number starts with
            // a space for this reason. Without it the text would read "42order by" and fail to
            // parse.
            sSql = "Select * from tCompany (nolock) Where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Company");


            // Only active security groups are sent, sorted by GroupName.
            sSql = "Select * from tSecurityGroup (nolock) Where Active = 1 And CompanyKey = " + who;
            sSql += " order by GroupName ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "SecurityGroup");


            // GroupRight lists each right assigned to an active group of this company.
            // tRightAssigned rows with EntityType 'Security Group' are matched to a group by
            // EntityKey and to tRight by RightKey. RightGroup and RightKey come back renamed as
            // RightSection and RightID. Because the joins are inner joins, assignments whose group
            // or right is missing drop out.
            sSql = "select sg.SecurityGroupKey, r.RightGroup As RightSection  ";
            sSql += ",r.RightKey As RightID ";
            sSql += "from	tRightAssigned ra (nolock) ";
            sSql += "inner join tSecurityGroup sg (nolock) ";
            sSql += "on sg.SecurityGroupKey = ra.EntityKey ";
            sSql += "inner join tRight r (nolock) on r.RightKey = ra.RightKey ";
            sSql += "where   ra.EntityType = 'Security Group' ";
            sSql += "and sg.Active = 1 And sg.CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "GroupRight");


            // A left self-join gives each account its parent's AccountNumber, so top-level
            // accounts have a null ParentAccountNumber. SQL Server sorts those nulls first, ahead
            // of the children grouped under each parent number.
            sSql = "Select a.AccountNumber ";
            sSql += ",a.AccountName ";
            sSql += ",a.AccountType ";
            sSql += ",a.Rollup ";
            sSql += ",b.AccountNumber As ParentAccountNumber ";
            sSql += "from    tGLAccount a (nolock) ";
            sSql += "left outer join tGLAccount b (nolock) on a.ParentAccountKey = b.GLAccountKey ";
            sSql += "where   a.CompanyKey = " + who;
            sSql += " order by ParentAccountNumber, a.AccountNumber ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "GLAccount");

            // Only the type name is sent, renamed Name and sorted alphabetically.
            sSql = "select ProjectTypeName as Name from tProjectType where CompanyKey = " + who;
            sSql += " order by ProjectTypeName ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "ProjectType");

            // Priorities are sorted by name, while their DisplayOrder column is still sent for the
            // client to use.
            sSql = "SELECT PriorityName, DisplayOrder, Active, IsDefault FROM tTaskPriority (nolock) WHERE CompanyKey = " + who;
            sSql += " ORDER BY PriorityName";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "TaskPriority");

            sSql = "select ReportGroupKey, GroupName As Name, DisplayOrder from tReportGroup (nolock) ";
            sSql += " where CompanyKey = " + who;
            sSql += " order by DisplayOrder ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "ReportGroup");

            sSql = "select TermsDescription AS TermName, DueDays  from tPaymentTerms (nolock) ";
            sSql += " where CompanyKey = " + who;
            sSql += " order by TermsDescription ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Term");


            // isnull turns a missing PositiveOutcome into 0, so the client never receives a null
            // in that column.
            sSql = "select Outcome As Name, isnull(PositiveOutcome, 0) as PositiveOutcome from tLeadOutcome (nolock) ";
            sSql += " where CompanyKey = " + who;
            sSql += " order by Outcome ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "LeadOutCome");

            sSql = "select LeadStageName As Name, DisplayOrder from tLeadStage (nolock) ";
            sSql += " where CompanyKey = " + who;
            sSql += " order by LeadStageName ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "LeadStage");

            // Rows are sorted by DisplayOrder and then Active, so within one display order the
            // rows with the lower Active value come first.
            sSql = "select LeadStatusName As Name, DisplayOrder, Active from tLeadStatus (nolock) ";
            sSql += " where CompanyKey = " + who;
            sSql += " order by DisplayOrder, Active ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "LeadStatus");


            sSql = "select ProjectStatusID, ProjectStatus, DisplayOrder, StatusCategory,  IsActive, TimeActive, ExpenseActive, Locked, OnHold, IncludeInForecast ";
            sSql += " from tProjectStatus  (nolock) ";
            sSql += " where CompanyKey = " + who;
            sSql += " order by DisplayOrder, IsActive ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "ProjectStatusCode");


            sSql = "select ProjectBillingStatusID, ProjectBillingStatus, DisplayOrder ";
            sSql += " from tProjectBillingStatus (nolock) ";
            sSql += " where CompanyKey = " + who;
            sSql += " order by DisplayOrder ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "BillingStatusCode");

            // The left join keeps work types that have no GL account; their AccountNumber comes
            // back null. Rows are sorted by WorkTypeID.
            sSql = "select wt.WorkTypeID, wt.WorkTypeName, gl.AccountNumber ";
            sSql += " from    tWorkType wt (nolock) ";
            sSql += " left outer join tGLAccount gl (nolock) ";
            sSql += " on wt.GLAccountKey = gl.GLAccountKey ";
            sSql += " where wt.CompanyKey = " + who;
            sSql += " order by wt.WorkTypeID ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "WorkType");

            // Service rows replace their work type, GL account and class keys with the readable
            // WorkTypeID, AccountNumber and ClassID. Each join is a left join, so a service
            // missing any of these is still sent, with nulls in those columns.
            sSql = "select s.ServiceCode As Code, s.Description As Name, s.HourlyCost, s.HourlyRate1,  ";
            sSql += " s.HourlyRate2, s.HourlyRate3,  s.HourlyRate4, s.HourlyRate5, wt.WorkTypeID, ";
            sSql += " gl.AccountNumber, c.ClassID ";
            sSql += " from tService s (nolock) ";
            sSql += " left outer join tWorkType wt (nolock) on s.WorkTypeKey = wt.WorkTypeKey ";
            sSql += " left outer join tGLAccount gl (nolock) on s.GLAccountKey = gl.GLAccountKey ";
            sSql += " left outer join tClass c (nolock) on s.ClassKey = c.ClassKey ";
            sSql += " where s.CompanyKey = " + who;
            sSql += " order by s.ServiceCode ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Service");

            sSql = "select TimeRateSheetKey, RateSheetName from tTimeRateSheet (nolock) ";
            sSql += " where CompanyKey = " + who;
            sSql += " order by RateSheetName ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "TimeRateSheet");

            // The same item query runs three times and differs only in its ItemType filter: 0 goes
            // to Item, 3 to ExpenseReceiptItem, and 1 or 2 to MediaItem, so items of any other
            // type appear in none of the tables. The expense and sales account keys both join
            // tGLAccount, under the aliases gl and gl2, and the second comes back as
            // SalesAccountNumber.
            sSql = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, ";
            sSql += " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, ";
            sSql += " 	gl.AccountNumber, wt.WorkTypeID, ";
            sSql += " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID ";
            sSql += " from tItem i (nolock) ";
            sSql += " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey ";
            sSql += " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey ";
            sSql += " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey ";
            sSql += " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey ";
            sSql += " where i.CompanyKey = " + who;
            sSql += " and i.ItemType = 0 ";
            sSql += " order by i.ItemID ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Item");

            sSql = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, ";
            sSql += " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, ";
            sSql += " 	gl.AccountNumber, wt.WorkTypeID, ";
            sSql += " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID ";
            sSql += " from tItem i (nolock) ";
            sSql += " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey ";
            sSql += " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey ";
            sSql += " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey ";
            sSql += " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey ";
            sSql += " where i.CompanyKey = " + who;
            sSql += " and i.ItemType = 3 ";
            sSql += " order by i.ItemID ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "ExpenseReceiptItem");

            sSql = "select i.ItemID, i.ItemType, i.ItemName, i.UnitCost, ";
            sSql += " 	i.UnitDescription, i.QuantityOnHand, i.UnitRate, i.Markup, ";
            sSql += " 	gl.AccountNumber, wt.WorkTypeID, ";
            sSql += " 	gl2.AccountNumber As SalesAccountNumber, c.ClassID ";
            sSql += " from tItem i (nolock) ";
            sSql += " 	left outer join tGLAccount gl (nolock) on i.ExpenseAccountKey = gl.GLAccountKey ";
            sSql += " 	left outer join tGLAccount gl2 (nolock) on i.SalesAccountKey = gl2.GLAccountKey ";
            sSql += " 	left outer join tWorkType wt (nolock) on i.WorkTypeKey = wt.WorkTypeKey ";
            sSql += " 	left outer join tClass c (nolock) on i.ClassKey = c.ClassKey ";
            sSql += " where i.CompanyKey = " + who;
            // ItemType 1 and ItemType 2 share this one table.
            sSql += " and i.ItemType in (1, 2) ";
            sSql += " order by i.ItemID ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "MediaItem");

            // Only template projects are sent, and of those only the ones whose TemplateActive is
            // 1 or null, because ISNULL treats a null as active. The project type name is added
            // through a left join.
            sSql = "select p.*, pt.ProjectTypeName";
            sSql += " from tProject p (nolock) ";
            sSql += " left outer join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey ";
            sSql += " left outer join tProjectType pt (nolock) on p.ProjectTypeKey = pt.ProjectTypeKey ";
            sSql += " where p.CompanyKey = " + who;
            sSql += " and p.Template = 1 and ISNULL(p.TemplateActive, 1) = 1 ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Project");

            // Tasks of the company's template projects are sent with their project's
            // ProjectNumber. Two left self-joins add the TaskIDs of the summary and budget tasks.
            // Ordering by SummaryTaskKey puts tasks with a null summary key first.
            sSql = "select t.*, p.ProjectNumber, t2.TaskID As SummaryTaskID, t3.TaskID As BudgetTaskID, wt.WorkTypeID  ";
            sSql += " from tTask t (nolock) ";
            sSql += " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey ";
            sSql += " left outer join tTask t2 (nolock) on t.SummaryTaskKey = t2.TaskKey ";
            sSql += " left outer join tTask t3 (nolock) on t.BudgetTaskKey = t3.TaskKey ";
            sSql += " left outer join tWorkType wt (nolock) on t.WorkTypeKey = wt.WorkTypeKey ";
            sSql += " where p.CompanyKey = " + who;
            sSql += " and p.Template = 1 ";
            sSql += " order by t.SummaryTaskKey ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Task");

            // Predecessor rows are reached through their task's project, so only links whose
            // TaskKey belongs to one of this company's template projects are sent.
            sSql = "select tp.* ";
            sSql += " from tTaskPredecessor tp (nolock) ";
            sSql += " inner join tTask t (nolock) on tp.TaskKey = t.TaskKey ";
            sSql += " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey ";
            sSql += " where p.CompanyKey = " + who;
            sSql += " and p.Template = 1 ";

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "TaskPredecessor");

            // Preferences returns the company's tPreference rows with the payment terms
            // description. For each of twenty-four account key columns, a scalar subquery turns
            // the key into its AccountNumber. A key that is null or matches no account gives null
            // in that column.
            sSql = "select tPreference.*, pt.TermsDescription ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultARAccountKey) as DefaultARAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultSalesAccountKey) as DefaultSalesAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultAPAccountKey) as DefaultAPAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultExpenseAccountKey) as DefaultExpenseAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DefaultCashAccountKey) as DefaultCashAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WriteOffAccountKey) as WriteOffAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.AdvBillAccountKey) as AdvBillAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.UnappliedCashAccountKey) as UnappliedCashAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.UnappliedPaymentAccountKey) as UnappliedPaymentAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.DiscountAccountKey) as DiscountAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborAssetAccountKey) as WIPLaborAssetAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborIncomeAccountKey) as WIPLaborIncomeAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPLaborWOAccountKey) as WIPLaborWOAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseAssetAccountKey) as WIPExpenseAssetAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseIncomeAccountKey) as WIPExpenseIncomeAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPExpenseWOAccountKey) as WIPExpenseWOAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPMediaAssetAccountKey) as WIPMediaAssetAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPMediaWOAccountKey) as WIPMediaWOAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.LaborOverUnderAccountKey) as LaborOverUnderAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPVoucherAssetAccountKey) as WIPVoucherAssetAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.WIPVoucherWOAccountKey) as WIPVoucherWOAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.ExpenseOverUnderAccountKey) as ExpenseOverUnderAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.POAccruedExpenseAccountKey) as POAccruedExpenseAccountNumber ";
            sSql += " ,(Select AccountNumber from tGLAccount (nolock) Where tGLAccount.GLAccountKey = tPreference.POPrebillAccrualAccountKey) as POPrebillAccrualAccountNumber ";
            sSql += " from tPreference (nolock) " ;
            // The left join keeps a preference row even when it has no matching payment terms.
            sSql += " left outer join tPaymentTerms pt (nolock) on tPreference.PaymentTermsKey = pt.PaymentTermsKey ";
            sSql += " where tPreference.CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Preferences");

            // The next several tables send whole rows of company-scoped settings tables, with no
            // added filter or ordering.
            sSql = "select * ";
            sSql += " from tTimeOption (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "TimeOptions");

            sSql = "select * ";
            sSql += " from tCompanyType (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "CompanyType");
            
            sSql = "select * ";
            sSql += " from tCalendarType (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "CalendarType");

            sSql = "select * ";
            sSql += " from tCalendarResource (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "CalendarResource");

            // The inner join keeps only specialties whose skill exists. Rows are sorted by skill
            // name and then by specialty name.
            sSql = "select ss.*, s.SkillName ";
            sSql += " from tSkillSpecialty ss (nolock) ";
            sSql += " inner join tSkill s (nolock) on s.SkillKey = ss.SkillKey ";
            sSql += " where companyKey = " + who;
            sSql += "  order by s.SkillName, ss.SpecialtyName " ;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Skill");

            // PayableGLAccountKey is turned into PayableAccountNumber through a left join, so a
            // tax rate without that account still appears.
            sSql = "select st.*, gl.AccountNumber as PayableAccountNumber";
            sSql += " from tSalesTax st (nolock) ";
            sSql += " left outer join tGLAccount gl (nolock) on st.PayableGLAccountKey = gl.GLAccountKey ";
            sSql += " where st.CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "SalesTaxRate");

            sSql = "select * ";
            sSql += " from tCheckMethod (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "CheckMethod");

            sSql = "select * ";
            sSql += " from tWriteOffReason (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "WriteOffReason");

            sSql = "select * ";
            sSql += " from tInvoiceTemplate (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "InvoiceTemplate");

            sSql = "select * ";
            sSql += " from tEstimateTemplate (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "EstimateTemplate");

            sSql = "select * ";
            sSql += " from tMediaMarket (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "MediaMarket");


            // CustomFieldRefresh runs once for each of these seventeen names, each time with the
            // same company key, between the MediaMarket and POTypes tables.
            this.CustomFieldRefresh(who, "Spec");
            this.CustomFieldRefresh(who, "PO_Header");
            this.CustomFieldRefresh(who, "PO_Detail");
            this.CustomFieldRefresh(who, "RequestDef");

            this.CustomFieldRefresh(who, "General");
            this.CustomFieldRefresh(who, "Company");
            this.CustomFieldRefresh(who, "Contact");
            this.CustomFieldRefresh(who, "Employees");

            this.CustomFieldRefresh(who, "Project");
            this.CustomFieldRefresh(who, "Activity");

            this.CustomFieldRefresh(who, "Campaign");
            this.CustomFieldRefresh(who, "Forms");
            this.CustomFieldRefresh(who, "Lead");

            this.CustomFieldRefresh(who, "Retainer");
            this.CustomFieldRefresh(who, "Deliverable");
            this.CustomFieldRefresh(who, "DeliverableType");
            this.CustomFieldRefresh(who, "ChangeDef");


            sSql = "select * from tPurchaseOrderType (nolock) ";
            sSql += " where CompanyKey = " + who;

            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "POTypes");

            sSql = "select * from tStringCompany (NOLOCK) where CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "StringCompany");

            sSql = "select * from tCheckFormat (NOLOCK) where CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "CheckFormat");

            // Only active revision reasons are sent.
            sSql = "select * from tMediaRevisionReason (NOLOCK) where Active = 1 And CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "MediaRevisionReason");

            // A layout must be active and have no TESTING in its name. Because UPPER is applied
            // first, the test ignores case, so a name containing "Testing" is also left out.
            sSql = "select * from tLayout (NOLOCK) where CompanyKey = " + who;
            sSql += " and Active = 1 ";
            sSql += " and UPPER(LayoutName) not like '%TESTING%' ";
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Layout");

            // LayoutReport, LayoutSection and LayoutItems repeat the Layout filter on the parent
            // tLayout row, so every child row sent belongs to a layout that is also in the Layout
            // table. Each child row also carries its LayoutName.
            sSql = "select l.LayoutName ";
            sSql += "	  ,b.* ";
            sSql += "from   tLayout l (nolock) ";
            sSql += "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey ";
            sSql += "where l.CompanyKey = " + who;
            sSql += " and l.Active = 1 ";
            sSql += " and UPPER(l.LayoutName) not like '%TESTING%' ";
            sSql += " order by l.LayoutName , b.Entity ";
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "LayoutReport");

            // Sections are reached through their layout report and sorted by layout name, report
            // key and ElementID; the items query below does the same.
            sSql = "select l.LayoutName ";
            sSql += "	  ,c.* ";
            sSql += "from   tLayout l (nolock) ";
            sSql += "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey ";
            sSql += "inner join tLayoutSection c (nolock) on b.LayoutReportKey = c.LayoutReportKey ";
            sSql += "where l.CompanyKey = " + who;
            sSql += " and l.Active = 1 ";
            sSql += " and UPPER(l.LayoutName) not like '%TESTING%' ";
            sSql += " order by l.LayoutName , c.LayoutReportKey, c.ElementID ";
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "LayoutSection");

            sSql = "select l.LayoutName ";
            sSql += "	  ,c.* ";
            sSql += "from   tLayout l (nolock) ";
            sSql += "inner join tLayoutReport b (nolock) on l.LayoutKey = b.LayoutKey ";
            sSql += "inner join tLayoutItems c (nolock) on b.LayoutReportKey = c.LayoutReportKey ";
            sSql += "where l.CompanyKey = " + who;
            sSql += " and l.Active = 1 ";
            sSql += " and UPPER(l.LayoutName) not like '%TESTING%' ";
            sSql += " order by l.LayoutName , c.LayoutReportKey, c.ElementID ";
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "LayoutItems");

            sSql = "SELECT * ";
            sSql += "FROM tRequestDef (nolock) ";
            sSql += "WHERE CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "RequestDef");

            // Specs are reached through their tRequestDef row, matched by RequestDefKey.
            sSql = "SELECT rds.* ";
            sSql += "FROM tRequestDefSpec rds (nolock) ";
            sSql += "INNER JOIN tRequestDef rd (nolock) ON rd.RequestDefKey = rds.RequestDefKey ";
            sSql += "WHERE CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "RequestDefSpec");

            // ReportType splits tReport across two tables. Type 3 goes to Graphs with a fixed
            // column list, and types below 3 go to Reports with every column. Rows with a type
            // above 3 appear in neither.
            sSql = "Select ViewKey, Name, ReportHeading1, ReportHeading1Align, ReportID, Description, XPos, YPos, Width, Height, DisplayType, TabName, XAxisLabel, YAxisLabel, MaxItemCount, DataTargetUpper, DataTargetLower, FieldDefinition, ConditionDefinition ";
            sSql += "from tReport (NOLOCK) Where ReportType = 3 And CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Graphs");

            sSql = "Select * from tReport (NOLOCK) Where ReportType < 3 And CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Reports");

            // ReportSecurity lists the security groups linked to each report of type below 3, with
            // each group's name. Inner joins drop links whose report or group is missing.
            sSql = "select rg.ReportKey, rg.SecurityGroupKey, sg.GroupName from tRptSecurityGroup rg ";
            sSql += "inner join tReport r on r.ReportKey = rg.ReportKey inner join tSecurityGroup sg on sg.SecurityGroupKey = rg.SecurityGroupKey ";
            sSql += "Where r.CompanyKey = " + who + " and r.ReportType < 3 ";
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "ReportSecurity");

            // tAppMenu.EntityKey is joined to a security group, so only menus tied to an existing
            // group are sent, each with that group's GroupName.
            sSql = "select m.*, sg.GroupName from tAppMenu m inner join tSecurityGroup sg on m.EntityKey = sg.SecurityGroupKey Where m.CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "Menus");

            sSql = "SELECT * FROM tPaymentType (nolock) WHERE CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "PaymentType");

            sSql = "SELECT * FROM tEmailTemplate (nolock) WHERE CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "EmailTemplate");

            // Sections are reached through their template, so only sections of this company's
            // email templates are sent.
            sSql = "SELECT ets.* ";
            sSql += "FROM tEmailTemplateSection ets (nolock) ";
            sSql += "INNER JOIN tEmailTemplate et (nolock) ON ets.EmailTemplateKey = et.EmailTemplateKey ";
            sSql += "WHERE et.CompanyKey = " + who;
            addTable(d.ExecuteDataTable(CommandType.Text, sSql), "EmailTemplateSection");


            // Every table added above goes back in this one response.
            return setResponse();
        }

    }
}
