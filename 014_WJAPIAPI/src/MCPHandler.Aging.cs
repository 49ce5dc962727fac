/*
 * Implements four reporting tools of the partial MCPHandler class: AR aging, AP aging, corporate
 * P&L and overdue invoices. Each one reads named values from the ASObject args, adds them as
 * parameters on the shared d field, and runs one stored procedure through ExecuteDataset. All four
 * read the returned DataSet the same way. Table 0 holds status rows, and a set containing only
 * that table is a fatal error. Table 1 gives a single meta row, and the later tables become row
 * lists in the result. Status rows that arrive with data are passed back as warnings, and any
 * exception is logged and returned through ToolErrorResult. Each tool calls
 * d.RemoveParameters(false) before adding its own parameters.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        // =====================================================================
        // get_ar_aging
        // =====================================================================
        private string ToolGetARAging(object id, ASObject args)
        {
            // Everything from reading arguments to building the result sits inside this try, so an
            // exception from any step lands in the catch below instead of leaving the tool.
            try
            {
                writeToLog("ToolGetARAging: Method started");

                // Every one of these text filters is added as a parameter further down, whether or
                // not the caller supplied it.
                string asOfDate            = u.OverrideBlank(args["asOfDate"]);
                string clientID            = u.OverrideBlank(args["clientID"]);
                string parentClientID      = u.OverrideBlank(args["parentClientID"]);
                string projectID           = u.OverrideBlank(args["projectID"]);
                string projectManager      = u.OverrideBlank(args["projectManager"]);
                string accountManager      = u.OverrideBlank(args["accountManager"]);
                string glCompanyID         = u.OverrideBlank(args["glCompanyID"]);
                string arAccountID         = u.OverrideBlank(args["arAccountID"]);
                string currencyID          = u.OverrideBlank(args["currencyID"]);

                // Defaults used when arguments are absent: aging option 1, day thresholds of 30,
                // 60 and 90, flags off, and pages of 500 rows from cursor 0. Each value is cast to
                // int here and widened back to long when added.
                int agingDateOption        = (int)u.OverrideBlank(args["agingDateOption"], 1L,   "");
                int days1                  = (int)u.OverrideBlank(args["days1"],           30L,  "");
                int days2                  = (int)u.OverrideBlank(args["days2"],           60L,  "");
                int days3                  = (int)u.OverrideBlank(args["days3"],           90L,  "");
                int postStatus             = (int)u.OverrideBlank(args["postStatus"],      0L,   "");
                int includeAdvBill         = (int)u.OverrideBlank(args["includeAdvBill"],  0L,   "");
                int includeReceipts        = (int)u.OverrideBlank(args["includeReceipts"], 0L,   "");
                // maxRows and cursor are forwarded as @MaxRows and @Cursor; the rendering text
                // below tells the client to pass cursor=N when meta reports truncated.
                int maxRows                = (int)u.OverrideBlank(args["maxRows"],         500L, "");
                int cursor                 = (int)u.OverrideBlank(args["cursor"],          0L,   "");

                // Kept as a string because it is optional; it becomes a parameter only if it
                // parses as a whole number further down.
                string minDaysOverdueStr   = u.OverrideBlank(args["minDaysOverdue"]);

                writeToLog($"ToolGetARAging: clientID='{clientID}', glCompanyID='{glCompanyID}', " +
                           $"asOfDate='{asOfDate}', agingDateOption={agingDateOption}");

                // RemoveParameters runs before the first AddParameter because d is a class field
                // shared by every tool here; keep this order when adding parameters.
                d.RemoveParameters(false);
                // companyKey and userKey come from class state, not from args, so the tool caller
                // cannot set them.
                d.AddParameter("@CompanyKey",      companyKey);
                d.AddParameter("@UserKey",         userKey);
                d.AddParameter("@AsOfDate",        u.DBValue(asOfDate));
                d.AddParameter("@ClientID",        u.DBValue(clientID));
                d.AddParameter("@ParentClientID",  u.DBValue(parentClientID));
                d.AddParameter("@ProjectID",       u.DBValue(projectID));
                d.AddParameter("@ProjectManager",  u.DBValue(projectManager));
                d.AddParameter("@AccountManager",  u.DBValue(accountManager));
                d.AddParameter("@GLCompanyID",     u.DBValue(glCompanyID));
                d.AddParameter("@ARAccountID",     u.DBValue(arAccountID));
                d.AddParameter("@AgingDateOption", (long)agingDateOption);
                d.AddParameter("@Days1",           (long)days1);
                d.AddParameter("@Days2",           (long)days2);
                d.AddParameter("@Days3",           (long)days3);
                d.AddParameter("@PostStatus",      (long)postStatus);
                d.AddParameter("@IncludeAdvBill",  (long)includeAdvBill);
                d.AddParameter("@IncludeReceipts", (long)includeReceipts);
                d.AddParameter("@CurrencyID",      u.DBValue(currencyID));
                d.AddParameter("@MaxRows",         (long)maxRows);
                d.AddParameter("@Cursor",          (long)cursor);

                // Example: "15" adds @MinDaysOverdue = 15, while "", "abc" or "15.5" either fail
                // the length check or fail int.TryParse and leave the parameter out entirely
                // rather than sending zero.
                if (minDaysOverdueStr.Length > 0 && int.TryParse(minDaysOverdueStr, out int mdo))
                    d.AddParameter("@MinDaysOverdue", (long)mdo);

                // The code below expects table 0 as status, table 1 as meta, table 2 as summary
                // and table 3 as clients.
                var ds = d.ExecuteDataset("spApiAIGetARAging");

                // A null DataSet or one with no tables returns a fixed error before any table is
                // indexed, which keeps ds.Tables[0] below from throwing.
                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("ToolGetARAging: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                // Table 0: status / errorMessage
                DataTable statusTable = ds.Tables[0];
                // A lone status table marks a fatal stored procedure error: the first row's
                // errorMessage becomes the reply, with the fixed text used when there is no status
                // row.
                if (ds.Tables.Count == 1)
                {
                    string msg = statusTable.Rows.Count > 0
                        ? u.OverrideBlank(statusTable.Rows[0]["errorMessage"], "AR aging error.")
                        : "AR aging error.";
                    writeToLog($"ToolGetARAging: Fatal error from SP - {msg}");
                    return ToolErrorResult(id, msg);
                }

                // Past the check above at least two tables exist, so metaTable is always set here;
                // summary and clients can still be missing and then become empty lists.
                DataTable metaTable   = ds.Tables.Count > 1 ? ds.Tables[1] : null;
                DataTable summaryTable = ds.Tables.Count > 2 ? ds.Tables[2] : null;
                DataTable clientsTable = ds.Tables.Count > 3 ? ds.Tables[3] : null;

                ASObject result = new ASObject();
                // meta is one object taken from the first meta row; further meta rows are dropped,
                // and an empty meta table gives an empty object.
                result.Add("meta",    metaTable    != null && metaTable.Rows.Count > 0
                                          ? (ASObject)McpGetRows(metaTable)[0] : new ASObject());
                result.Add("summary", summaryTable != null ? McpGetRows(summaryTable) : new ArrayList());
                result.Add("clients", clientsTable != null ? McpGetRows(clientsTable) : new ArrayList());

                // On success, status rows are kept as warnings so non-fatal notices travel with
                // the data; the key is left out when there are none.
                if (statusTable.Rows.Count > 0)
                    result.Add("warnings", McpGetRows(statusTable));

                // Counts only the rows in the returned clients table; this is the number the log
                // and the success message report.
                int clientCount = clientsTable?.Rows.Count ?? 0;
                // The field keys and the names quoted in the instruction text (summary, clients,
                // severity, truncated, warnings) are plain strings, so nothing checks them against
                // the columns the stored procedure returns.
                ASObject display = makeDetailDisplay(
                    new object[]
                    {
                        makeSection("AR Aging — Summary", new object[]
                        {
                            makeField("asOf",             "As of",      "date"),
                            makeField("currency",         "Currency",   null),
                            makeField("rowCount",         "Clients",    null),
                            makeField("agingDateOption",  "Aged by",    null)
                        })
                    },
                    "Render in two parts. First, a totals table from `summary[]` with columns: Bucket (label) | Open Amount (currency) | Clients (clientCount). Color rows red if severity='red', yellow if 'yellow', green if 'green'. Show all five rows returned (four buckets + total) in the order given; the first bucket includes not-yet-due amounts. Second, a per-client table from `clients[]`. Columns: Client (clientName) | 0–30 | 31–60 | 61–90 | 90+ | Total Open. Format all amounts as currency. Color each row's left border by `severity`. If `truncated` in meta is true, note 'Showing first N of M clients — pass cursor=N to fetch the next page.' If `warnings[]` is non-empty, list each warning with a ⚠️ prefix below the tables. Highlight the top red-severity client (largest totalOpen) as the #1 collection priority.");

                writeToLog($"ToolGetARAging: Returning {clientCount} clients, {summaryTable?.Rows.Count ?? 0} summary rows");
                // id is passed unchanged into every result call in this method, on success and on
                // error.
                return ToolSuccessResult(id, result, $"AR aging retrieved — {clientCount} clients.", display);
            }
            catch (System.Exception ex)
            {
                // The exception type, message and stack trace go to the log, while the caller only
                // gets the message after "Internal error: ".
                writeToLog("ToolGetARAging: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetARAging: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        // =====================================================================
        // get_ap_aging
        // =====================================================================
        private string ToolGetAPAging(object id, ASObject args)
        {
            // Follows the same flow as ToolGetARAging and differs only in the filters it sends,
            // its default aging option and the key its row list is returned under.
            try
            {
                writeToLog("ToolGetAPAging: Method started");

                // Only vendor, GL company, AP account and currency filter this query; the client,
                // project and manager filters of the AR tool have no counterpart here.
                string asOfDate          = u.OverrideBlank(args["asOfDate"]);
                string vendorID          = u.OverrideBlank(args["vendorID"]);
                string glCompanyID       = u.OverrideBlank(args["glCompanyID"]);
                string apAccountID       = u.OverrideBlank(args["apAccountID"]);
                string currencyID        = u.OverrideBlank(args["currencyID"]);

                // The aging option defaults to 3 here against 1 in the AR tool, so calls with no
                // arguments age AP and AR by different options; thresholds and paging defaults
                // match.
                int agingDateOption      = (int)u.OverrideBlank(args["agingDateOption"], 3L,   "");
                int days1                = (int)u.OverrideBlank(args["days1"],           30L,  "");
                int days2                = (int)u.OverrideBlank(args["days2"],           60L,  "");
                int days3                = (int)u.OverrideBlank(args["days3"],           90L,  "");
                int postStatus           = (int)u.OverrideBlank(args["postStatus"],      0L,   "");
                // includePayments takes the place of the AR tool's includeAdvBill and
                // includeReceipts pair.
                int includePayments      = (int)u.OverrideBlank(args["includePayments"], 0L,   "");
                int maxRows              = (int)u.OverrideBlank(args["maxRows"],         500L, "");
                int cursor               = (int)u.OverrideBlank(args["cursor"],          0L,   "");
                string minDaysOverdueStr = u.OverrideBlank(args["minDaysOverdue"]);

                writeToLog($"ToolGetAPAging: vendorID='{vendorID}', glCompanyID='{glCompanyID}', " +
                           $"asOfDate='{asOfDate}', agingDateOption={agingDateOption}");

                // Same reset-then-add order as the other tools, needed because d is shared.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",      companyKey);
                d.AddParameter("@UserKey",         userKey);
                d.AddParameter("@AsOfDate",        u.DBValue(asOfDate));
                d.AddParameter("@VendorID",        u.DBValue(vendorID));
                d.AddParameter("@GLCompanyID",     u.DBValue(glCompanyID));
                d.AddParameter("@APAccountID",     u.DBValue(apAccountID));
                d.AddParameter("@AgingDateOption", (long)agingDateOption);
                d.AddParameter("@Days1",           (long)days1);
                d.AddParameter("@Days2",           (long)days2);
                d.AddParameter("@Days3",           (long)days3);
                d.AddParameter("@PostStatus",      (long)postStatus);
                d.AddParameter("@IncludePayments", (long)includePayments);
                d.AddParameter("@CurrencyID",      u.DBValue(currencyID));
                d.AddParameter("@MaxRows",         (long)maxRows);
                d.AddParameter("@Cursor",          (long)cursor);

                // Same optional rule as in AR: @MinDaysOverdue is sent only for a whole-number
                // string.
                if (minDaysOverdueStr.Length > 0 && int.TryParse(minDaysOverdueStr, out int mdo))
                    d.AddParameter("@MinDaysOverdue", (long)mdo);

                // Expected layout: status, meta, summary, vendors.
                var ds = d.ExecuteDataset("spApiAIGetAPAging");

                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("ToolGetAPAging: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable statusTable = ds.Tables[0];
                // A lone status table is fatal here too, with "AP aging error." as the fallback
                // text.
                if (ds.Tables.Count == 1)
                {
                    string msg = statusTable.Rows.Count > 0
                        ? u.OverrideBlank(statusTable.Rows[0]["errorMessage"], "AP aging error.")
                        : "AP aging error.";
                    writeToLog($"ToolGetAPAging: Fatal error from SP - {msg}");
                    return ToolErrorResult(id, msg);
                }

                DataTable metaTable    = ds.Tables.Count > 1 ? ds.Tables[1] : null;
                DataTable summaryTable = ds.Tables.Count > 2 ? ds.Tables[2] : null;
                DataTable vendorsTable = ds.Tables.Count > 3 ? ds.Tables[3] : null;

                ASObject result = new ASObject();
                result.Add("meta",    metaTable    != null && metaTable.Rows.Count > 0
                                          ? (ASObject)McpGetRows(metaTable)[0] : new ASObject());
                result.Add("summary", summaryTable != null ? McpGetRows(summaryTable) : new ArrayList());
                // Rows from table 3 are returned under vendors rather than clients, which is the
                // key the rendering text below refers to.
                result.Add("vendors", vendorsTable != null ? McpGetRows(vendorsTable) : new ArrayList());

                // Non-fatal status rows become warnings, as in the AR tool.
                if (statusTable.Rows.Count > 0)
                    result.Add("warnings", McpGetRows(statusTable));

                int vendorCount = vendorsTable?.Rows.Count ?? 0;
                ASObject display = makeDetailDisplay(
                    new object[]
                    {
                        makeSection("AP Aging — Summary", new object[]
                        {
                            makeField("asOf",            "As of",       "date"),
                            makeField("currency",        "Currency",    null),
                            makeField("rowCount",        "Vendors",     null),
                            makeField("agingDateOption", "Aged by",     null)
                        })
                    },
                    "Render in two parts. First, a totals table from `summary[]` with columns: Bucket (label) | Open Amount (currency) | Vendors (vendorCount). Color rows red if severity='red', yellow if 'yellow', green if 'green'. Show all five rows returned (four buckets + total) in the order given; the first bucket includes not-yet-due amounts. Second, a per-vendor table from `vendors[]`. Columns: Vendor (vendorName) | 0–30 | 31–60 | 61–90 | 90+ | Total Open. Format all amounts as currency. Color each row's left border by `severity`. If `truncated` in meta is true, note 'Showing first N of M vendors — pass cursor=N to fetch the next page.' If `warnings[]` is non-empty, list each warning with a ⚠️ prefix below the tables. Highlight the top red-severity vendor (largest totalOpen) as the #1 payment priority. Note: AP defaults to DueDate aging (agingDateOption=3) — current means 'not yet due to pay,' not 'recently invoiced.'");

                writeToLog($"ToolGetAPAging: Returning {vendorCount} vendors, {summaryTable?.Rows.Count ?? 0} summary rows");
                return ToolSuccessResult(id, result, $"AP aging retrieved — {vendorCount} vendors.", display);
            }
            catch (System.Exception ex)
            {
                // Logged and returned the same way as the other tools' catch blocks.
                writeToLog("ToolGetAPAging: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetAPAging: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        // =====================================================================
        // get_corporate_pl
        // =====================================================================
        private string ToolGetCorporatePL(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetCorporatePL: Method started");

                // Multi-value filters such as glCompanyIDs arrive as single strings and are sent
                // as they are; nothing here splits or checks them.
                string startDate         = u.OverrideBlank(args["startDate"]);
                string endDate           = u.OverrideBlank(args["endDate"]);
                string priorStartDate    = u.OverrideBlank(args["priorStartDate"]);
                string priorEndDate      = u.OverrideBlank(args["priorEndDate"]);
                string glCompanyIDs      = u.OverrideBlank(args["glCompanyIDs"]);
                string officeIDs         = u.OverrideBlank(args["officeIDs"]);
                string classIDs          = u.OverrideBlank(args["classIDs"]);
                string departmentNames   = u.OverrideBlank(args["departmentNames"]);

                // accrualBasis defaults to 1, and cashBasisLegacy and runInGLCHomeCurrency default
                // to 0.
                int accrualBasis         = (int)u.OverrideBlank(args["accrualBasis"],        1L, "");
                int cashBasisLegacy      = (int)u.OverrideBlank(args["cashBasisLegacy"],     0L, "");
                int runInGLCHomeCurrency = (int)u.OverrideBlank(args["runInGLCHomeCurrency"], 0L, "");

                // Both window dates are required, and this check runs before any parsing or
                // database call, so a missing date never reaches the stored procedure.
                if (startDate.Length == 0 || endDate.Length == 0)
                    return ToolErrorResult(id, "startDate and endDate are required (YYYY-MM-DD).");

                // Validate dates
                DateTime sd, ed, psd = DateTime.MinValue, ppd = DateTime.MinValue;
                // DateTime.TryParse follows the current culture and accepts more forms than the
                // YYYY-MM-DD named in the messages. psd and ppd start at MinValue only because
                // they are assigned inside the branch below.
                if (!DateTime.TryParse(startDate, out sd))
                    return ToolErrorResult(id, "startDate is not a valid date. Use YYYY-MM-DD format.");
                if (!DateTime.TryParse(endDate,   out ed))
                    return ToolErrorResult(id, "endDate is not a valid date. Use YYYY-MM-DD format.");
                // The prior window counts only when both prior dates are given. If only
                // priorStartDate is set, hasComparison is false, neither prior value is parsed,
                // and no prior parameter is sent.
                bool hasComparison = priorStartDate.Length > 0 && priorEndDate.Length > 0;
                if (hasComparison)
                {
                    if (!DateTime.TryParse(priorStartDate, out psd))
                        return ToolErrorResult(id, "priorStartDate is not a valid date.");
                    if (!DateTime.TryParse(priorEndDate,   out ppd))
                        return ToolErrorResult(id, "priorEndDate is not a valid date.");
                }

                // The log labels any accrualBasis other than 1 as cash, for example 0 or 2; the
                // number itself is sent unchanged.
                writeToLog($"ToolGetCorporatePL: range {startDate}..{endDate}, " +
                           $"basis={(accrualBasis == 1 ? "accrual" : "cash")}, " +
                           $"glCompanies='{glCompanyIDs}'");

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",           companyKey);
                d.AddParameter("@UserKey",              userKey);
                // The parsed DateTime values are passed through u.DBDateValue, unlike the other
                // three tools, which send asOfDate as the raw argument string.
                d.AddParameter("@StartDate",            u.DBDateValue(sd));
                d.AddParameter("@EndDate",              u.DBDateValue(ed));
                // When hasComparison is false, @PriorStartDate and @PriorEndDate are not added at
                // all.
                if (hasComparison)
                {
                    d.AddParameter("@PriorStartDate",   u.DBDateValue(psd));
                    d.AddParameter("@PriorEndDate",     u.DBDateValue(ppd));
                }
                d.AddParameter("@GLCompanyIDs",         u.DBValue(glCompanyIDs));
                d.AddParameter("@OfficeIDs",            u.DBValue(officeIDs));
                d.AddParameter("@ClassIDs",             u.DBValue(classIDs));
                d.AddParameter("@DepartmentNames",      u.DBValue(departmentNames));
                d.AddParameter("@AccrualBasis",         (long)accrualBasis);
                d.AddParameter("@CashBasisLegacy",      (long)cashBasisLegacy);
                d.AddParameter("@RunInGLCHomeCurrency", (long)runInGLCHomeCurrency);

                // Expected layout: status, meta, lines.
                var ds = d.ExecuteDataset("spApiAIGetCorporatePL");

                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("ToolGetCorporatePL: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable statusTable = ds.Tables[0];
                // A lone status table is fatal, with "Corporate P&L error." as the fallback text.
                if (ds.Tables.Count == 1)
                {
                    string msg = statusTable.Rows.Count > 0
                        ? u.OverrideBlank(statusTable.Rows[0]["errorMessage"], "Corporate P&L error.")
                        : "Corporate P&L error.";
                    writeToLog($"ToolGetCorporatePL: Fatal error from SP - {msg}");
                    return ToolErrorResult(id, msg);
                }

                // Only tables 1 and 2 are read after the status table; any further tables in the
                // set are ignored.
                DataTable metaTable  = ds.Tables.Count > 1 ? ds.Tables[1] : null;
                DataTable linesTable = ds.Tables.Count > 2 ? ds.Tables[2] : null;

                ASObject result = new ASObject();
                result.Add("meta",  metaTable  != null && metaTable.Rows.Count > 0
                                        ? (ASObject)McpGetRows(metaTable)[0] : new ASObject());
                result.Add("lines", linesTable != null ? McpGetRows(linesTable) : new ArrayList());

                if (statusTable.Rows.Count > 0)
                    result.Add("warnings", McpGetRows(statusTable));

                int lineCount = linesTable?.Rows.Count ?? 0;
                // The summary section always lists the prior window fields, even when no
                // comparison window was sent.
                ASObject display = makeDetailDisplay(
                    new object[]
                    {
                        makeSection("Corporate P&L — Summary", new object[]
                        {
                            makeField("windowStart",           "Start",         "date"),
                            makeField("windowEnd",             "End",           "date"),
                            makeField("comparisonWindowStart", "Prior Start",   "date"),
                            makeField("comparisonWindowEnd",   "Prior End",     "date"),
                            makeField("basis",                 "Basis",         null),
                            makeField("currency",              "Currency",      null)
                        })
                    },
                    "Render `lines[]` as a hierarchical P&L statement. Group rows by `section` in this order: Income → COGS → GrossProfit → OtherIncome → Expense → NetOperating → OtherExpense → NetIncome. Subtotal rows (accountType='Subtotal') should be bold and indented to level 0. Indent non-subtotal rows by `level` (4 spaces per level). When `isRollup=true` on a non-subtotal row, render it bold (it's a header / rollup account). Show `accountNumber` and `accountName` together: '4010 — Service Revenue'. Show two amount columns when `priorPeriodAmount` is non-null: 'Current' and 'Prior'. Add a third column with the absolute delta (current − prior) on subtotal rows only. Format amounts as currency in `meta.currency`. If `warnings[]` is non-empty, list each with a ⚠️ prefix above the statement. Lead with a 3-bullet TL;DR summarizing Revenue, Gross Margin %, Net Income with prior-period deltas if available.");

                writeToLog($"ToolGetCorporatePL: Returning {lineCount} lines");
                return ToolSuccessResult(id, result, $"Corporate P&L retrieved — {lineCount} lines.", display);
            }
            catch (System.Exception ex)
            {
                // Same logging and error reply as the other catch blocks in this class.
                writeToLog("ToolGetCorporatePL: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetCorporatePL: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        // =====================================================================
        // get_overdue_invoices
        // =====================================================================
        private string ToolGetOverdueInvoices(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetOverdueInvoices: Method started");

                // The filters mirror the AR aging tool, without its parent client and AR account
                // filters.
                string asOfDate            = u.OverrideBlank(args["asOfDate"]);
                string clientID            = u.OverrideBlank(args["clientID"]);
                string projectID           = u.OverrideBlank(args["projectID"]);
                string projectManager      = u.OverrideBlank(args["projectManager"]);
                string accountManager      = u.OverrideBlank(args["accountManager"]);
                string glCompanyID         = u.OverrideBlank(args["glCompanyID"]);
                string currencyID          = u.OverrideBlank(args["currencyID"]);

                // minDaysOverdue is always sent here, defaulting to 1, while the aging tools send
                // it only when given. maxRows defaults to 100 rather than 500.
                int minDaysOverdue         = (int)u.OverrideBlank(args["minDaysOverdue"], 1L,   "");
                int postStatus             = (int)u.OverrideBlank(args["postStatus"],     0L,   "");
                int maxRows                = (int)u.OverrideBlank(args["maxRows"],        100L, "");
                int cursor                 = (int)u.OverrideBlank(args["cursor"],         0L,   "");

                // Both stay strings because they are optional; each becomes a parameter only if it
                // parses below.
                string maxDaysOverdueStr   = u.OverrideBlank(args["maxDaysOverdue"]);
                string minOpenAmountStr    = u.OverrideBlank(args["minOpenAmount"]);

                writeToLog($"ToolGetOverdueInvoices: clientID='{clientID}', glCompanyID='{glCompanyID}', " +
                           $"minDaysOverdue={minDaysOverdue}");

                // Reset before adding, as in the other tools.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",      companyKey);
                d.AddParameter("@UserKey",         userKey);
                d.AddParameter("@AsOfDate",        u.DBValue(asOfDate));
                d.AddParameter("@ClientID",        u.DBValue(clientID));
                d.AddParameter("@ProjectID",       u.DBValue(projectID));
                d.AddParameter("@ProjectManager",  u.DBValue(projectManager));
                d.AddParameter("@AccountManager",  u.DBValue(accountManager));
                d.AddParameter("@GLCompanyID",     u.DBValue(glCompanyID));
                d.AddParameter("@MinDaysOverdue",  (long)minDaysOverdue);
                d.AddParameter("@CurrencyID",      u.DBValue(currencyID));
                d.AddParameter("@PostStatus",      (long)postStatus);
                d.AddParameter("@MaxRows",         (long)maxRows);
                d.AddParameter("@Cursor",          (long)cursor);

                // Example: "90" adds @MaxDaysOverdue = 90; an empty or non-integer value adds
                // nothing.
                if (maxDaysOverdueStr.Length > 0 && int.TryParse(maxDaysOverdueStr, out int xdo))
                    d.AddParameter("@MaxDaysOverdue", (long)xdo);

                // decimal.TryParse uses the current culture, and the decimal itself is added
                // rather than a long. An unparsable value is dropped without an error.
                if (minOpenAmountStr.Length > 0 && decimal.TryParse(minOpenAmountStr, out decimal moa))
                    d.AddParameter("@MinOpenAmount", moa);

                var ds = d.ExecuteDataset("spApiAIGetOverdueInvoices");

                if (ds == null || ds.Tables.Count == 0)
                {
                    // Only this tool checks d.Errors(): when it has entries, the text from
                    // d.ErrorsHTML() is logged and returned instead of the fixed message.
                    string err = d.Errors().Count > 0 ? d.ErrorsHTML() : "No response from database.";
                    writeToLog("ToolGetOverdueInvoices: DB error - " + err);
                    return ToolErrorResult(id, err);
                }

                DataTable statusTable = ds.Tables[0];
                // A lone status table is fatal, with "Overdue invoices error." as the fallback
                // text.
                if (ds.Tables.Count == 1)
                {
                    string msg = statusTable.Rows.Count > 0
                        ? u.OverrideBlank(statusTable.Rows[0]["errorMessage"], "Overdue invoices error.")
                        : "Overdue invoices error.";
                    writeToLog($"ToolGetOverdueInvoices: Fatal error from SP - {msg}");
                    return ToolErrorResult(id, msg);
                }

                // Layout here is status, meta, invoices; later tables are not read.
                DataTable metaTable    = ds.Tables.Count > 1 ? ds.Tables[1] : null;
                DataTable invoicesTable = ds.Tables.Count > 2 ? ds.Tables[2] : null;

                ASObject result = new ASObject();
                result.Add("meta",     metaTable    != null && metaTable.Rows.Count > 0
                                           ? (ASObject)McpGetRows(metaTable)[0] : new ASObject());
                result.Add("invoices", invoicesTable != null ? McpGetRows(invoicesTable) : new ArrayList());

                // Status rows that arrive with data are returned as warnings rather than failing
                // the call.
                if (statusTable.Rows.Count > 0)
                    result.Add("warnings", McpGetRows(statusTable));

                int invoiceCount = invoicesTable?.Rows.Count ?? 0;
                // The summary section shows the minDaysOverdue field alongside the as-of date,
                // currency and row count.
                ASObject display = makeDetailDisplay(
                    new object[]
                    {
                        makeSection("Overdue Invoices", new object[]
                        {
                            makeField("asOf",        "As of",          "date"),
                            makeField("currency",    "Currency",       null),
                            makeField("rowCount",    "Invoices",       null),
                            makeField("minDaysOverdue", "Min days late", null)
                        })
                    },
                    "Render `invoices[]` as a collections worklist sorted by urgency. Columns: Severity (color dot from severity) | Client (clientName) | Invoice # | Due Date | Days Overdue | Open Amount (currency) | AM/PM. Group visually by `severity`: red rows first (60+ days), then yellow (31–60), then green (1–30). Format amounts as currency. For each red row include contactName underneath the row in small text if present — that's who to call. Lead with a 1-line summary: 'X invoices overdue totaling $Y; oldest is N days past due.' If `truncated` in meta is true, note 'Showing first N — pass cursor=N for the next page.' If `warnings[]` is non-empty, list each with a ⚠️ prefix above the worklist.");

                writeToLog($"ToolGetOverdueInvoices: Returning {invoiceCount} invoices");
                return ToolSuccessResult(id, result, $"Overdue invoices retrieved — {invoiceCount}.", display);
            }
            catch (System.Exception ex)
            {
                // Any exception is logged with its stack trace and returned as an internal error
                // carrying only its message.
                writeToLog("ToolGetOverdueInvoices: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetOverdueInvoices: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }
    }
}
