/*
 * Seeds a company's setup data (lead stages, statuses and outcomes, report groups, GL accounts,
 * time rate sheets, template projects with tasks and predecessors, custom field definitions,
 * company strings, request definitions and payment types) by running stored procedures through the
 * shared data helper d. Each method first clears d's parameters, then binds its arguments, plus
 * companyKey and userKey where needed, and runs one procedure or, for rate sheet details, one SQL
 * statement. Several methods read the new row's key from the @oIdentity output and return it, so
 * calls can be chained. A new rate sheet key feeds InsertTimeRateSheetDetail, task keys feed
 * InsertTaskPredecessor, and a request definition key feeds InsertRequestDefSpec. Report group
 * keys are recorded in reportGroupKeymap, and GL account errors other than duplicate keys are
 * gathered in msbStatus instead of being thrown.
 */
#define TRACE

using System;
using System.Data;
using System.Data.SqlClient;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using System.Web;
using Chilkat;

namespace MELVOTRO.Modules.Admin
{
    public partial class LoadSettings : RemoteObjectHandler
    {

        /// <summary>
        /// Adds a lead stage only when the company has no stage with that name yet, so running the
        /// load twice leaves one row per name. No key is returned, and an existing stage is left
        /// unchanged, including its display order.
        /// </summary>
        protected void InsertLeadStage(string sLeadStageName, long lDisplayOrder)
        {
            // Get any duplicate Lead Stage
            d.RemoveParameters(false);
            // The lookup binds untyped parameters, while the insert below binds typed ones with
            // explicit sizes, so each block needs its own parameter list.
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@LeadStageName", u.OverrideBlank(sLeadStageName, ""));
            DataTable dt = d.ExecuteDataTable("sptLeadStageGetByName");

            // Any returned row counts as a duplicate. The insert runs only when the by-name lookup
            // comes back empty.
            if (dt.Rows.Count == 0)
            {
                // Clearing again is required because the lookup's @CompanyKey and @LeadStageName
                // would otherwise still be bound when the insert parameters are added.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
                d.AddParameter("@LeadStageName", SqlDbType.VarChar, 200, sLeadStageName);
                d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder);
                // New stages always start with a default probability of zero; the caller has no
                // way to set it here.
                d.AddParameter("@DefaultProbability", d.ZeroValue);
                // The identity output is bound because the insert procedure expects it, but the
                // value is never read, so callers cannot learn the new stage key from this method.
                d.AddIdentity("@oIdentity");

                d.ExecNonQuery("sptLeadStageInsert");
            }
        }

        /// <summary>
        /// Works the same way as InsertLeadStage but for lead statuses, and also passes an Active
        /// flag. The insert is skipped when a status with the same name already exists for the
        /// company.
        /// </summary>
        protected void InsertLeadStatus(string sLeadStatusName, long lDisplayOrder, long lActive)
        {
            // Get any duplicate Lead Status
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@LeadStatusName", u.OverrideBlank(sLeadStatusName, ""));
            DataTable dt = d.ExecuteDataTable("[sptLeadStatusGetByName]");

            if (dt.Rows.Count == 0)
            {
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
                d.AddParameter("@LeadStatusName", SqlDbType.VarChar, 200, sLeadStatusName);
                d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder);
                // lActive is sent as a TinyInt, so only values from 0 to 255 fit; 1 and 0 are the
                // values a flag would normally carry.
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, lActive);
                d.AddIdentity("@oIdentity");

                d.ExecNonQuery("sptLeadStatusInsert");
            }
        }

        /// <summary>
        /// Unlike stages and statuses, no duplicate lookup runs first, so each call attempts an
        /// insert. Whether a repeated outcome name is rejected depends entirely on
        /// sptLeadOutcomeInsert.
        /// </summary>
        protected void InsertLeadOutcome(string sOutcome, int positiveOutcome)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
            d.AddParameter("@Outcome", SqlDbType.VarChar, 200, sOutcome);
            d.AddParameter("@PositiveOutcome", SqlDbType.TinyInt, positiveOutcome);
            d.AddIdentity("@oIdentity");

            d.ExecNonQuery("sptLeadOutcomeInsert");
        }

        /// <summary>
        /// Creates a report group and remembers how the caller's GroupKey maps to the key the
        /// database assigned. GroupType is always zero here.
        /// </summary>
        protected void InsertReportGroups(long GroupKey, string sGroupName, long lDisplayOrder)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
            d.AddParameter("@GroupName", SqlDbType.VarChar, 300, sGroupName);
            d.AddParameter("@GroupType", d.ZeroValue);
            d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, lDisplayOrder);
            d.AddIdentity("@oIdentity");

            d.ExecNonQuery("sptReportGroupInsert");

            // The identity is read after ExecNonQuery has filled the output parameter. For
            // example, a source group 12 that is inserted as row 4031 leaves reportGroupKeymap[12]
            // = 4031, which lets references to group 12 be translated to the new key.
            reportGroupKeymap[GroupKey] = d.GetIdentity("@oIdentity");
        }

        /// <summary>
        /// Loads one GL account for the company. Duplicate keys are tolerated, so the same chart of
        /// accounts can be loaded more than once without stopping the run.
        /// </summary>
        protected void InsertGLAccount(string sAccountNumber, string sAccountName, long lType, int iRollup, string sParentAccountNumber)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
            d.AddParameter("@AccountNumber", SqlDbType.VarChar, 100, sAccountNumber);
            d.AddParameter("@AccountName", SqlDbType.VarChar, 200, sAccountName);
            d.AddParameter("@AccountType", SqlDbType.Int, 16, lType);
            d.AddParameter("@Rollup", SqlDbType.TinyInt, 16, iRollup);
            // An empty parent number becomes DBNull, which marks a top-level account.
            // sParentAccountNumber must not be null, because reading Length on null throws before
            // any database call is made.
            if (sParentAccountNumber.Length == 0) {
                d.AddParameter("@ParentAccountNumber", SqlDbType.VarChar, 100, DBNull.Value);
            }
            else {
                d.AddParameter("@ParentAccountNumber", SqlDbType.VarChar, 100, sParentAccountNumber);
            }
            // The description is never supplied by the caller and is always stored as NULL.
            d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value);

            // SQL Server error 2627 is a PRIMARY KEY or UNIQUE constraint violation, and 2601 is a
            // duplicate key in a unique index. Both are swallowed, so an account that already
            // exists is skipped without any message.
            try {
                d.ExecNonQuery("spLoadStandardGLAccount");
            }
            catch (System.Data.SqlClient.SqlException ex) when (ex.Number == 2627 || ex.Number == 2601)
            {
            }
            catch (Exception ex)
            {
                // Any other failure is written into msbStatus as an HTML line with the account
                // number, for example "<br>GL Account 4000 Error: ...". Processing then continues
                // with the next call instead of aborting.
                msbStatus.Append("<br>GL Account " + sAccountNumber + " Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Returns the new rate sheet key, or -1 when a sheet with that name already exists for the
        /// company. A caller must check for -1 before passing the result to
        /// InsertTimeRateSheetDetail, or the detail rows would carry key -1.
        /// </summary>
        protected long InsertTimeRateSheet(string sTimeRateSheetName)
        {
            // Get any duplicate Time Rate Sheet
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@RateSheetName", u.OverrideBlank(sTimeRateSheetName, ""));
            DataTable dt = d.ExecuteDataTable("sptTimeRateSheetGetByRateSheetName");

            if (dt.Rows.Count > 0)
            {
                // The existing sheet's key is not returned, so a caller cannot tell which sheet
                // already holds that name.
                return -1;
            }

            d.RemoveParameters(false);
            d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, sTimeRateSheetName);
            d.AddParameter("@CompanyKey",SqlDbType.Int, 16, companyKey);
            // The flag is passed through a shorter overload with no size argument, unlike the
            // typed parameters around it.
            d.AddParameter("@Active", SqlDbType.TinyInt, 1);
            d.AddIdentity("@oIdentity");

            d.ExecNonQuery("sptTimeRateSheetInsert");
            // Valid only after ExecNonQuery has run, since that call is what fills the @oIdentity
            // output.
            return d.GetIdentity("@oIdentity");
        }

        /// <summary>
        /// Copies the company's service rates into the given rate sheet with one INSERT ... SELECT
        /// statement, adding one detail row for each tService row of the company, with its four
        /// hourly rates.
        /// </summary>
        protected void InsertTimeRateSheetDetail(long lTimeRateSheetKey)
        {
            // Parameters are cleared even though the text command binds none, so nothing left over
            // from an earlier procedure call is sent with the statement.
            d.RemoveParameters(false);

            // Insert a row for each service line
            string sSQL = "insert tTimeRateSheetDetail (TimeRateSheetKey, ServiceKey, ";
            sSQL += "HourlyRate1, HourlyRate2, HourlyRate3, HourlyRate4) ";

            // Both keys are numeric and are written straight into the SQL text. For sheet 57 and
            // company 3 the statement ends "select 57, ServiceKey, ... from tService (nolock)
            // where CompanyKey = 3".
            sSQL = sSQL + "select " + lTimeRateSheetKey.ToString() + ", ServiceKey, ";

            sSQL += "HourlyRate1, HourlyRate2, HourlyRate3, HourlyRate4 ";
            // The nolock hint makes SQL Server read tService without shared locks, so the copy
            // does not wait on writers but can pick up uncommitted rows.
            sSQL += "	from tService (nolock) ";
            sSQL = sSQL + "where  CompanyKey = " + companyKey.ToString();

            // If the company has no services, the SELECT returns nothing and the sheet is left
            // without any detail rows; no error is raised.
            d.ExecNonQuery(CommandType.Text, sSQL, true);

        }

        /// <summary>
        /// Loads a project with status TEMPLATE and returns the procedure's return value as an
        /// object, not an identity. Tasks refer to the project by number, so it has to exist before
        /// InsertTask is called for that project number.
        /// </summary>
        protected object InsertProject(string sProjectName, string sProjectNumber, string sProjectType,
            int iGetRateFrom, decimal cHourlyRate, int iOverrideRate, int iNonBillable,
            string sStartDate, string sCompleteDate,
            int iWorkMon, int iWorkTue, int iWorkWed, int iWorkThur, int iWorkFri, int iWorkSat, int iWorkSun)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
            d.AddParameter("@ProjectName", sProjectName);
            // The short name is the first 25 characters of the project name. A 40-character name
            // is cut to its first 25, and a 10-character name passes unchanged. A null name throws
            // here.
            d.AddParameter("@ProjectShortName", SqlDbType.VarChar, 25, sProjectName.Substring(0, (int)Math.Min(25, sProjectName.Length)));
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, sProjectNumber);
            // Values that may be blank go through u.DBValue, while client, office, account
            // manager, rate sheet and notes fields are always sent as NULL.
            d.AddParameter("@ProjectType", SqlDbType.VarChar, 100, u.DBValue(sProjectType));
            d.AddParameter("@ClientID", SqlDbType.VarChar, 50, DBNull.Value);
            d.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 50, DBNull.Value);

            d.AddParameter("@GetRateFrom", SqlDbType.Int, 16, u.DBValue(iGetRateFrom));
            d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.DBValue(cHourlyRate));
            d.AddParameter("@RateSheet", SqlDbType.VarChar, 100, DBNull.Value);
            d.AddParameter("@OverrideRate", SqlDbType.Int, 16, u.DBValue(iOverrideRate));
            d.AddParameter("@NonBillable", SqlDbType.Int, 16, u.DBValue(iNonBillable));

            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, u.DBValue(sStartDate));
            d.AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, u.DBValue(sCompleteDate));

            d.AddParameter("@WorkMon", SqlDbType.Int, 16, u.DBValue(iWorkMon));
            d.AddParameter("@WorkTue", SqlDbType.Int, 16, u.DBValue(iWorkTue));
            d.AddParameter("@WorkWed", SqlDbType.Int, 16, u.DBValue(iWorkWed));
            d.AddParameter("@WorkThur", SqlDbType.Int, 16, u.DBValue(iWorkThur));
            d.AddParameter("@WorkFri", SqlDbType.Int, 16, u.DBValue(iWorkFri));
            // Saturday and Sunday use the two-argument DBValue overload with 0, while the weekday
            // flags use the one-argument form.
            d.AddParameter("@WorkSat", SqlDbType.Int, 16, u.DBValue(iWorkSat, 0));
            d.AddParameter("@WorkSun", SqlDbType.Int, 16, u.DBValue(iWorkSun, 0));

            d.AddParameter("@Office", SqlDbType.VarChar, 200, DBNull.Value);
            d.AddParameter("@AccountManagerID", SqlDbType.VarChar, 50, DBNull.Value);   // This should be updateable as a client custom field
            // Closed is always zero, so every project loaded here starts open.
            d.AddParameter("@Closed", d.ZeroValue);

            d.AddParameter("@ProjectStatusID", SqlDbType.VarChar, 30, "TEMPLATE");
            d.AddParameter("@ProjectBillingStatusID", SqlDbType.VarChar, 30, DBNull.Value);
            d.AddParameter("@StatusNotes", SqlDbType.VarChar, 100, DBNull.Value);
            d.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, DBNull.Value);

            /*
             * It is up to the data entry person to load a template project with this stored procedure. All of the template
             * project tasks can then be inserted into the project
             */

            d.ExecNonQuery("spLoadStandardProject");
            return d.ReturnValue;
        }

        
        /// <summary>
        /// Loads one task into the project identified by sProjectNumber and returns the new task
        /// key. Summary and budget tasks are given as task ID strings rather than keys. The
        /// returned keys are what InsertTaskPredecessor needs, so both tasks in a dependency must
        /// be inserted before the link between them.
        /// </summary>
        private long InsertTask(string sProjectNumber, string sTaskID, string sTaskName, string sDescription, int iTaskType, string sSummaryTaskID, decimal cHourlyRate, decimal dMarkup, int iShowDescOnEst, int iTaxable, int iTaxable2,
            string sWorkTypeID, string sBaseStart, string sBaseComplete, string sPlanStart, string sPlanComplete, long lPlanDuration, string sActStart, string sActComplete, int iPercComp, int iTaskConstraint, int iScheduleTask, int iMoneyTask, string sBudgetTaskID, int iTrackBudget, int iHideFromClient, int iAllowAnyone, string sConstraintDate, int iWorkAnyDay, int iProjectOrder, int iDisplayOrder, int iTaskLevel, long lTaskPriorityKey, int iPercCompSeparate)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, u.DBValue(sProjectNumber));
            // TaskID is the only identifier bound untyped, so its SQL type and size are inferred
            // from the value.
            d.AddParameter("@TaskID", u.DBValue(sTaskID));
            d.AddParameter("@SummaryTaskID", SqlDbType.VarChar, 30, u.DBValue(sSummaryTaskID));
            d.AddParameter("@BudgetTaskID", SqlDbType.VarChar, 30, u.DBValue(sBudgetTaskID));
            d.AddParameter("@WorkTypeID", SqlDbType.VarChar, 100, u.DBValue(sWorkTypeID));
            d.AddParameter("@TaskName", SqlDbType.VarChar, 300, u.DBValue(sTaskName));
            d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(sDescription));
            d.AddParameter("@TaskType", SqlDbType.SmallInt, 16, u.DBValue(iTaskType));
            d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.DBValue(cHourlyRate));
            // Markup goes through AddParameterDec instead of the typed AddParameter overload used
            // for the other numeric fields.
            d.AddParameterDec("@Markup", u.DBValue(dMarkup));
            d.AddParameter("@ShowDescOnEst", SqlDbType.TinyInt, 16, u.DBValue(iShowDescOnEst));
            d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(iTaxable));
            d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(iTaxable2));
            d.AddParameter("@BaseStart", SqlDbType.SmallDateTime, 16, u.DBValue(sBaseStart));
            d.AddParameter("@BaseComplete", SqlDbType.SmallDateTime, 16, u.DBValue(sBaseComplete));
            d.AddParameter("@PlanStart", SqlDbType.SmallDateTime, 16, u.DBValue(sPlanStart));
            d.AddParameter("@PlanComplete", SqlDbType.SmallDateTime, 16, u.DBValue(sPlanComplete));
            d.AddParameter("@PlanDuration", SqlDbType.Int, 16, u.DBValue(lPlanDuration));
            d.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, u.DBValue(sActStart));
            d.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, u.DBValue(sActComplete));
            d.AddParameter("@TaskConstraint", SqlDbType.SmallInt, 16, u.DBValue(iTaskConstraint));
            // Comments are never taken from the caller and are always NULL.
            d.AddParameter("@Comments", SqlDbType.VarChar, 1000, DBNull.Value);
            d.AddParameter("@ScheduleTask", SqlDbType.TinyInt, 16, u.DBValue(iScheduleTask));
            d.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, u.DBValue(iTrackBudget));
            d.AddParameter("@MoneyTask", SqlDbType.TinyInt, 16, u.DBValue(iMoneyTask));
            d.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, u.DBValue(iHideFromClient));
            d.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, u.DBValue(iAllowAnyone));
            d.AddParameter("@ConstraintDate", SqlDbType.SmallDateTime, 16, u.DBValue(sConstraintDate));
            d.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, u.DBValue(iWorkAnyDay));
            d.AddParameter("@ProjectOrder", SqlDbType.SmallInt, 16, u.DBValue(iProjectOrder));
            d.AddParameter("@DisplayOrder", SqlDbType.SmallInt, 16, u.DBValue(iDisplayOrder));
            d.AddParameter("@TaskLevel", SqlDbType.SmallInt, 16, u.DBValue(iTaskLevel));
            d.AddParameter("@TaskPriorityKey", SqlDbType.Int, 16, u.DBValue(lTaskPriorityKey));
            d.AddParameter("@PercCompSeparate", SqlDbType.SmallInt, 16, u.DBValue(iPercCompSeparate));

            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("spLoadStandardTask");
            // The key comes from the @oIdentity output bound just before the call, and it is
            // available only after spLoadStandardTask has run.
            return d.GetIdentity("@oIdentity");
        }

        /// <summary>
        /// Links two task keys returned by InsertTask with a dependency type and lag, and returns
        /// the key of the new link row.
        /// </summary>
        private long InsertTaskPredecessor(long lTaskKey, long lPredecessorKey, string sType, long lLag)
        {
            d.RemoveParameters(false);
            d.AddParameter("@TaskKey", SqlDbType.Int, 16, lTaskKey);
            d.AddParameter("@PredecessorKey", SqlDbType.Int, 16, lPredecessorKey);
            // The type text is limited to 10 characters by the parameter size.
            d.AddParameter("@Type", SqlDbType.VarChar, 10, u.DBValue(sType));
            d.AddParameter("@Lag", SqlDbType.Int, 16, u.DBValue(lLag));

            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("sptTaskPredecessorInsert");
            return d.GetIdentity("@oIdentity");
        }


        /// <summary>
        /// Creates a custom field definition for the given owner entity and returns its key.
        /// Mapping and conditional display settings are always empty: MapTo and the DisplayWhen
        /// fields are NULL and DisplayViewMode is zero.
        /// </summary>
        private long InsertFieldDef(long lOwnerEntityKey, string sAssociatedEntity, string sFieldName, string sDescription,
            int iDisplayType, string sCaption, string sHint, long lSize, long lMinSize, long lMaxSize, long lTextRows, string sValueList, 
            int iRequired, int iActive, int iOnlyAuthorEdit)
        {
            d.RemoveParameters(false);
            d.AddParameter("@OwnerEntityKey", SqlDbType.Int, 16, u.DBValue(lOwnerEntityKey));
            d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, u.DBValue(sAssociatedEntity));
            d.AddParameter("@FieldName", SqlDbType.VarChar, 75, u.DBValue(sFieldName));
            d.AddParameter("@Description", SqlDbType.VarChar, 300, u.DBValue(sDescription));
            d.AddParameter("@DisplayType", SqlDbType.SmallInt, 16, u.DBValue(iDisplayType));
            d.AddParameter("@Caption", SqlDbType.VarChar, 75, u.DBValue(sCaption));
            d.AddParameter("@Hint", SqlDbType.VarChar, 300, u.DBValue(sHint));
            d.AddParameter("@Size", SqlDbType.Int, 16, u.DBValue(lSize));
            d.AddParameter("@MinSize", SqlDbType.Int, 16, u.DBValue(lMinSize));
            d.AddParameter("@MaxSize", SqlDbType.Int, 16, u.DBValue(lMaxSize));
            d.AddParameter("@TextRows", SqlDbType.Int, 16, u.DBValue(lTextRows));
            d.AddParameter("@ValueList", SqlDbType.VarChar, 4000, u.DBValue(sValueList));
            d.AddParameter("@Required", SqlDbType.TinyInt, 16, u.DBValue(iRequired));
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(iActive));
            d.AddParameter("@OnlyAuthorEdit", SqlDbType.TinyInt, 16, u.DBValue(iOnlyAuthorEdit));
            d.AddParameter("@MapTo", SqlDbType.Int, 16, DBNull.Value);
            d.AddParameter("@DisplayViewMode", d.ZeroValue);
            d.AddParameter("@DisplayWhen", SqlDbType.TinyInt, 16, DBNull.Value);
            d.AddParameter("@DisplayWhenFieldDefKey", SqlDbType.TinyInt, 16, DBNull.Value);
            d.AddParameter("@DisplayWhenValue", DBNull.Value);
            // The identity is bound as an explicit Int output here instead of through AddIdentity,
            // and GetIdentity still reads it by the same name.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
            d.ExecNonQuery("spCF_tFieldDefInsert");
            return d.GetIdentity("@oIdentity");
        }

        /// <summary>
        /// Writes company-specific singular, plural and drop-down strings for one string ID. Unlike
        /// most methods here, it takes the company key as an argument instead of using companyKey.
        /// </summary>
        private void InsertStringCompany(long lCompanyKey, string sStringID, string sStringSingular, string sStringPlural, string sStringDropDown)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey);
            d.AddParameter("@StringID", SqlDbType.VarChar, 50, sStringID);
            // An empty string becomes NULL, and any other value is sent whole, since Substring(0,
            // Length) returns the full string. The arguments must not be null, because reading
            // Length on null throws.
            if (sStringSingular.Length > 0)
                d.AddParameter("@StringSingular", SqlDbType.VarChar, 500, sStringSingular.Substring(0, sStringSingular.Length));
            else
                d.AddParameter("@StringSingular", SqlDbType.VarChar, 500, DBNull.Value);

            if (sStringPlural.Length > 0)
                d.AddParameter("@StringPlural", SqlDbType.VarChar, 500, sStringPlural.Substring(0, sStringPlural.Length));
            else
                d.AddParameter("@StringPlural", SqlDbType.VarChar, 500, DBNull.Value);

            if (sStringDropDown.Length > 0)
                d.AddParameter("@StringDropDown", SqlDbType.VarChar, 4000, sStringDropDown.Substring(0, sStringDropDown.Length));
            else
                d.AddParameter("@StringDropDown", SqlDbType.VarChar, 4000, DBNull.Value);

            d.ExecNonQuery("sptStringCompanyInsert");
        }

        /// <summary>
        /// Creates a request definition tied to a field set and returns its key, which
        /// InsertRequestDefSpec then takes as lRequestDefKey.
        /// </summary>
        private long InsertRequestDef(string sRequestName, long lFieldSetKey, string sRequestPrefix, string sProjectDescription,
            string sDescription, long lNextRequestNum, int iDisplayProjectFields, int iRequireProjectName, int iRequesterToProjectTeam, int iActive,
            int lMinDays, int iDisplayCampaign, int iSendConfirmation, string sConfirmationMessage, int iPrintSpecOnSeparatePages, 
            string sTemplateProjectNumber, int iDisplayClientProjNbr, int iRequireProjectDescription, int iUseDefaultNameAndEmail,
            string sRejectEmailSubject, string sApproveEmailSubject, string sSendForApprovalEmailSubject)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
            d.AddParameter("@RequestName", SqlDbType.VarChar, 200, u.DBValue(sRequestName));
            d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(lFieldSetKey));
            d.AddParameter("@RequestPrefix", SqlDbType.VarChar, 20, u.DBValue(sRequestPrefix));
            d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(sDescription));
            // The project description is bound as Text with size int.MaxValue, so it is not capped
            // at a VarChar length like the other strings.
            d.AddParameter("@ProjectDescription", SqlDbType.Text, int.MaxValue, u.DBValue(sProjectDescription));
            d.AddParameter("@NextRequestNum", SqlDbType.Int, 16, u.DBValue(lNextRequestNum));
            d.AddParameter("@DisplayProjectFields", SqlDbType.TinyInt, 16, u.DBValue(iDisplayProjectFields));
            d.AddParameter("@DisplayClientProjNbr", SqlDbType.TinyInt, 16, u.DBValue(iDisplayClientProjNbr));
            d.AddParameter("@RequireProjectName", SqlDbType.TinyInt, 16, u.DBValue(iRequireProjectName));
            d.AddParameter("@RequireProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(iRequireProjectDescription));
            d.AddParameter("@RequesterToProjectTeam", SqlDbType.TinyInt, 16, u.DBValue(iRequesterToProjectTeam));
            d.AddParameter("@SendConfirmation", SqlDbType.TinyInt, 1, u.DBValue(iSendConfirmation));
            d.AddParameter("ConfirmationMessage", SqlDbType.VarChar, 500, u.DBValue(sConfirmationMessage));
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(iActive));
            d.AddParameter("@UseDefaultNameAndEmail", SqlDbType.TinyInt, 1, u.DBValue(iUseDefaultNameAndEmail));
            // MinDays is bound untyped, so its SQL type comes from whatever u.DBValue returns for
            // the int.
            d.AddParameter("@MinDays", u.DBValue(lMinDays));
            d.AddParameter("@DisplayCampaign", SqlDbType.TinyInt, 16, u.DBValue(iDisplayCampaign));
            d.AddParameter("@PrintSpecOnSepPages", SqlDbType.TinyInt, 16, u.DBValue(iPrintSpecOnSeparatePages));
            d.AddParameter("@TemplateProjectNumber", SqlDbType.VarChar, 100, u.DBValue(sTemplateProjectNumber));
            d.AddParameter("@RejectEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sRejectEmailSubject)); 
            d.AddParameter("@ApproveEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sApproveEmailSubject)); 
            d.AddParameter("@SendForApprovalEmailSubject", SqlDbType.VarChar, 300, u.DBValue(sSendForApprovalEmailSubject));
            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("sptRequestDefInsert");
            return d.GetIdentity("@oIdentity");
        }


        private void InsertRequestDefSpec(long lRequestDefKey, long lFieldSetKey, string sSubject, string sDescription)
        {
            d.RemoveParameters(false);
            d.AddParameter("@RequestDefKey", SqlDbType.Int, 16, u.DBValue(lRequestDefKey));
            d.AddParameter("@FieldSetKey", SqlDbType.Int, 16, u.DBValue(lFieldSetKey));
            d.AddParameter("@Subject", SqlDbType.VarChar, 200, u.DBValue(sSubject));
            d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(sDescription));
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
            d.ExecNonQuery("sptRequestDefSpecInsert");
        }

        /// <summary>
        /// Runs sptPaymentTypeUpdate with untyped parameters, so each SQL type comes from the .NET
        /// value: long, string and bool. Nothing is returned, and the result of the call depends on
        /// that procedure.
        /// </summary>
        private void InsertPaymentType(long lPaymentType, string sPrefix, bool bActive, string sPaymentTypeName)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@PaymentType", lPaymentType);
            d.AddParameter("@Prefix", sPrefix);
            d.AddParameter("@Active", bActive);
            d.AddParameter("@PaymentTypeName", sPaymentTypeName);
            d.ExecNonQuery("sptPaymentTypeUpdate");
        }
    }

}
