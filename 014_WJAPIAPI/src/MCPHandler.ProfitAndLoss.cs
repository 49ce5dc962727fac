/*
 * Turns reporting-tool arguments into stored-procedure parameters, runs one procedure per call,
 * and reshapes the returned tables into a results object plus display hints handed to
 * ToolSuccessResult. The two P&L tools share one flow: a rights check, required and parsed dates,
 * optional filters, then a fixed table layout of errors or warnings first, a single meta row
 * second and data rows third. The project-margin tool has no date inputs and accepts either a bare
 * result table or an error table followed by the data table. Each tool method catches any
 * exception, logs it and returns ToolErrorResult with the caller's id instead of throwing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using System.Web;

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        #region Client / Project P&L Tools

        /// <summary>
        /// Builds a per-client P&amp;L for a date window; returns a serialized success result with
        /// meta, clients and optional warnings, or an error result for denied access, bad dates, no
        /// data set or a procedure-reported fatal error.
        /// </summary>
        private string ToolGetClientPLMulti(object id, ASObject args) {
            try {
                writeToLog("ToolGetClientPLMulti: Method started");
                // The Rights object is created on first use and kept in r, so later tool calls on
                // the same handler reuse it instead of rebuilding it.
                if (r == null) r = new Rights(userKey, true);
                // Admins pass regardless of rights; anyone else needs the usereports right or the
                // call stops here before any arguments are read.
                if (!r.Admin && !r.hasRight("usereports", true)) {
                    writeToLog("ToolGetClientPLMulti: Access denied - usereports right not held");
                    return ToolErrorResult(id, "User does not have permission to use reporting tools (usereports).");
                }

                // Blank or missing dates are caught by the length check below first, so a caller
                // who omits a date gets the "required" message rather than the parse-failure one.
                string startDate  = u.OverrideBlank(args["startDate"]);
                string endDate    = u.OverrideBlank(args["endDate"]);
                if (startDate.Length == 0 || endDate.Length == 0)
                    return ToolErrorResult(id, "startDate and endDate are required (YYYY-MM-DD).");
                // DateTime.TryParse accepts any format the current culture understands, so inputs
                // other than YYYY-MM-DD can also pass; only unparseable text is rejected.
                if (!DateTime.TryParse(startDate, out DateTime startDt))
                    return ToolErrorResult(id, "startDate is not a valid date. Use YYYY-MM-DD format.");
                if (!DateTime.TryParse(endDate, out DateTime endDt))
                    return ToolErrorResult(id, "endDate is not a valid date. Use YYYY-MM-DD format.");

                // Every filter is read as a string, so a missing key becomes whatever
                // OverrideBlank returns for null and is then passed through DBValue below.
                string glCompanyIDs        = u.OverrideBlank(args["glCompanyIDs"]);
                string officeIDs           = u.OverrideBlank(args["officeIDs"]);
                string classIDs            = u.OverrideBlank(args["classIDs"]);
                string parentClientID      = u.OverrideBlank(args["parentClientID"]);
                string salesPerson         = u.OverrideBlank(args["salesPerson"]);
                string accountManager      = u.OverrideBlank(args["accountManager"]);
                string projectManager      = u.OverrideBlank(args["projectManager"]);
                string companyOwner        = u.OverrideBlank(args["companyOwner"]);
                string companyTypeNames    = u.OverrideBlank(args["companyTypeNames"]);
                string glBudgetName        = u.OverrideBlank(args["glBudgetName"]);
                string glBudgetMonth       = u.OverrideBlank(args["glBudgetMonth"]);

                writeToLog("ToolGetClientPLMulti: range " + startDate + ".." + endDate + ", glCompanies='" + glCompanyIDs + "'");

                // The parameter list is rebuilt in full on every call: reset first, then company
                // and user keys, dates, optional numeric flags and finally the string filters.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",     companyKey, 0, 0);
                d.AddParameter("@UserKey",        userKey,    0, 0);
                d.AddParameter("@StartDate",      u.DBDateValue(startDt, false), 0, 0);
                d.AddParameter("@EndDate",        u.DBDateValue(endDt, false),   0, 0);
                // These numeric flags are added only when the key is present in args; an absent
                // key means the parameter is not sent at all, while a present key is converted
                // through OverrideBlank with the second argument as its fallback and cast to int.
                if (args["allocateBy"]               != null) d.AddParameter("@AllocateBy",              (int)u.OverrideBlank(args["allocateBy"], 2, ""),          0, 0);
                if (args["includeOtherRow"]          != null) d.AddParameter("@IncludeOtherRow",         (int)u.OverrideBlank(args["includeOtherRow"], 1, ""),     0, 0);
                if (args["subtractCostsBeforeAllocation"] != null) d.AddParameter("@SubtractCostsBeforeAllocation", (int)u.OverrideBlank(args["subtractCostsBeforeAllocation"], 0, ""), 0, 0);
                // The string filters, unlike the numeric flags, are always sent, with the value
                // passed through DBValue whether or not the caller supplied it.
                d.AddParameter("@GLCompanyIDs",   u.DBValue(glCompanyIDs),     0, 0);
                d.AddParameter("@OfficeIDs",      u.DBValue(officeIDs),        0, 0);
                d.AddParameter("@ClassIDs",       u.DBValue(classIDs),         0, 0);
                d.AddParameter("@ParentClientID", u.DBValue(parentClientID),   0, 0);
                d.AddParameter("@SalesPerson",    u.DBValue(salesPerson),      0, 0);
                d.AddParameter("@AccountManager", u.DBValue(accountManager),   0, 0);
                d.AddParameter("@ProjectManager", u.DBValue(projectManager),   0, 0);
                d.AddParameter("@CompanyOwner",   u.DBValue(companyOwner),     0, 0);
                d.AddParameter("@CompanyTypeNames", u.DBValue(companyTypeNames), 0, 0);
                d.AddParameter("@GLBudgetName",   u.DBValue(glBudgetName),     0, 0);
                d.AddParameter("@GLBudgetMonth",  u.DBValue(glBudgetMonth),    0, 0);
                if (args["glBudgetMonthCount"]      != null) d.AddParameter("@GLBudgetMonthCount",      (int)u.OverrideBlank(args["glBudgetMonthCount"], 1, ""),    0, 0);
                if (args["includeAllBudgetClients"] != null) d.AddParameter("@IncludeAllBudgetClients", (int)u.OverrideBlank(args["includeAllBudgetClients"], 0, ""), 0, 0);

                // The procedure is expected to return a first table of error or warning rows, a
                // second table with one meta row and a third table of client rows.
                DataSet ds = d.ExecuteDataset("spApiAIGetClientPLMulti");
                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolGetClientPLMulti: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                // Table 0 always carries messages; whether they are fatal depends on how many
                // tables came back, not on their content.
                DataTable errTable   = ds.Tables[0];
                // A single table means the procedure stopped early: the first row's errorMessage
                // becomes the error text, or the fixed fallback when the row or its value is
                // blank.
                if (ds.Tables.Count == 1) {
                    string errMsg = errTable.Rows.Count > 0 ? u.OverrideBlank(errTable.Rows[0]["errorMessage"], "Client P&L Multi error.") : "Client P&L Multi error.";
                    writeToLog("ToolGetClientPLMulti: Fatal error from SP - " + errMsg);
                    return ToolErrorResult(id, errMsg);
                }
                // After the early returns at least two tables exist, so metaTable is set;
                // clientTable is null only when exactly two tables come back, which yields an
                // empty clients list and a count of 0.
                DataTable metaTable  = ds.Tables.Count > 1 ? ds.Tables[1] : null;
                DataTable clientTable = ds.Tables.Count > 2 ? ds.Tables[2] : null;

                ASObject results = new ASObject();
                // Only the first meta row is used, flattened to a single object; an empty meta
                // table gives an empty object so "meta" is always present.
                results.Add("meta",    (metaTable    != null && metaTable.Rows.Count    > 0 ? McpGetRows(metaTable,     null)[0] : new ASObject()));
                results.Add("clients", (clientTable  != null                              ? McpGetRows(clientTable,  null) : new ArrayList()));
                // Rows in table 0 alongside data tables are non-fatal: with three tables and two
                // rows in table 0 the call still succeeds and the response carries a two-entry
                // warnings list.
                if (errTable.Rows.Count > 0) results.Add("warnings", McpGetRows(errTable, null));

                // The count comes from the raw client table, so it matches the clients list length
                // and falls to 0 when the third table is missing.
                int cnt = clientTable?.Rows.Count ?? 0;
                // The summary section names windowStart, windowEnd and rowCount fields, and the
                // trailing text tells the renderer how to lay out clients and warnings.
                ASObject display = makeDetailDisplay(new object[] {
                    makeSection("Client P&L Multi — Summary", new object[] {
                        makeField("windowStart", "Start", "date"),
                        makeField("windowEnd",   "End",   "date"),
                        makeField("rowCount",    "Clients", null)
                    })
                },
                "Render `clients[]` as a table, one row per client, sorted by `revenue` descending (already sorted server-side). Suggested columns: Client (client) | Revenue | Outside Costs | Adjusted Gross Income | Inside Labor Cost | Overhead Allocation | Net Profit | Net Profit % of Revenue (netProfitPercentRevenue). Format money columns as currency. The synthetic '- NONE - OH Client' row (clientKey = -1) represents overhead activity not attributable to a specific client — call this out rather than treating it as a normal client. If `warnings[]` is non-empty, list each with a ⚠️ prefix above the table. Lead with a 2-3 bullet TL;DR: total revenue across clients, most and least profitable client by netProfit.");

                writeToLog(string.Format("ToolGetClientPLMulti: Returning {0} rows", cnt));
                return ToolSuccessResult(id, results, string.Format("Client P&L Multi retrieved — {0} clients.", cnt), display);
            }
            catch (Exception ex) {
                // Any exception thrown above, including a failing cast of a flag value, lands
                // here; type, message and stack trace are logged and the message is returned in
                // the error result.
                writeToLog("ToolGetClientPLMulti: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetClientPLMulti: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>
        /// Same flow and table layout as the client P&amp;L tool, but the procedure returns one row
        /// per project and accepts project-level filters such as client, type, status, campaign,
        /// division and product.
        /// </summary>
        private string ToolGetProjectPLMulti(object id, ASObject args) {
            try {
                writeToLog("ToolGetProjectPLMulti: Method started");
                if (r == null) r = new Rights(userKey, true);
                if (!r.Admin && !r.hasRight("usereports", true)) {
                    writeToLog("ToolGetProjectPLMulti: Access denied - usereports right not held");
                    return ToolErrorResult(id, "User does not have permission to use reporting tools (usereports).");
                }

                string startDate  = u.OverrideBlank(args["startDate"]);
                string endDate    = u.OverrideBlank(args["endDate"]);
                if (startDate.Length == 0 || endDate.Length == 0)
                    return ToolErrorResult(id, "startDate and endDate are required (YYYY-MM-DD).");
                if (!DateTime.TryParse(startDate, out DateTime startDt))
                    return ToolErrorResult(id, "startDate is not a valid date. Use YYYY-MM-DD format.");
                if (!DateTime.TryParse(endDate, out DateTime endDt))
                    return ToolErrorResult(id, "endDate is not a valid date. Use YYYY-MM-DD format.");

                string glCompanyIDs        = u.OverrideBlank(args["glCompanyIDs"]);
                string officeIDs           = u.OverrideBlank(args["officeIDs"]);
                string classIDs            = u.OverrideBlank(args["classIDs"]);
                string parentClientID      = u.OverrideBlank(args["parentClientID"]);
                // clientIDs narrows to specific clients, separate from parentClientID, and both
                // are sent, so the procedure receives both filters at once.
                string clientIDs           = u.OverrideBlank(args["clientIDs"]);
                string projectTypeNames    = u.OverrideBlank(args["projectTypeNames"]);
                string projectStatusIDs    = u.OverrideBlank(args["projectStatusIDs"]);
                string campaignIDs         = u.OverrideBlank(args["campaignIDs"]);
                string clientDivisionID    = u.OverrideBlank(args["clientDivisionID"]);
                string clientProductID     = u.OverrideBlank(args["clientProductID"]);
                string accountManager      = u.OverrideBlank(args["accountManager"]);
                string salesPerson         = u.OverrideBlank(args["salesPerson"]);
                string projectManager      = u.OverrideBlank(args["projectManager"]);
                string companyOwner        = u.OverrideBlank(args["companyOwner"]);
                string companyTypeNames    = u.OverrideBlank(args["companyTypeNames"]);

                writeToLog("ToolGetProjectPLMulti: range " + startDate + ".." + endDate + ", glCompanies='" + glCompanyIDs + "'");

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",            companyKey, 0, 0);
                d.AddParameter("@UserKey",               userKey,    0, 0);
                d.AddParameter("@StartDate",             u.DBDateValue(startDt, false), 0, 0);
                d.AddParameter("@EndDate",               u.DBDateValue(endDt, false),   0, 0);
                // IncludeOtherRows here is plural and its fallback is 2, differing from the client
                // tool's IncludeOtherRow with fallback 1; both are sent only when the key is
                // present.
                if (args["allocateBy"]                     != null) d.AddParameter("@AllocateBy",                  (int)u.OverrideBlank(args["allocateBy"], 2, ""),                     0, 0);
                if (args["includeOtherRows"]               != null) d.AddParameter("@IncludeOtherRows",            (int)u.OverrideBlank(args["includeOtherRows"], 2, ""),               0, 0);
                if (args["subtractCostsBeforeAllocation"]  != null) d.AddParameter("@SubtractCostsBeforeAllocation", (int)u.OverrideBlank(args["subtractCostsBeforeAllocation"], 0, ""), 0, 0);
                d.AddParameter("@GLCompanyIDs",          u.DBValue(glCompanyIDs),         0, 0);
                d.AddParameter("@OfficeIDs",             u.DBValue(officeIDs),            0, 0);
                d.AddParameter("@ClassIDs",              u.DBValue(classIDs),             0, 0);
                d.AddParameter("@ParentClientID",        u.DBValue(parentClientID),       0, 0);
                d.AddParameter("@ClientIDs",             u.DBValue(clientIDs),            0, 0);
                d.AddParameter("@ProjectTypeNames",      u.DBValue(projectTypeNames),     0, 0);
                d.AddParameter("@ProjectStatusIDs",      u.DBValue(projectStatusIDs),     0, 0);
                d.AddParameter("@CampaignIDs",           u.DBValue(campaignIDs),          0, 0);
                d.AddParameter("@ClientDivisionID",      u.DBValue(clientDivisionID),     0, 0);
                d.AddParameter("@ClientProductID",       u.DBValue(clientProductID),      0, 0);
                d.AddParameter("@AccountManager",        u.DBValue(accountManager),       0, 0);
                d.AddParameter("@SalesPerson",           u.DBValue(salesPerson),          0, 0);
                d.AddParameter("@ProjectManager",        u.DBValue(projectManager),       0, 0);
                d.AddParameter("@CompanyOwner",          u.DBValue(companyOwner),         0, 0);
                d.AddParameter("@CompanyTypeNames",      u.DBValue(companyTypeNames),     0, 0);
                // projectActiveOnly and projectClosed follow the same rule as the other flags:
                // present key means an int parameter, absent key means no parameter.
                if (args["projectActiveOnly"] != null) d.AddParameter("@ProjectActiveOnly", (int)u.OverrideBlank(args["projectActiveOnly"], 1, ""), 0, 0);
                if (args["projectClosed"]     != null) d.AddParameter("@ProjectClosed",     (int)u.OverrideBlank(args["projectClosed"], 0, ""),     0, 0);

                // As with the client tool, table 0 holds errors or warnings, table 1 a single meta
                // row and table 2 the project rows.
                DataSet ds = d.ExecuteDataset("spApiAIGetProjectPLMulti");
                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolGetProjectPLMulti: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                // A lone table is treated as fatal, using the first row's errorMessage or the
                // fixed "Project P&L Multi error." text when it is blank.
                DataTable errTable   = ds.Tables[0];
                if (ds.Tables.Count == 1) {
                    string errMsg = errTable.Rows.Count > 0 ? u.OverrideBlank(errTable.Rows[0]["errorMessage"], "Project P&L Multi error.") : "Project P&L Multi error.";
                    writeToLog("ToolGetProjectPLMulti: Fatal error from SP - " + errMsg);
                    return ToolErrorResult(id, errMsg);
                }
                // Reaching here means at least two tables, so metaTable is non-null; projectTable
                // is null only with exactly two tables, giving an empty projects list.
                DataTable metaTable     = ds.Tables.Count > 1 ? ds.Tables[1] : null;
                DataTable projectTable  = ds.Tables.Count > 2 ? ds.Tables[2] : null;

                ASObject results = new ASObject();
                results.Add("meta",     (metaTable    != null && metaTable.Rows.Count    > 0 ? McpGetRows(metaTable,    null)[0] : new ASObject()));
                results.Add("projects", (projectTable != null                               ? McpGetRows(projectTable, null) : new ArrayList()));
                // Warnings are attached only when table 0 has rows, so an absent "warnings" key
                // means the procedure reported nothing.
                if (errTable.Rows.Count > 0) results.Add("warnings", McpGetRows(errTable, null));

                int cnt = projectTable?.Rows.Count ?? 0;
                ASObject display = makeDetailDisplay(new object[] {
                    makeSection("Project P&L Multi — Summary", new object[] {
                        makeField("windowStart", "Start", "date"),
                        makeField("windowEnd",   "End",   "date"),
                        makeField("rowCount",    "Projects", null)
                    })
                },
                "Render `projects[]` as a table, one row per project, sorted by `revenue` descending (already sorted server-side). Suggested columns: Project (project or projectName + projectNumber) | Client (client) | Revenue | Outside Costs | Adjusted Gross Income | Inside Labor Cost | Overhead Allocation | Net Profit | Net Profit % of Revenue (netProfitPercentRevenue). Format money columns as currency. Synthetic rows with projectKey = -1 ('- NONE - No Project' / '- NONE - OH Client') represent activity not tied to a specific project — call these out rather than treating them as normal projects. If `warnings[]` is non-empty, list each with a ⚠️ prefix above the table. Lead with a 2-3 bullet TL;DR: total revenue across projects, most and least profitable project by netProfit.");

                writeToLog(string.Format("ToolGetProjectPLMulti: Returning {0} rows", cnt));
                return ToolSuccessResult(id, results, string.Format("Project P&L Multi retrieved — {0} projects.", cnt), display);
            }
            catch (Exception ex) {
                writeToLog("ToolGetProjectPLMulti: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetProjectPLMulti: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        // Returns the lower-cased names of columns ending in "key", except those listed in keepEncrypted.
        private static ArrayList getKeyIgnoreList(DataTable dt, params string[] keepEncrypted) {
            // Matching against keepEncrypted ignores case, so passing "ClientKey" keeps a column
            // named "clientkey"; a null params array simply keeps nothing.
            HashSet<string> keep = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            if (keepEncrypted != null) foreach (string k in keepEncrypted) keep.Add(k);

            ArrayList keyIgnoreList = new ArrayList();
            // Example: columns ClientKey, ProjectKey and Name with keepEncrypted "projectkey" give
            // a list holding only "clientkey"; any name ending in "key", such as "Monkey", is also
            // caught.
            foreach (DataColumn dc in dt.Columns) {
                string nameLc = dc.ColumnName.ToLower();
                if (nameLc.EndsWith("key") && !keep.Contains(nameLc)) keyIgnoreList.Add(nameLc);
            }
            return keyIgnoreList;
        }

        /// <summary>
        /// Returns per-project margin rows with severity flags; unlike the P&amp;L tools it takes
        /// no dates and makes no rights check before querying.
        /// </summary>
        private string ToolGetProjectMargin(object id, ASObject args) {
            try {
                writeToLog("ToolGetProjectMargin: Method started");
                // All inputs are optional strings; blank ones still reach the procedure through
                // DBValue for the text filters, while the numeric thresholds below are omitted
                // entirely when blank.
                string projectNumber  = u.OverrideBlank(args["projectNumber"]);
                string clientId       = u.OverrideBlank(args["clientId"]);
                string projectType    = u.OverrideBlank(args["projectType"]);
                string projectStatus  = u.OverrideBlank(args["projectStatus"]);
                string projectManager = u.OverrideBlank(args["projectManager"]);
                string accountManager = u.OverrideBlank(args["accountManager"]);
                string includeClosed  = u.OverrideBlank(args["includeClosed"]);
                string minRevenue     = u.OverrideBlank(args["minRevenue"]);
                string redMarginPct   = u.OverrideBlank(args["redMarginPct"]);
                string yellowMarginPct = u.OverrideBlank(args["yellowMarginPct"]);
                writeToLog("ToolGetProjectMargin: Parameters - projectNumber='" + projectNumber + "', clientId='" + clientId
                    + "', projectType='" + projectType + "', projectStatus='" + projectStatus + "', includeClosed='" + includeClosed + "'");

                // Fixed keys and text filters are added first; the optional numeric and boolean
                // parameters follow only when supplied.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",    companyKey, 0,0);
                d.AddParameter("@UserKey",       userKey,    0,0);
                d.AddParameter("@ProjectNumber", u.DBValue(projectNumber),  0,0);
                d.AddParameter("@ClientID",      u.DBValue(clientId),       0,0);
                d.AddParameter("@ProjectType",   u.DBValue(projectType),    0,0);
                d.AddParameter("@ProjectStatus", u.DBValue(projectStatus),  0,0);
                d.AddParameter("@ProjectManager",u.DBValue(projectManager), 0,0);
                d.AddParameter("@AccountManager",u.DBValue(accountManager), 0,0);
                // "1" or any casing of "true" sends 1; any other non-blank value, such as "yes",
                // sends 0; a blank value sends nothing.
                if (includeClosed.Length > 0)
                    d.AddParameter("@IncludeClosed", (includeClosed == "1" || includeClosed.ToLower() == "true") ? 1 : 0, 0,0);
                // Revenue and margin thresholds are passed as the raw strings the caller gave,
                // with no numeric parsing here, so any conversion is left to the procedure.
                if (minRevenue.Length > 0)     d.AddParameter("@MinRevenue",     minRevenue,     0,0);
                if (redMarginPct.Length > 0)   d.AddParameter("@RedMarginPct",   redMarginPct,   0,0);
                if (yellowMarginPct.Length > 0) d.AddParameter("@YellowMarginPct", yellowMarginPct, 0,0);

                writeToLog("ToolGetProjectMargin: Executing spApiAIProjectMargin");
                DataSet results = d.ExecuteDataset("spApiAIProjectMargin");
                // tableCount falls to 0 when the data set is null, so both cases give the same "No
                // response" error.
                var tableCount = results?.Tables.Count ?? 0;
                if (results == null || tableCount == 0) return ToolErrorResult(id, "No response from database.");

                DataTable dt = results.Tables[0];
                // When the first table signals errors, the combined message replaces the result,
                // with the given text as its fallback.
                if (AItableErrorsExist(dt)) {
                    string errorMessage = getCombinedErrorMessage("Project margin query failed.");
                    return ToolErrorResult(id, errorMessage);
                }

                // A first table with an errorType column is treated as the error table rather than
                // project data.
                bool hasErrTable = dt.Columns.Contains("errorType");
                // With an errorType column and a second table, projects come from table 1;
                // otherwise table 0 is used directly, so a single plain table is read as the
                // project list.
                DataTable projTable = hasErrTable && tableCount > 1 ? results.Tables[1] : dt;
                int projCount = projTable?.Rows.Count ?? 0;
                writeToLog(string.Format("ToolGetProjectMargin: returned {0} project rows", projCount));

                ASObject response = new ASObject();
                // Example: table 0 with errorType and one row plus a project table of five rows
                // gives one warning and five projects.
                if (hasErrTable && dt.Rows.Count > 0)
                    response.Add("warnings", McpGetRows(dt, null));
                // An empty project table still yields an empty list, so "projects" is always
                // present in the response.
                response.Add("projects",    projTable != null && projTable.Rows.Count > 0 ? McpGetRows(projTable, null) : new ArrayList());

                // The first column has no field and builds its label from projectNumber and
                // projectName; the remaining columns map one field each, with money columns
                // formatted as currency.
                ASObject display = makeListDisplay(null, null, new object[] {
                    makeColumn(null,                "Project",        "{projectNumber} – {projectName}"),
                    makeColumn("clientName",        "Client"),
                    makeColumn("revenueBilled",     "Billed",         "currency"),
                    makeColumn("totalCost",         "Cost",           "currency"),
                    makeColumn("grossMargin",       "Margin",         "currency"),
                    makeColumn("grossMarginPct",    "Margin %"),
                    makeColumn("costVsBudgetPct",   "Cost vs Budget %"),
                    makeColumn("unbilledTotal",     "Unbilled WIP",   "currency"),
                    makeColumn("severity",          "Flag")
                },
                new object[] { },
                "Split into two tables: 'At-Risk' (severity red or yellow, worst grossMarginPct first) and 'Top Performers' (severity green, highest grossMargin first). Color the Flag cell by severity. flag values: margin_negative / over_budget / margin_low / margin_watch / near_budget / unbilled_wip / healthy. grossMargin = revenueBilled − totalCost (net cost, lifetime to date). Money fields are home-currency numbers.");

                writeToLog(string.Format("ToolGetProjectMargin: Returning {0} project rows", projCount));
                return ToolSuccessResult(id, response, "Project margins retrieved successfully.", display);
            }
            catch (Exception ex) {
                // Exceptions from the query or from shaping rows are logged with type, message and
                // stack trace and returned as an error carrying the exception message.
                writeToLog("ToolGetProjectMargin: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetProjectMargin: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        #endregion
    }
}
