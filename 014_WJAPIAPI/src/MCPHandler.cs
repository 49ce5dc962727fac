/*
 * Seven MCP tool handlers share one pattern: read named values from the args ASObject, register
 * stored-procedure parameters on d, run ExecuteDataset and turn the result tables into a content
 * object plus a display prompt passed to ToolSuccessResult. Three tools read metrics (DSO,
 * financial targets, client health) and four work on expense envelopes and receipts. Each call
 * starts with d.RemoveParameters, then adds @CompanyKey and @UserKey from the handler's companyKey
 * and userKey before its own parameters. Table 0 is checked for errors first and its leftover rows
 * often become warnings, though which table holds the main rows varies by tool. Every handler
 * catches any exception and returns it through ToolErrorResult instead of throwing.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
	/// <summary>
	/// MCP (Model Context Protocol) handler
	/// </summary>
	public partial class MCPHandler : APIBase
	{
		#region "Constants"
		/// <summary>
		/// Constants declared here are visible to every part of this partial class.
		/// </summary>
		const string PROTOCOL_VERSION = "2024-11-05";
		const string SERVER_NAME = "evrebex-mcp";
		const string SERVER_VERSION = "1.0.0";
		#endregion

		#region "ToolGetDSO"

		/// <summary>
		/// Tool: wj_get_dso - Returns current DSO computed as-of a date, with prior-period comparison,
		/// underlying inputs, and traffic-light severity
		/// </summary>
		string ToolGetDSO(object id, ASObject args)
		{
			// Any exception below is logged and returned as an error result carrying its message,
			// so the caller gets a result string instead of an exception.
			try
			{
				writeToLog("ToolGetDSO: Method started");

				// The asOfDate argument is held in startDate and sent as @AsOfDate through
				// u.DBValue; unlike the financial-targets tool, it is never parsed or checked as a
				// date here.
				string startDate = u.OverrideBlank(args["asOfDate"]);
				string glCompanyID = u.OverrideBlank(args["glCompanyID"]);
				// 90 and 1 are the fallback values handed to OverrideBlank; the result is cast to
				// int and widened back to long when it is added as a parameter.
				int revenueWindowDays = (int)u.OverrideBlank(args["revenueWindowDays"], 90L);
				int includeComparison = (int)u.OverrideBlank(args["includeComparison"], 1L);
				// The severity thresholds stay as text so that leaving them out can be told apart
				// from a numeric value.
				string redDsoStr = u.OverrideBlank(args["redDSO"]);
				string yellowDsoStr = u.OverrideBlank(args["yellowDSO"]);

				writeToLog($"ToolGetDSO: asOfDate='{startDate}', glCompanyID='{glCompanyID}', revenueWindowDays={revenueWindowDays}");

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@UserKey", userKey);
				d.AddParameter("@AsOfDate", u.DBValue(startDate));
				d.AddParameter("@RevenueWindowDays", (long)revenueWindowDays);
				d.AddParameter("@GLCompanyID", u.DBValue(glCompanyID));
				d.AddParameter("@IncludeComparison", (long)includeComparison);
				// A threshold is sent only if its text parses as an int, so "80" adds @RedDSO = 80
				// while blank or "abc" leaves the parameter out entirely.
				if (redDsoStr.Length > 0 && int.TryParse(redDsoStr, out int redParsed)) d.AddParameter("@RedDSO", (long)redParsed);
				if (yellowDsoStr.Length > 0 && int.TryParse(yellowDsoStr, out int yellowParsed)) d.AddParameter("@YellowDSO", (long)yellowParsed);

				DataSet ds = d.ExecuteDataset("spApiAIGetDSO");
				// A null DataSet or one with no tables is reported before any table is indexed.
				if (ds == null || ds.Tables.Count == 0) return ToolErrorResult(id, "No response from database.");

				DataTable combined = ds.Tables[0];
				// getCombinedErrorMessage is given no table, so it is only called right after
				// AItableErrorsExist has examined table 0; the string argument is the fallback
				// text.
				if (AItableErrorsExist(combined)) return ToolErrorResult(id, getCombinedErrorMessage("DSO query failed."));

				// The metrics sit in the second table and only its first row becomes the dso
				// object; a missing or empty table yields an empty object, not an error.
				DataTable dsoTable = ds.Tables.Count > 1 ? ds.Tables[1] : null;
				ASObject content = new ASObject();
				content.Add("dso", (dsoTable != null && dsoTable.Rows.Count > 0) ? McpGetRows(dsoTable)[0] : new ASObject());
				// Rows left in table 0 once the error check passes are returned as warnings; with
				// no rows the warnings key is not added at all.
				if (combined.Rows.Count > 0) content.Add("warnings", McpGetRows(combined));

				// Field keys must match the column names of the dso row. The formula in the prompt
				// works out as, for example, 300,000 open AR ÷ 900,000 revenue × 90 days = 30
				// days.
				ASObject displayPrompt = makeDetailDisplay(new[] {
					makeSection("Days Sales Outstanding", new[] {
						makeField("asOf", "As of", "date"),
						makeField("dso", "DSO (days)"),
						makeField("priorDso", "Prior DSO"),
						makeField("dsoDelta", "Δ vs Prior"),
						makeField("endingAR", "Open AR", "currency"),
						makeField("trailingRevenue", "Trailing Revenue", "currency"),
						makeField("revenueWindowDays", "Window (days)")
					})
				},
				"Lead with a one-line headline: 'DSO {dso} days' colored by severity (red ≥75, yellow ≥60, green else). " +
				"Show the prior-period DSO and the delta (a rising DSO is unfavorable — collections slowing). " +
				"DSO = open AR ÷ trailing billed revenue × window days. " +
				"If severity='gray' (no revenue in window), say DSO can't be computed rather than showing 0. " +
				"If warnings[] present, list each with ⚠\uFE0F.");

				writeToLog("ToolGetDSO: Returning DSO metrics");
				return ToolSuccessResult(id, content, "DSO retrieved successfully.", displayPrompt);
			}
			catch (Exception ex)
			{
				// Type name, message and stack trace are logged separately, but only the message
				// reaches the caller.
				writeToLog("ToolGetDSO: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetDSO: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
		#endregion

		#region "ToolGetFinancialTargets"

		/// <summary>
		/// Tool: wj_get_financial_targets - Returns budgeted revenue/COGS/expense/net-income versus actual for
		/// the period, plus raw percentage variance and a traffic-light severity per category
		/// </summary>
		string ToolGetFinancialTargets(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetFinancialTargets: Method started");

				// Dates here are read as text and then parsed, unlike the DSO and client-health
				// tools, which send their date text straight through.
				string startDate = u.OverrideBlank(args["startDate"]);
				string endDate = u.OverrideBlank(args["endDate"]);
				string budgetName = u.OverrideBlank(args["budgetName"]);
				string glCompanyID = u.OverrideBlank(args["glCompanyID"]);
				int includeActual = (int)u.OverrideBlank(args["includeActual"], 1L);

				// Emptiness is tested before parsing so a missing date gets the "required" message
				// instead of the "not valid" one.
				if (startDate.Length == 0 || endDate.Length == 0) return ToolErrorResult(id, "startDate and endDate are required (YYYY-MM-DD).");
				// DateTime.TryParse follows the server's current culture, so formats other than
				// the one named in the message can also pass.
				if (!DateTime.TryParse(startDate, out DateTime startDt)) return ToolErrorResult(id, "startDate is not a valid date. Use YYYY-MM-DD format.");
				if (!DateTime.TryParse(endDate, out DateTime endDt)) return ToolErrorResult(id, "endDate is not a valid date. Use YYYY-MM-DD format.");

				writeToLog($"ToolGetFinancialTargets: range {startDate}..{endDate}, budgetName='{budgetName}', glCompanyID='{glCompanyID}'");

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@UserKey", userKey);
				d.AddParameter("@StartDate", u.DBDateValue(startDt, false));
				d.AddParameter("@EndDate", u.DBDateValue(endDt, false));
				d.AddParameter("@BudgetName", u.DBValue(budgetName));
				d.AddParameter("@GLCompanyID", u.DBValue(glCompanyID));
				d.AddParameter("@IncludeActual", (long)includeActual);

				DataSet ds = d.ExecuteDataset("spApiAIGetFinancialTargets");
				if (ds == null || ds.Tables.Count == 0) return ToolErrorResult(id, "No response from database.");

				DataTable combined = ds.Tables[0];
				// This procedure signals a fatal error by returning only the combined table; the
				// first row's errorMessage, or the fallback text when there are no rows, becomes
				// the error. AItableErrorsExist is not used here, so with two or more tables every
				// row of table 0 is treated as a warning.
				if (ds.Tables.Count == 1)
				{
					// Fatal error path: SP returned only the combined-errors table
					string fatal = combined.Rows.Count > 0 ? u.OverrideBlank(combined.Rows[0]["errorMessage"], "Financial targets error.") : "Financial targets error.";
					writeToLog("ToolGetFinancialTargets: Fatal error from SP - " + fatal);
					return ToolErrorResult(id, fatal);
				}

				// Table 1 holds one meta row and table 2 holds the per-category rows.
				DataTable metaTable = ds.Tables.Count > 1 ? ds.Tables[1] : null;
				DataTable categoriesTable = ds.Tables.Count > 2 ? ds.Tables[2] : null;

				ASObject content = new ASObject();
				content.Add("meta", (metaTable != null && metaTable.Rows.Count > 0) ? McpGetRows(metaTable)[0] : new ASObject());
				// A missing categories table becomes an empty list, so callers always receive an
				// array.
				content.Add("categories", categoriesTable != null ? McpGetRows(categoriesTable) : new System.Collections.ArrayList());
				if (combined.Rows.Count > 0) content.Add("warnings", McpGetRows(combined));

				// Only meta fields appear in the detail section; the category rows are described
				// to the client through the prompt text.
				ASObject displayPrompt = makeDetailDisplay(new[] {
					makeSection("Financial Targets", new[] {
						makeField("budgetName", "Budget"),
						makeField("windowStart", "Start", "date"),
						makeField("windowEnd", "End", "date")
					})
				},
				"Render `categories[]` as a table: Category | Budgeted | Actual | Variance | Variance %. Categories are Revenue, COGS, Expense, NetIncome. " +
				"Format amounts as currency. Color each row by `severity` (green on/above target for Revenue/NetIncome, or on/under budget for COGS/Expense). " +
				"For pipeline-coverage math, the revenue target is categories[Revenue].budgetedAmount. " +
				"If actualAmount is null, includeActual was off — show only the Budgeted column. " +
				"If warnings[] present (e.g. no active budget, or multiple), surface each with ⚠\uFE0F above the table.");

				// The null-conditional count gives 0 when there is no categories table.
				int catCount = categoriesTable?.Rows.Count ?? 0;
				writeToLog($"ToolGetFinancialTargets: Returning {catCount} categories");
				return ToolSuccessResult(id, content, "Financial targets retrieved successfully.", displayPrompt);
			}
			catch (Exception ex)
			{
				writeToLog("ToolGetFinancialTargets: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetFinancialTargets: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
		#endregion

		#region "ToolGetClientHealth"

		/// <summary>
		/// Tool: wj_get_client_health - The CEO's relationship lens: per client, trailing revenue with a
		/// prior-period compare, margin %, open-AR risk, and whether any active project is over budget
		/// </summary>
		string ToolGetClientHealth(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetClientHealth: Method started");

				// asOfDate, startDate and endDate are all passed on as raw text, with no parsing
				// or checks here.
				string asOfDate = u.OverrideBlank(args["asOfDate"]);
				string startDate = u.OverrideBlank(args["startDate"]);
				string endDate = u.OverrideBlank(args["endDate"]);
				string glCompanyID = u.OverrideBlank(args["glCompanyID"]);
				// 12 trailing months and a top-50 cut are the fallbacks handed to OverrideBlank.
				int trailingMonths = (int)u.OverrideBlank(args["trailingMonths"], 12L);
				int topN = (int)u.OverrideBlank(args["topN"], 50L);
				string minRevenueStr = u.OverrideBlank(args["minRevenue"]);

				writeToLog($"ToolGetClientHealth: asOfDate='{asOfDate}', trailingMonths={trailingMonths}, glCompanyID='{glCompanyID}'");

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@UserKey", userKey);
				d.AddParameter("@AsOfDate", u.DBValue(asOfDate));
				d.AddParameter("@StartDate", u.DBValue(startDate));
				d.AddParameter("@EndDate", u.DBValue(endDate));
				d.AddParameter("@TrailingMonths", (long)trailingMonths);
				d.AddParameter("@GLCompanyID", u.DBValue(glCompanyID));
				d.AddParameter("@TopN", (long)topN);
				// minRevenue is sent only if it parses as a decimal in the current culture, so
				// "5000" adds 5000 while "five" adds nothing.
				if (minRevenueStr.Length > 0 && decimal.TryParse(minRevenueStr, out decimal minRevVal)) d.AddParameter("@MinRevenue", minRevVal);

				DataSet ds = d.ExecuteDataset("spApiAIGetClientHealth");
				if (ds == null || ds.Tables.Count == 0) return ToolErrorResult(id, "No response from database.");

				DataTable combined = ds.Tables[0];
				if (AItableErrorsExist(combined)) return ToolErrorResult(id, getCombinedErrorMessage("Client health query failed."));

				// The layout of the result is detected from table 0's columns: if it has
				// errorType, it is the error/warning table and the clients are in table 1. If that
				// column is missing, or no second table exists, table 0 itself is used as the
				// client list.
				bool combinedHasErrorType = combined.Columns.Contains("errorType");
				DataTable clients = (combinedHasErrorType && ds.Tables.Count > 1) ? ds.Tables[1] : combined;
				int clientCount = clients?.Rows.Count ?? 0;

				ASObject content = new ASObject();
				// Warnings are only taken from table 0 when it is the error/warning table, so
				// client rows are not reported as warnings.
				if (combinedHasErrorType && combined.Rows.Count > 0) content.Add("warnings", McpGetRows(combined));
				content.Add("clients", (clients != null && clients.Rows.Count > 0) ? McpGetRows(clients) : new System.Collections.ArrayList());

				// Column keys must match the client row's column names; the sort order and
				// highlighting rules live only in the prompt text.
				ASObject displayPrompt = makeListDisplay(null, null,
					new[] {
						makeColumn("clientName", "Client"),
						makeColumn("revenue", "Revenue", "currency"),
						makeColumn("revenueDeltaPct", "vs Prior %"),
						makeColumn("percentOfTotal", "% of Total"),
						makeColumn("grossMarginPct", "Margin %"),
						makeColumn("projectsStartedInWindow", "New Projects"),
						makeColumn("openAR", "Open AR", "currency"),
						makeColumn("oldestOpenInvoiceDays", "Oldest AR (days)"),
						makeColumn("severity", "Flag")
					},
					new ASObject[] { },
					"Render as a client health matrix, worst severity first (red, then yellow, then green). " +
					"Color each row by `severity`. flag values: revenue_declining / slow_pay / margin_low / delivery_risk (over-budget projects) / volume_declining / revenue_softening / healthy. " +
					"Highlight any client that is both high `percentOfTotal` (>20%) AND red — that's concentration + risk, the CEO's #1 relationship to protect. " +
					"changeOrderAmount and overBudgetProjects indicate scope creep. Money is home-currency; margin is lifetime-to-date, revenue is windowed.");

				writeToLog($"ToolGetClientHealth: Returning {clientCount} clients");
				// The count in the message is the number of client rows, 0 when there are none.
				return ToolSuccessResult(id, content, $"Client health retrieved — {clientCount} clients.", displayPrompt);
			}
			catch (Exception ex)
			{
				writeToLog("ToolGetClientHealth: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetClientHealth: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
		#endregion

		#region "ToolSubmitExpenseEnvelope"

		/// <summary>
		/// Tool: wj_submit_expense_envelope - Submit an expense envelope for processing.
		/// Changes status from Unsubmitted to Submitted. If user is the expense approver, auto-approves.
		/// </summary>
		string ToolSubmitExpenseEnvelope(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolSubmitExpenseEnvelope: Method started");

				string envelopeNumber = u.OverrideBlank(args["envelopeNumber"]);
				string approvalComments = u.OverrideBlank(args["approvalComments"]);
				string submittedByUserName = u.OverrideBlank(args["submittedByUserName"]);

				// Logging comes before the required-field check, so rejected calls still leave a
				// trace.
				writeToLog("ToolSubmitExpenseEnvelope: envelopeNumber='" + envelopeNumber + "', submittedByUserName='" + submittedByUserName + "'");

				// envelopeNumber is the only required argument; comments and user name are
				// optional.
				if (envelopeNumber.Length == 0) return ToolErrorResult(id, "envelopeNumber is required.");

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@UserKey", userKey);
				d.AddParameter("@ExpenseEnvelopeNumber", envelopeNumber);
				// Optional values are added only when non-empty, so blank text never reaches the
				// procedure as an empty string.
				if (approvalComments.Length > 0) d.AddParameter("@ApprovalComments", approvalComments);
				if (submittedByUserName.Length > 0) d.AddParameter("@SubmittedByUserName", submittedByUserName);

				DataSet ds = d.ExecuteDataset("spApiAIExpenseEnvelopeSubmit");
				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolSubmitExpenseEnvelope: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				DataTable dt = ds.Tables[0];

				// Table 0 is checked for errors before it is used as either warnings or the
				// envelope row.
				if (AItableErrorsExist(dt))
				{
					string errMsg = getCombinedErrorMessage("Expense envelope submit error.");
					writeToLog("ToolSubmitExpenseEnvelope: Error - " + errMsg);
					return ToolErrorResult(id, errMsg);
				}

				// With two or more tables, the envelope comes from table 1 and table 0 holds
				// warnings; with one table, table 0 is read as the envelope itself.
				DataTable envelopeTable = (ds.Tables.Count > 1) ? ds.Tables[1] : dt;

				ASObject resultObj = new ASObject();
				resultObj.Add("envelope", envelopeTable.Rows.Count > 0 ? McpGetRows(envelopeTable) : new System.Collections.ArrayList());
				// Warnings are added only in the multi-table case, so a single table's rows are
				// not returned as both envelope and warnings.
				if (ds.Tables.Count > 1 && dt.Rows.Count > 0) resultObj.Add("warnings", McpGetRows(dt));

				ASObject displayPrompt = makeDetailDisplay(new[] {
					makeSection("Expense Envelope Submitted", new[] {
						makeField("envelopeNumber", "Envelope #"),
						makeField("statusLabel", "Status"),
						makeField("expenseEnvelopeKey", "Envelope Key")
					})
				},
				"Show the result as a confirmation card. Highlight the envelope number and the new status (Submitted or Approved). If status is Approved, note that it was automatically approved because the submitter is the expense approver. If warnings are present, display each one below the card with a ⚠\uFE0F prefix.");

				// The status shown in the message defaults to "Submitted" and is replaced by the
				// first envelope row's statusLabel when that column exists. For example,
				// "Approved" for envelope 42 gives "Expense envelope 42 approved successfully."
				string statusLabel = "Submitted";
				if (envelopeTable.Rows.Count > 0 && envelopeTable.Columns.Contains("statusLabel"))
					statusLabel = u.OverrideBlank(envelopeTable.Rows[0]["statusLabel"], "Submitted");
				writeToLog("ToolSubmitExpenseEnvelope: Envelope submitted successfully with status '" + statusLabel + "'");

				return ToolSuccessResult(id, resultObj, "Expense envelope " + envelopeNumber + " " + statusLabel.ToLower() + " successfully.", displayPrompt);
			}
			catch (Exception ex)
			{
				writeToLog("ToolSubmitExpenseEnvelope: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolSubmitExpenseEnvelope: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
		#endregion

		#region "ToolAddExpenseReceipt"

		/// <summary>
		/// Tool: wj_add_expense_receipt - Add a single expense receipt to an expense envelope.
		/// If no envelope number is provided, a new envelope is auto-created.
		/// Returns the new receipt key and envelope key.
		/// </summary>
		string ToolAddExpenseReceipt(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolAddExpenseReceipt: Method started");

				// A blank envelopeNumber is still sent through u.DBValue, and per the summary
				// above the procedure then creates a new envelope.
				string envelopeNumber = u.OverrideBlank(args["envelopeNumber"]);
				string expenseDateStr = u.OverrideBlank(args["expenseDate"]);
				string itemCode = u.OverrideBlank(args["itemCode"]);
				string projectNumber = u.OverrideBlank(args["projectNumber"]);
				string taskID = u.OverrideBlank(args["taskID"]);
				string description = u.OverrideBlank(args["description"]);
				string comments = u.OverrideBlank(args["comments"]);
				// Receipts default to billable (1) and to no paper receipt (0) when these
				// arguments are absent.
				int billableFlag = (int)u.OverrideBlank(args["billable"], 1L);
				int paperReceipt = (int)u.OverrideBlank(args["paperReceipt"], 0L);

				writeToLog("ToolAddExpenseReceipt: envelopeNumber='" + envelopeNumber + "', expenseDate='" + expenseDateStr + "', itemCode='" + itemCode + "', projectNumber='" + projectNumber + "'");

				// expenseDate and actualCost are the only required inputs, checked in that order,
				// so an empty date is reported even when the cost is missing too.
				if (expenseDateStr.Length == 0) return ToolErrorResult(id, "expenseDate is required.");

				DateTime dtExpenseDate;
				if (!DateTime.TryParse(expenseDateStr, out dtExpenseDate))
					return ToolErrorResult(id, "expenseDate is not a valid date. Use YYYY-MM-DD format.");

				// Parse and validate actual cost
				string actualCostStr = u.OverrideBlank(args["actualCost"]);
				if (actualCostStr.Length == 0) return ToolErrorResult(id, "actualCost is required.");
				decimal actualCostVal;
				// Parsing uses the current culture; "12.50" is accepted and "twelve" is rejected
				// before any database call.
				if (!decimal.TryParse(actualCostStr, out actualCostVal))
					return ToolErrorResult(id, "actualCost must be a numeric value.");

				// Parse billable cost (optional)
				string billableCostStr = u.OverrideBlank(args["billableCost"]);
				// decimal.TryParse sets its output to 0 on failure, so an unparsable billableCost
				// ends up as 0, the same as an empty one.
				decimal billableCostVal = 0;
				if (billableCostStr.Length > 0)
					decimal.TryParse(billableCostStr, out billableCostVal);

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@UserKey", userKey);
				d.AddParameter("@ExpenseEnvelopeNumber", u.DBValue(envelopeNumber));
				d.AddParameter("@ExpenseDate", u.DBDateValue(dtExpenseDate, false));
				// itemCode is omitted when blank instead of being sent through u.DBValue like the
				// other text fields.
				if (itemCode.Length > 0) d.AddParameter("@ItemCode", itemCode);
				d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
				d.AddParameter("@TaskID", u.DBValue(taskID));
				d.AddParameter("@ActualCost", actualCostVal);
				d.AddParameter("@Description", u.DBValue(description));
				d.AddParameter("@Comments", u.DBValue(comments));
				d.AddParameter("@Billable", (long)billableFlag);
				// @BillableCost is sent only when positive, so 0, negative or unparsable values
				// leave the parameter out.
				if (billableCostVal > 0) d.AddParameter("@BillableCost", billableCostVal);
				d.AddParameter("@PaperReceipt", (long)paperReceipt);

				DataSet ds = d.ExecuteDataset("spApiAIExpenseReceiptInsert");
				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolAddExpenseReceipt: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				DataTable dt = ds.Tables[0];

				if (AItableErrorsExist(dt))
				{
					string errMsg = getCombinedErrorMessage("Expense receipt error.");
					writeToLog("ToolAddExpenseReceipt: Error - " + errMsg);
					return ToolErrorResult(id, errMsg);
				}

				// Here table 0 is the result row itself, so an empty table after the error check
				// means the insert returned nothing.
				if (dt.Rows.Count == 0)
				{
					writeToLog("ToolAddExpenseReceipt: Receipt operation failed - no result returned");
					return ToolErrorResult(id, "Expense receipt operation failed — no result returned.");
				}

				// Both key columns are read again from the first DataRow, with 0 as
				// OverrideBlank's fallback, and written over the converted row; a key column that
				// is absent leaves the row as converted.
				System.Collections.ArrayList rows = McpGetRows(dt);
				if (rows.Count > 0)
				{
					ASObject row = (ASObject)rows[0];
					if (dt.Columns.Contains("expenseReceiptKey")) row["expenseReceiptKey"] = u.OverrideBlank(dt.Rows[0]["expenseReceiptKey"], 0L);
					if (dt.Columns.Contains("expenseEnvelopeKey")) row["expenseEnvelopeKey"] = u.OverrideBlank(dt.Rows[0]["expenseEnvelopeKey"], 0L);
				}

				ASObject resultObj = new ASObject();
				resultObj.Add("receipt", rows);
				// Warnings come from table 1 in this tool, the reverse of the submit tool, where
				// table 0 holds them.
				if (ds.Tables.Count > 1 && ds.Tables[1].Rows.Count > 0) resultObj.Add("warnings", McpGetRows(ds.Tables[1]));

				ASObject displayPrompt = makeDetailDisplay(new[] {
					makeSection("Expense Receipt Added", new[] {
						makeField("envelopeNumber", "Envelope #"),
						makeField("expenseEnvelopeKey", "Envelope Key"),
						makeField("expenseReceiptKey", "Receipt Key")
					})
				},
				"Show the result as a confirmation card. Highlight the envelope number so the user knows which envelope received the receipt. If warnings are present, display each one below the card.");

				// The auto-created note depends only on whether envelopeNumber was blank on input,
				// not on anything the procedure returned.
				string envInfo = envelopeNumber.Length == 0 ? " A new expense envelope was auto-created." : "";
				writeToLog("ToolAddExpenseReceipt: Receipt added successfully." + envInfo);

				return ToolSuccessResult(id, resultObj, "Expense receipt added successfully." + envInfo, displayPrompt);
			}
			catch (Exception ex)
			{
				writeToLog("ToolAddExpenseReceipt: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolAddExpenseReceipt: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
		#endregion

		#region "ToolGetExpenseEnvelope"

		/// <summary>
		/// Tool: wj_get_expense_envelope - Get a single expense envelope with all its child expense receipts.
		/// </summary>
		string ToolGetExpenseEnvelope(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetExpenseEnvelope: Method started");

				string envelopeNumber = u.OverrideBlank(args["envelopeNumber"]);
				writeToLog("ToolGetExpenseEnvelope: envelopeNumber='" + envelopeNumber + "'");

				if (envelopeNumber.Length == 0)
				{
					writeToLog("ToolGetExpenseEnvelope: envelopeNumber is required");
					return ToolErrorResult(id, "envelopeNumber is required.");
				}

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@UserKey", userKey);
				// This procedure takes @EnvelopeNumber, while the submit and receipt tools use
				// @ExpenseEnvelopeNumber.
				d.AddParameter("@EnvelopeNumber", envelopeNumber);

				DataSet ds = d.ExecuteDataset("spApiAIExpenseEnvelopeGet");
				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolGetExpenseEnvelope: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				writeToLog("ToolGetExpenseEnvelope: ExecuteDataset returned " + ds.Tables.Count + " tables");
				DataTable dt = ds.Tables[0];

				// An error result is checked before emptiness; only an error-free empty table 0 is
				// reported as "not found".
				if (AItableErrorsExist(dt))
				{
					string errMsg = getCombinedErrorMessage("Expense envelope error.");
					writeToLog("ToolGetExpenseEnvelope: Error in result table - " + errMsg);
					return ToolErrorResult(id, errMsg);
				}
				else if (dt.Rows.Count == 0)
				{
					writeToLog("ToolGetExpenseEnvelope: Envelope not found");
					return ToolErrorResult(id, "Expense envelope not found.");
				}

				// Receipts are optional; without a second table the list is empty and receiptCount
				// is 0.
				DataTable receiptsTable = (ds.Tables.Count > 1) ? ds.Tables[1] : null;
				int receiptCount = receiptsTable?.Rows.Count ?? 0;

				ASObject resultObj = new ASObject();
				// The envelope is returned as a list of every table-0 row, not as a single object.
				resultObj.Add("envelope", McpGetRows(dt));
				resultObj.Add("receipts", receiptsTable != null ? McpGetRows(receiptsTable) : new System.Collections.ArrayList());
				resultObj.Add("receiptCount", receiptCount);

				// The receiptCount field reads the top-level count added above; the receipt table
				// layout is described only in the prompt text.
				ASObject displayPrompt = makeDetailDisplay(new[] {
					makeSection("Expense Report", new[] {
						makeField("envelopeNumber", "Envelope #"),
						makeField("userName", "Employee"),
						makeField("statusLabel", "Status"),
						makeField("startDate", "Start Date", "date"),
						makeField("endDate", "End Date", "date"),
						makeField("dateSubmitted", "Submitted", "date"),
						makeField("dateApproved", "Approved", "date"),
						makeField("totalActualCost", "Total Cost", "currency"),
						makeField("totalBillableCost", "Billable Cost", "currency"),
						makeField("receiptCount", "Receipt Count"),
						makeField("approvalComments", "Approval Comments"),
						makeField("comments", "Comments")
					})
				},
				"Show the envelope header as a detail card, then render the receipts as a table below it. Table columns: Date | Expense Type | Description | Project | Task | Actual Cost | Billable Cost | Billed | Write Off. Format currency as $#,##0.00. Format dates as MM/DD/YYYY. Show '-' for null project/task. Show subtotal row at the bottom of the receipts table.");

				writeToLog("ToolGetExpenseEnvelope: Returning envelope with " + receiptCount + " receipts");
				return ToolSuccessResult(id, resultObj, "Expense envelope retrieved successfully.", displayPrompt);
			}
			catch (Exception ex)
			{
				writeToLog("ToolGetExpenseEnvelope: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetExpenseEnvelope: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
		#endregion

		#region "ToolGetExpenseEnvelopes"

		/// <summary>
		/// Tool: wj_get_expense_envelopes - Get list of expense envelopes with filters.
		/// </summary>
		string ToolGetExpenseEnvelopes(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetExpenseEnvelopes: Method started");

				// Both filters are optional and are left out entirely when blank.
				string targetUserName = u.OverrideBlank(args["targetUserName"]);
				string status = u.OverrideBlank(args["status"]);

				writeToLog("ToolGetExpenseEnvelopes: targetUserName='" + targetUserName + "', status='" + status + "'");

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@UserKey", userKey);
				if (targetUserName.Length > 0) d.AddParameter("@TargetUserName", targetUserName);
				if (status.Length > 0) d.AddParameter("@Status", status);

				DataSet ds = d.ExecuteDataset("spApiAIExpenseEnvelopeGetList");
				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolGetExpenseEnvelopes: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				DataTable dt = ds.Tables[0];

				if (AItableErrorsExist(dt))
				{
					string errMsg = getCombinedErrorMessage("Expense envelope error.");
					writeToLog("ToolGetExpenseEnvelopes: Error in result table - " + errMsg);
					return ToolErrorResult(id, errMsg);
				}

				ASObject resultObj = new ASObject();
				// An empty result is still a success, with an empty list and a count of 0.
				resultObj.Add("expenseEnvelopes", McpGetRows(dt));
				resultObj.Add("count", dt.Rows.Count);

				// Rows are grouped by the numeric status column, and the prompt text maps codes 1
				// to 4 to labels for the client.
				ASObject displayPrompt = makeListDisplay("status", "Map status to label: 1=Unsubmitted, 2=Submitted, 3=Rejected, 4=Approved. Show '### {statusLabel} ({count})' as a heading.",
					new[] {
						makeColumn("envelopeNumber", "Envelope #"),
						makeColumn("userName", "Employee"),
						makeColumn("startDate", "Start", null, "date"),
						makeColumn("endDate", "End", null, "date"),
						makeColumn("dateSubmitted", "Submitted", null, "date"),
						makeColumn("dateApproved", "Approved", null, "date"),
						makeColumn("paid", "Paid")
					},
					null,
					"Group by status (Rejected first, then Submitted, Unsubmitted, Approved). Format dates as MM/DD/YYYY. Show '-' for null dates. Render paid as Yes/No. Show count summary before the list.");

				writeToLog("ToolGetExpenseEnvelopes: Returning " + dt.Rows.Count + " envelopes");
				return ToolSuccessResult(id, resultObj, "Expense envelopes retrieved successfully.", displayPrompt);
			}
			catch (Exception ex)
			{
				writeToLog("ToolGetExpenseEnvelopes: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetExpenseEnvelopes: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
		#endregion

	}
}
