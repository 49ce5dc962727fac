/*
 * Provides four read-only finance tools on MCPHandler: cash position, customer concentration,
 * transaction register and vendor payments. Each tool reads loosely typed arguments from a
 * hashtable, passes them as parameters to one stored procedure through the shared helper d, and
 * reshapes the returned tables into a result object. Every tool follows the same order: read
 * arguments, reset and refill d's parameter list, execute, then read the result set by position.
 * Table 0 holds error or warning rows, and when it is the only table the call fails. Otherwise
 * table 1 gives one meta row and table 2 gives the detail rows, which go to ToolSuccessResult with
 * a summary and display layout.
 */
using System;
using System.Collections;
using com.TheSilentGroup.Fluorine;
using System.Data;

namespace WJAPI.API
{
	public partial class MCPHandler : APIBase
	{
		/// <summary>
		/// Builds the cash position response. Date and company filters from args go to
		/// spApiAIGetCashPosition, and the bank account rows come back under accounts, with a meta
		/// summary and optional warnings.
		/// </summary>
		private string ToolGetCashPosition(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetCashPosition: Method started");

				// Date arguments stay as strings and go through u.DBValue, so this method does no
				// date parsing or validation. An ill-formed date surfaces only as a database-side
				// error or exception.
				string asOfDate          = u.OverrideBlank(((Hashtable)args)["asOfDate"]);
				string priorAsOfDate     = u.OverrideBlank(((Hashtable)args)["priorAsOfDate"]);
				// Integer arguments are read with a long fallback handed to u.OverrideBlank, cast
				// to int, then widened back to long when added as parameters. The fallback is 7
				// for compareDaysBack and 0 for includeInactive.
				int    compareDaysBack   = (int)u.OverrideBlank(((Hashtable)args)["compareDaysBack"], (long)7, "");
				string glCompanyID       = u.OverrideBlank(((Hashtable)args)["glCompanyID"]);
				int    includeInactive   = (int)u.OverrideBlank(((Hashtable)args)["includeInactive"], (long)0, "");
				// Kept as a string so it can be checked for presence and parsed as decimal before
				// being sent, rather than passed unconditionally.
				string minBalanceThreshold = u.OverrideBlank(((Hashtable)args)["minBalanceThreshold"]);

				writeToLog($"ToolGetCashPosition: asOfDate='{asOfDate}', glCompanyID='{glCompanyID}', compareDaysBack={compareDaysBack}");

				// The parameter list on d is reset first so each tool call builds its stored
				// procedure call from an empty set, not on top of a previous tool's parameters.
				d.RemoveParameters(false);
				// companyKey and userKey come from the handler's own state, not from args, so tool
				// arguments cannot change which company or user the query runs for.
				d.AddParameter("@CompanyKey", companyKey, 0, 0);
				d.AddParameter("@UserKey", userKey, 0, 0);
				d.AddParameter("@AsOfDate", u.DBValue(asOfDate), 0, 0);
				d.AddParameter("@PriorAsOfDate", u.DBValue(priorAsOfDate), 0, 0);
				d.AddParameter("@CompareDaysBack", (long)compareDaysBack, 0, 0);
				d.AddParameter("@GLCompanyID", u.DBValue(glCompanyID), 0, 0);
				d.AddParameter("@IncludeInactive", (long)includeInactive, 0, 0);
				// Sent only when non-empty and parseable as decimal. For example, '1500.50' adds
				// 1500.50, while 'abc' fails TryParse and leaves @MinBalanceThreshold off the call
				// with no error reported.
				if (minBalanceThreshold.Length > 0 && decimal.TryParse(minBalanceThreshold, out decimal threshold))
					d.AddParameter("@MinBalanceThreshold", threshold, 0, 0);

				DataSet ds = d.ExecuteDataset("spApiAIGetCashPosition");

				// A null DataSet or one with no tables means there was no usable reply. This is
				// reported as an error rather than as an empty result.
				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolGetCashPosition: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				// Table 0 always holds the procedure's error or warning rows, read through an
				// errorMessage column.
				DataTable tableErrors = ds.Tables[0];
				// A lone table means the procedure stopped with a fatal error. The first row's
				// errorMessage becomes the tool error, with the fixed fallback text used when the
				// table is empty.
				if (ds.Tables.Count == 1)
				{
					string bizError = tableErrors.Rows.Count > 0
						? u.OverrideBlank(tableErrors.Rows[0]["errorMessage"], "Cash position error.")
						: "Cash position error.";
					writeToLog("ToolGetCashPosition: Fatal error from SP - " + bizError);
					return ToolErrorResult(id, bizError);
				}

				// Past the check above there are at least two tables, so tableMeta is always set
				// here. tableAccounts is null when exactly two tables come back, which gives an
				// empty accounts list and a rowCount of 0.
				DataTable tableMeta = ds.Tables.Count > 1 ? ds.Tables[1] : null;
				DataTable tableAccounts = ds.Tables.Count > 2 ? ds.Tables[2] : null;

				// Only the first converted meta row is used. An empty meta table yields an empty
				// ASObject, so the meta key is always present in the result.
				var meta = (tableMeta != null && tableMeta.Rows.Count > 0) ? (ASObject)McpGetRows(tableMeta, null)[0] : new ASObject();
				ASObject result = new ASObject();
				((Hashtable)result).Add("meta", meta);
				((Hashtable)result).Add("accounts", tableAccounts != null ? McpGetRows(tableAccounts, null) : new ArrayList());
				// With more than one table, any rows in table 0 are non-fatal and are returned
				// under warnings. The key is left out when there are none.
				if (tableErrors.Rows.Count > 0)
					((Hashtable)result).Add("warnings", McpGetRows(tableErrors, null));

				// rowCount is the raw DataTable row count, used for both the log line and the
				// summary text.
				int rowCount = tableAccounts?.Rows.Count ?? 0;

				// The display pairs a detail section with a plain-text instruction. The section's
				// field keys name meta columns, each with an optional format hint. The instruction
				// tells the consumer how to render the headline, the accounts table, row colors
				// and warnings.
				ASObject display = makeDetailDisplay(
					new object[] {
						makeSection("Cash Position", new object[] {
							makeField("asOf",                "As of",        "date"),
							makeField("currency",            "Currency",     null),
							makeField("totalBalance",        "Total Cash",   "currency"),
							makeField("totalDelta",          "Δ vs Prior",   "currency"),
							makeField("comparisonWindowEnd", "Prior As-of",  "date"),
							makeField("rowCount",            "Accounts",     null)
						})
					},
					"Lead with a one-line headline using meta.totalBalance and meta.totalDelta: '$XXk total · ▲/▼ $Yk vs N days ago' where ▲ is positive delta, ▼ negative. Color the headline by meta.totalSeverity. Then render `accounts[]` as a table. Columns: Account (accountNumber + accountName) | Currency | Balance | Prior | Δ. Format balances as currency. Color each row by `severity` ('red' overdrawn, 'yellow' low_balance, 'green' healthy). If any account has flag='overdrawn', surface that account at the top with a ⚠\uFE0F note. If meta.priorTotalBalance is null, omit the Prior and Δ columns entirely. If `warnings[]` is non-empty, list each with a ⚠\uFE0F prefix above the table."
				);

				writeToLog($"ToolGetCashPosition: Returning {rowCount} accounts");
				return ToolSuccessResult(id, result,
					$"Cash position retrieved — {rowCount} bank accounts.",
					display);
			}
			catch (Exception ex)
			{
				// Any exception inside the try is logged with its type and stack trace, then
				// returned as an error result carrying the exception message. This covers argument
				// casts, parameter building and the database call, so the method itself does not
				// throw.
				writeToLog("ToolGetCashPosition: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetCashPosition: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		/// <summary>
		/// Same flow as the cash position tool, but it calls spApiAIGetCustomerConcentration and
		/// returns per-client revenue rows under clients, alongside meta and optional warnings.
		/// </summary>
		private string ToolGetCustomerConcentration(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetCustomerConcentration: Method started");

				string startDate           = u.OverrideBlank(((Hashtable)args)["startDate"]);
				string endDate             = u.OverrideBlank(((Hashtable)args)["endDate"]);
				string priorStartDate      = u.OverrideBlank(((Hashtable)args)["priorStartDate"]);
				string priorEndDate        = u.OverrideBlank(((Hashtable)args)["priorEndDate"]);
				string asOfDate            = u.OverrideBlank(((Hashtable)args)["asOfDate"]);
				// The fallbacks handed to u.OverrideBlank are 12 trailing months,
				// includeComparison 1, topN 50, includeAdvanceBills 0 and postedOnly 1.
				int    trailingMonths      = (int)u.OverrideBlank(((Hashtable)args)["trailingMonths"], (long)12, "");
				int    includeComparison   = (int)u.OverrideBlank(((Hashtable)args)["includeComparison"], (long)1, "");
				string glCompanyID         = u.OverrideBlank(((Hashtable)args)["glCompanyID"]);
				string parentClientID      = u.OverrideBlank(((Hashtable)args)["parentClientID"]);
				int    topN                = (int)u.OverrideBlank(((Hashtable)args)["topN"], (long)50, "");
				int    includeAdvanceBills = (int)u.OverrideBlank(((Hashtable)args)["includeAdvanceBills"], (long)0, "");
				int    postedOnly          = (int)u.OverrideBlank(((Hashtable)args)["postedOnly"], (long)1, "");
				string currencyID          = u.OverrideBlank(((Hashtable)args)["currencyID"]);
				// The three percentage arguments stay strings so each can be sent only when it
				// parses as decimal.
				string minPercentStr       = u.OverrideBlank(((Hashtable)args)["minPercent"]);
				string redThresholdStr     = u.OverrideBlank(((Hashtable)args)["redThresholdPct"]);
				string yellowThresholdStr  = u.OverrideBlank(((Hashtable)args)["yellowThresholdPct"]);

				writeToLog($"ToolGetCustomerConcentration: window={startDate}..{endDate}, trailing={trailingMonths}, topN={topN}");

				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey", companyKey, 0, 0);
				d.AddParameter("@UserKey", userKey, 0, 0);
				d.AddParameter("@StartDate", u.DBValue(startDate), 0, 0);
				d.AddParameter("@EndDate", u.DBValue(endDate), 0, 0);
				d.AddParameter("@PriorStartDate", u.DBValue(priorStartDate), 0, 0);
				d.AddParameter("@PriorEndDate", u.DBValue(priorEndDate), 0, 0);
				d.AddParameter("@AsOfDate", u.DBValue(asOfDate), 0, 0);
				d.AddParameter("@TrailingMonths", (long)trailingMonths, 0, 0);
				d.AddParameter("@IncludeComparison", (long)includeComparison, 0, 0);
				d.AddParameter("@GLCompanyID", u.DBValue(glCompanyID), 0, 0);
				d.AddParameter("@ParentClientID", u.DBValue(parentClientID), 0, 0);
				d.AddParameter("@TopN", (long)topN, 0, 0);
				d.AddParameter("@IncludeAdvanceBills", (long)includeAdvanceBills, 0, 0);
				d.AddParameter("@PostedOnly", (long)postedOnly, 0, 0);
				d.AddParameter("@CurrencyID", u.DBValue(currencyID), 0, 0);
				// Each optional decimal is checked on its own. With redThresholdPct '25' and
				// yellowThresholdPct 'x', only @RedThresholdPct = 25 is sent and
				// @YellowThresholdPct is left off.
				if (minPercentStr.Length > 0 && decimal.TryParse(minPercentStr, out decimal minPercent))
					d.AddParameter("@MinPercent", minPercent, 0, 0);
				if (redThresholdStr.Length > 0 && decimal.TryParse(redThresholdStr, out decimal redT))
					d.AddParameter("@RedThresholdPct", redT, 0, 0);
				if (yellowThresholdStr.Length > 0 && decimal.TryParse(yellowThresholdStr, out decimal yellowT))
					d.AddParameter("@YellowThresholdPct", yellowT, 0, 0);

				DataSet ds = d.ExecuteDataset("spApiAIGetCustomerConcentration");

				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolGetCustomerConcentration: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				// The error and table layout match the cash position tool: table 0 holds errors or
				// warnings, and a single table means failure.
				DataTable tableErrors = ds.Tables[0];
				if (ds.Tables.Count == 1)
				{
					string bizError = tableErrors.Rows.Count > 0
						? u.OverrideBlank(tableErrors.Rows[0]["errorMessage"], "Customer concentration error.")
						: "Customer concentration error.";
					writeToLog("ToolGetCustomerConcentration: Fatal error from SP - " + bizError);
					return ToolErrorResult(id, bizError);
				}

				// tableClients is null when only two tables are returned, which gives an empty
				// clients list and a count of 0.
				DataTable tableMeta = ds.Tables.Count > 1 ? ds.Tables[1] : null;
				DataTable tableClients = ds.Tables.Count > 2 ? ds.Tables[2] : null;

				var meta = (tableMeta != null && tableMeta.Rows.Count > 0) ? (ASObject)McpGetRows(tableMeta, null)[0] : new ASObject();
				ASObject result = new ASObject();
				((Hashtable)result).Add("meta", meta);
				((Hashtable)result).Add("clients", tableClients != null ? McpGetRows(tableClients, null) : new ArrayList());
				if (tableErrors.Rows.Count > 0)
					((Hashtable)result).Add("warnings", McpGetRows(tableErrors, null));

				int rowCount = tableClients?.Rows.Count ?? 0;

				// Display fields read windowStart, windowEnd, trailingMonths, totalRevenue, hhi
				// and concentrationLevel from meta. The instruction text gives the consumer the
				// HHI bands and the flag labels for the ranked clients table.
				ASObject display = makeDetailDisplay(
					new object[] {
						makeSection("Customer Concentration", new object[] {
							makeField("windowStart",        "Start",   "date"),
							makeField("windowEnd",          "End",     "date"),
							makeField("trailingMonths",     "Months",  null),
							makeField("currency",           "Currency",null),
							makeField("totalRevenue",       "Total Rev","currency"),
							makeField("clientCount",        "Clients", null),
							makeField("hhi",                "HHI",     null),
							makeField("concentrationLevel", "Risk",    null)
						})
					},
					"Lead with a 2-3 sentence summary: total revenue, client count, HHI value with its concentrationLevel interpretation (HHI < 1500 = low, 1500-2500 = moderate, > 2500 = high concentration risk), and the top client's % of revenue. Then render `clients[]` as a ranked table. Columns: # (rank) | Client (clientName) | Revenue | % of Total | Δ vs Prior (only if priorRevenue is not null on the row). Color each row by `severity` ('red' >= redThresholdPct, 'yellow' >= yellowThresholdPct, 'green' otherwise). When `flag` is set, append a one-word note next to the row: concentration_high → '⚠ high', concentration_medium → 'medium', concentration_growing → '↑ growing', revenue_falling → '↓ falling'. If meta.priorTotalRevenue is null, omit Δ columns. If `warnings[]` is non-empty, list each with a ⚠\uFE0F prefix above the table."
				);

				writeToLog($"ToolGetCustomerConcentration: Returning {rowCount} clients");
				return ToolSuccessResult(id, result,
					$"Customer concentration retrieved — {rowCount} clients.",
					display);
			}
			catch (Exception ex)
			{
				// Same catch pattern as the other tools: log the type, message and stack trace,
				// then return the message as a tool error.
				writeToLog("ToolGetCustomerConcentration: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetCustomerConcentration: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		/// <summary>
		/// Validates the date window itself before calling spApiAIGetTransactionRegister. It then
		/// returns ledger rows under transactions, paged by maxRows and cursor.
		/// </summary>
		private string ToolGetTransactionRegister(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetTransactionRegister: Method started");

				// Pull both date strings raw; we already validate non-blank below for either/or,
				// and convert to DateTime for the SP.
				string startDateRaw   = u.OverrideBlank(((Hashtable)args)["startDate"]);
				string endDateRaw     = u.OverrideBlank(((Hashtable)args)["endDate"]);

				string glAccountID      = u.OverrideBlank(((Hashtable)args)["glAccountID"]);
				string glCompanyID      = u.OverrideBlank(((Hashtable)args)["glCompanyID"]);
				string clientID         = u.OverrideBlank(((Hashtable)args)["clientID"]);
				string projectID        = u.OverrideBlank(((Hashtable)args)["projectID"]);
				string entity           = u.OverrideBlank(((Hashtable)args)["entity"]);
				string currencyID       = u.OverrideBlank(((Hashtable)args)["currencyID"]);
				string accountType      = u.OverrideBlank(((Hashtable)args)["accountType"]);
				int    includeReversed  = (int)    u.OverrideBlank(((Hashtable)args)["includeReversed"],  (long)1, "");
				int    flagsOnly        = (int)    u.OverrideBlank(((Hashtable)args)["flagsOnly"],        (long)0, "");
				string minAmountStr     = u.OverrideBlank(((Hashtable)args)["minAmount"]);
				// maxRows falls back to 250 and cursor to 0. Both go straight to the procedure,
				// and this method checks neither for negative or oversized values.
				int    maxRows          = (int)    u.OverrideBlank(((Hashtable)args)["maxRows"],          (long)250, "");
				int    cursor           = (int)    u.OverrideBlank(((Hashtable)args)["cursor"],           (long)0, "");

				// Presence is checked before parsing. A missing date returns a tool error before
				// any logging or database work.
				if (startDateRaw.Length == 0 || endDateRaw.Length == 0)
					return ToolErrorResult(id, "startDate and endDate are required (YYYY-MM-DD).");
				// DateTime.TryParse follows the current culture, so it can accept forms other than
				// the YYYY-MM-DD named in the message. Text with an impossible month or day fails
				// here and returns an error.
				if (!DateTime.TryParse(startDateRaw, out DateTime argStartDate))
					return ToolErrorResult(id, "startDate is not a valid date.");
				if (!DateTime.TryParse(endDateRaw, out DateTime argEndDate))
					return ToolErrorResult(id, "endDate is not a valid date.");

				writeToLog($"ToolGetTransactionRegister: {startDateRaw}..{endDateRaw}, glAccountID='{glAccountID}', entity='{entity}', flagsOnly={flagsOnly}");

				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey",       companyKey,                                       0, 0);
				d.AddParameter("@UserKey",          userKey,                                          0, 0);
				// Unlike the other three tools, the dates are passed as parsed DateTime values
				// through u.DBDateValue, not as raw strings through u.DBValue.
				d.AddParameter("@StartDate",        u.DBDateValue(argStartDate, false),               0, 0);
				d.AddParameter("@EndDate",          u.DBDateValue(argEndDate,   false),               0, 0);
				d.AddParameter("@GLAccountID",      u.DBValue(glAccountID),                           0, 0);
				d.AddParameter("@GLCompanyID",      u.DBValue(glCompanyID),                           0, 0);
				d.AddParameter("@ClientID",         u.DBValue(clientID),                              0, 0);
				d.AddParameter("@ProjectID",        u.DBValue(projectID),                             0, 0);
				d.AddParameter("@Entity",           u.DBValue(entity),                                0, 0);
				d.AddParameter("@CurrencyID",       u.DBValue(currencyID),                            0, 0);
				d.AddParameter("@IncludeReversed",  (long)includeReversed,                            0, 0);
				d.AddParameter("@FlagsOnly",        (long)flagsOnly,                                  0, 0);
				d.AddParameter("@MaxRows",          (long)maxRows,                                    0, 0);
				d.AddParameter("@Cursor",           (long)cursor,                                     0, 0);
				// accountType must parse as a 16-bit short before it is widened to long. For
				// example, '3' sends 3, while '70000' is outside the short range, fails TryParse,
				// and leaves @AccountType off the call.
				if (accountType.Length > 0 && short.TryParse(accountType, out short parsedAccountType))
					d.AddParameter("@AccountType", (long)parsedAccountType, 0, 0);
				// minAmount follows the same rule as the other optional decimals: it is sent only
				// when non-empty and parseable.
				if (minAmountStr.Length > 0 && decimal.TryParse(minAmountStr, out decimal parsedMinAmount))
					d.AddParameter("@MinAmount", parsedMinAmount, 0, 0);

				DataSet ds = d.ExecuteDataset("spApiAIGetTransactionRegister");

				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolGetTransactionRegister: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				// Table 0 holds errors or warnings. A single table means the procedure rejected
				// the request.
				DataTable tableErrors = ds.Tables[0];
				if (ds.Tables.Count == 1)
				{
					string bizError = tableErrors.Rows.Count > 0
						? u.OverrideBlank(tableErrors.Rows[0]["errorMessage"], "Transaction register error.")
						: "Transaction register error.";
					writeToLog("ToolGetTransactionRegister: Fatal error from SP - " + bizError);
					return ToolErrorResult(id, bizError);
				}

				// With exactly two tables, tableTransactions is null, transactions is an empty
				// list and the reported count is 0.
				DataTable tableMeta         = ds.Tables.Count > 1 ? ds.Tables[1] : null;
				DataTable tableTransactions = ds.Tables.Count > 2 ? ds.Tables[2] : null;

				var meta = (tableMeta != null && tableMeta.Rows.Count > 0) ? (ASObject)McpGetRows(tableMeta, null)[0] : new ASObject();
				ASObject result = new ASObject();
				((Hashtable)result).Add("meta",         meta);
				((Hashtable)result).Add("transactions", tableTransactions != null ? McpGetRows(tableTransactions, null) : new ArrayList());
				if (tableErrors.Rows.Count > 0)
					((Hashtable)result).Add("warnings", McpGetRows(tableErrors, null));

				int rowCount = tableTransactions?.Rows.Count ?? 0;

				// The display reads counts and debit and credit totals from meta. The instruction
				// text covers review flags, debit and credit formatting, and the truncated-meta
				// note telling the user to pass cursor for the next page.
				ASObject display = makeDetailDisplay(
					new object[] {
						makeSection("Transaction Register", new object[] {
							makeField("windowStart",       "Start",       "date"),
							makeField("windowEnd",         "End",         "date"),
							makeField("currency",          "Currency",    null),
							makeField("rowCount",          "Rows",        null),
							makeField("totalDebits",       "Debits",      "currency"),
							makeField("totalCredits",      "Credits",     "currency"),
							makeField("reversedCount",     "Reversed",    null),
							makeField("uncategorizedCount","Uncategorized",null),
							makeField("reviewBlankCount",  "Blank-memo JEs",null)
						})
					},
					"Lead with a 1-2 sentence summary: row count, total debits/credits, and a callout for each non-zero meta count among reversedCount / uncategorizedCount / reviewBlankCount. If all three are zero, say 'No review flags raised — the period looks clean.' Then render `transactions[]` as a table. Columns: Date | Account (accountNumber + accountName) | Source (entity + reference) | Memo | Debit | Credit. Color each row by `severity` ('red' = reversed, 'yellow' = uncategorized/review_blank, 'green' = clean). When `flag` is set, append a short note: reversed → '↩ reversed', uncategorized → '? uncategorized', review_blank → 'JE missing memo'. Format Debit/Credit as currency (blank when zero — debits and credits never both populate on the same row). If `truncated` in meta is true, note 'Showing first N — pass cursor=N for the next page.' Suggestion: re-run with flagsOnly=1 to get a close-of-month worklist of only the rows needing review."
				);

				writeToLog($"ToolGetTransactionRegister: Returning {rowCount} transactions");
				return ToolSuccessResult(id, result,
					$"Transaction register retrieved — {rowCount} entries.",
					display);
			}
			catch (Exception ex)
			{
				// Any exception is logged with its stack trace and returned as an error result, so
				// callers always get a response string.
				writeToLog("ToolGetTransactionRegister: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetTransactionRegister: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		/// <summary>
		/// Reads vendor payment filters and threshold amounts, calls spApiAIGetVendorPayments, and
		/// returns per-vendor totals under vendors. Like the register it pages with maxRows and
		/// cursor, but its dates are passed as strings with no parsing here.
		/// </summary>
		private string ToolGetVendorPayments(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetVendorPayments: Method started");

				string startDate      = u.OverrideBlank(((Hashtable)args)["startDate"]);
				string endDate        = u.OverrideBlank(((Hashtable)args)["endDate"]);
				string asOfDate       = u.OverrideBlank(((Hashtable)args)["asOfDate"]);
				string vendorID       = u.OverrideBlank(((Hashtable)args)["vendorID"]);
				string glCompanyID    = u.OverrideBlank(((Hashtable)args)["glCompanyID"]);
				// The fallbacks are contractorsOnly 0, aboveThresholdOnly 0 and postedOnly 1, with
				// maxRows 250 and cursor 0 as in the register tool.
				int    contractorsOnly        = (int)u.OverrideBlank(((Hashtable)args)["contractorsOnly"],        (long)0, "");
				int    aboveThresholdOnly     = (int)u.OverrideBlank(((Hashtable)args)["aboveThresholdOnly"],     (long)0, "");
				int    postedOnly             = (int)u.OverrideBlank(((Hashtable)args)["postedOnly"],             (long)1, "");
				int    maxRows                = (int)u.OverrideBlank(((Hashtable)args)["maxRows"],                (long)250, "");
				int    cursor                 = (int)u.OverrideBlank(((Hashtable)args)["cursor"],                 (long)0, "");
				// Both threshold amounts are optional decimal strings. This method sets no dollar
				// figure of its own, so when they are absent the procedure's handling decides.
				string thresholdAmountStr     = u.OverrideBlank(((Hashtable)args)["thresholdAmount"]);
				string nearThresholdAmountStr = u.OverrideBlank(((Hashtable)args)["nearThresholdAmount"]);

				writeToLog($"ToolGetVendorPayments: window={startDate}..{endDate}, contractorsOnly={contractorsOnly}, aboveThresholdOnly={aboveThresholdOnly}");

				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey",         companyKey,                       0, 0);
				d.AddParameter("@UserKey",            userKey,                          0, 0);
				d.AddParameter("@StartDate",          u.DBValue(startDate),             0, 0);
				d.AddParameter("@EndDate",            u.DBValue(endDate),               0, 0);
				d.AddParameter("@AsOfDate",           u.DBValue(asOfDate),              0, 0);
				d.AddParameter("@VendorID",           u.DBValue(vendorID),              0, 0);
				d.AddParameter("@GLCompanyID",        u.DBValue(glCompanyID),           0, 0);
				d.AddParameter("@ContractorsOnly",    (long)contractorsOnly,            0, 0);
				d.AddParameter("@AboveThresholdOnly", (long)aboveThresholdOnly,         0, 0);
				d.AddParameter("@PostedOnly",         (long)postedOnly,                 0, 0);
				d.AddParameter("@MaxRows",            (long)maxRows,                    0, 0);
				d.AddParameter("@Cursor",             (long)cursor,                     0, 0);
				// For example, thresholdAmount '600' sends 600, while '600 dollars' fails TryParse
				// and omits @ThresholdAmount. Each amount is checked independently.
				if (thresholdAmountStr.Length > 0 && decimal.TryParse(thresholdAmountStr, out decimal thresholdAmount))
					d.AddParameter("@ThresholdAmount", thresholdAmount, 0, 0);
				if (nearThresholdAmountStr.Length > 0 && decimal.TryParse(nearThresholdAmountStr, out decimal nearThresholdAmount))
					d.AddParameter("@NearThresholdAmount", nearThresholdAmount, 0, 0);

				DataSet ds = d.ExecuteDataset("spApiAIGetVendorPayments");

				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolGetVendorPayments: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				// Same table-0 convention as the other tools: error rows, fatal when it is the
				// only table returned.
				DataTable tableErrors = ds.Tables[0];
				if (ds.Tables.Count == 1)
				{
					string bizError = tableErrors.Rows.Count > 0
						? u.OverrideBlank(tableErrors.Rows[0]["errorMessage"], "Vendor payments error.")
						: "Vendor payments error.";
					writeToLog("ToolGetVendorPayments: Fatal error from SP - " + bizError);
					return ToolErrorResult(id, bizError);
				}

				// tableVendors is null when only two tables come back, giving an empty vendors
				// list and a count of 0.
				DataTable tableMeta   = ds.Tables.Count > 1 ? ds.Tables[1] : null;
				DataTable tableVendors = ds.Tables.Count > 2 ? ds.Tables[2] : null;

				var meta = (tableMeta != null && tableMeta.Rows.Count > 0) ? (ASObject)McpGetRows(tableMeta, null)[0] : new ASObject();
				ASObject result = new ASObject();
				((Hashtable)result).Add("meta",    meta);
				((Hashtable)result).Add("vendors", tableVendors != null ? McpGetRows(tableVendors, null) : new ArrayList());
				if (tableErrors.Rows.Count > 0)
					((Hashtable)result).Add("warnings", McpGetRows(tableErrors, null));

				int rowCount = tableVendors?.Rows.Count ?? 0;

				// The instruction text branches on meta.contractorsOnly, using a 1099 prep summary
				// when true and a general payables summary when false. It also describes flag
				// notes, row colors and the truncated paging note.
				ASObject display = makeDetailDisplay(
					new object[] {
						makeSection("Vendor Payments", new object[] {
							makeField("windowStart",            "Start",        "date"),
							makeField("windowEnd",              "End",          "date"),
							makeField("currency",               "Currency",     null),
							makeField("totalPaid",              "Total Paid",   "currency"),
							makeField("rowCount",               "Vendors",      null),
							makeField("contractorCount",        "1099-eligible",null),
							makeField("candidateCount1099",     "≥ Threshold",  null),
							makeField("missingW9Count",         "Missing W-9",  null),
							makeField("nearThresholdCount",     "Near Threshold",null)
						})
					},
					"If meta.contractorsOnly = true, treat this as a 1099 prep view: lead with 'Open with: Prepared for review by your accountant — not tax advice.' Then summarize: '<candidateCount1099> contractors at or above the $<thresholdAmount> threshold; <missingW9Count> are missing W-9s; <nearThresholdCount> are within striking distance.' If meta.contractorsOnly = false, treat this as a general AP cash-out summary: lead with totalPaid and vendor count. Then render `vendors[]` as a table. Columns: Vendor (vendorName) | Total Paid | Payments | Last Paid | 1099? | W-9? | Status. Color rows by `severity` ('red' = contractor over threshold with no W-9; 'yellow' = over/near threshold or missing W-9; 'green' = clean or non-1099). Render flags as short notes: missing_w9_over_threshold → '⚠ NEEDS W-9 - over $600', over_1099_threshold → '✓ 1099 candidate', near_1099_threshold → '↗ watch - near $600', missing_w9 → 'missing W-9'. Format currency normally. Show '—' for null lastPaymentDate. If `truncated` in meta is true, note 'Showing first N — pass cursor=N for the next page.' End with action items: 'Collect W-9s from: <list of missing-w9 names>' and 'Verify if any near-threshold vendors had more activity not yet posted.' Reminder: this is prep material, not filed. The user's accountant validates final 1099 candidates."
				);

				writeToLog($"ToolGetVendorPayments: Returning {rowCount} vendors");
				return ToolSuccessResult(id, result,
					$"Vendor payments retrieved — {rowCount} vendors.",
					display);
			}
			catch (Exception ex)
			{
				// Exceptions are logged and turned into an error result with the message, the same
				// as in the other tools.
				writeToLog("ToolGetVendorPayments: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetVendorPayments: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
	} // end class MCPHandler
}
