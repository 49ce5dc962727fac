/*
 * Implements four MCP tool handlers on the shared handler class, plus small conversion helpers for
 * request strings and DataRow values. Each handler reads its arguments with u.OverrideBlank,
 * clears and refills the parameter list on the shared d object, runs one stored procedure through
 * ExecuteDataset, and then reads the result sets. Table 0 holds errors or warnings and the later
 * tables hold the data. The result comes back as the string from ToolSuccessResult or
 * ToolErrorResult. Because d's parameters persist between calls, every handler clears them before
 * adding its own, and any exception is logged and returned as an error result instead of being
 * thrown.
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
		#region Helper Methods

		/// <summary>
		/// Parses a date string from JSON into a nullable DateTime.
		/// Returns null for empty or null strings.
		/// </summary>
		/// <param name="dateStr">Date string, null, or empty.</param>
		/// <returns>DateTime or null.</returns>
		private DateTime? parseDate(string dateStr)
		{
			// A null or empty string becomes null without attempting a parse.
			if (String.IsNullOrEmpty(dateStr)) return null;
			DateTime parsed;
			// TryParse uses the current culture, and text that is not a date returns null rather
			// than throwing.
			return DateTime.TryParse(dateStr, out parsed) ? (DateTime?)parsed : null;
		}

		/// <summary>
		/// Parses a string value that may represent a TINYINT (0/1) from JSON into a long flag.
		/// Returns -1 (NULL sentinel) for null, empty, or non-numeric strings.
		/// </summary>
		/// <param name="val">String value or null.</param>
		/// <returns>0, 1, or -1 (NULL sentinel).</returns>
		private long parseTinyInt(object val)
		{
			// A missing argument maps to the -1 sentinel.
			if (val == null) return -1;
			// Trimming lets padded input such as " 1 " parse as 1.
			string str = Convert.ToString(val).Trim();
			if (str.Length == 0) return -1;
			long result;
			// Any value that parses as a long is returned unchanged, so "5" yields 5 and "abc"
			// yields -1.
			return long.TryParse(str, out result) ? result : -1;
		}

		/// <summary>
		/// Returns the column value as a string, or an empty string when the column is missing or NULL.
		/// </summary>
		private string nullStr(DataRow row, string column)
		{
			// Checking the column first avoids the exception that row[column] throws for an
			// unknown column name.
			if (!row.Table.Columns.Contains(column)) return "";
			object value = row[column];
			// A database NULL arrives as DBNull.Value, not as null, so both are tested.
			if (value == null || value == DBNull.Value) return "";
			return Convert.ToString(value);
		}

		/// <summary>
		/// Returns the column value as "0" or "1", or an empty string when the column is missing, NULL, or not numeric.
		/// </summary>
		private string tinyIntStr(DataRow row, string column)
		{
			// Uses the same missing-column and NULL handling as nullStr.
			if (!row.Table.Columns.Contains(column)) return "";
			object value = row[column];
			if (value == null || value == DBNull.Value) return "";
			try
			{
				// Any nonzero number collapses to "1", so both 2 and -1 give "1".
				return Convert.ToInt32(value) == 0 ? "0" : "1";
			}
			catch
			{
				// Convert.ToInt32 throws on non-numeric text or on values outside the int range,
				// and either case ends up here as an empty string.
				return "";
			}
		}

		#endregion

		#region Tool: get_pipeline_leads

		/// <summary>
		/// Runs spApiAIGetPipelineLeads and returns meta, leads and optional warnings. The
		/// procedure is expected to return table 0 with warnings or a fatal error, table 1 with one
		/// meta row and table 2 with the leads, and a result with a single table is read as a fatal
		/// error.
		/// </summary>
		private string ToolGetPipelineLeads(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetPipelineLeads: Method started");

				string asOfDateStr     = u.OverrideBlank(args["asOfDate"]);
				string leadOwnerID     = u.OverrideBlank(args["leadOwnerID"]);
				string glCompanyID     = u.OverrideBlank(args["glCompanyID"]);
				string stageID         = u.OverrideBlank(args["stageID"]);
				// Numeric arguments are read as long with defaults and then cast to int:
				// includeUnowned 0, topN 25, cursor 0.
				int    includeUnowned  = (int)u.OverrideBlank(args["includeUnowned"], 0L, "");
				int    topN            = (int)u.OverrideBlank(args["topN"], 25L, "");
				int    cursor          = (int)u.OverrideBlank(args["cursor"], 0L, "");
				string minSaleAmountStr = u.OverrideBlank(args["minSaleAmount"]);
				string maxIdleDaysStr   = u.OverrideBlank(args["maxIdleDays"]);

				writeToLog(String.Format("ToolGetPipelineLeads: leadOwnerID='{0}', stageID='{1}', topN={2}",
					leadOwnerID, stageID, topN));

				// Clears parameters left on d by a previous tool call, since they would otherwise
				// be sent along with this call's parameters.
				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey",     companyKey);
				d.AddParameter("@UserKey",        userKey);
				d.AddParameter("@AsOfDate",       u.DBValue(asOfDateStr));
				d.AddParameter("@LeadOwnerID",    u.DBValue(leadOwnerID));
				d.AddParameter("@GLCompanyID",    u.DBValue(glCompanyID));
				d.AddParameter("@StageID",        u.DBValue(stageID));
				d.AddParameter("@IncludeUnowned", (long)includeUnowned);
				d.AddParameter("@TopN",           (long)topN);
				d.AddParameter("@Cursor",         (long)cursor);
				decimal parsedMinAmount;
				// The minimum amount is added only when it parses as a decimal, so blank or "abc"
				// leaves @MinSaleAmount out entirely instead of sending it as null.
				if (minSaleAmountStr.Length > 0 && decimal.TryParse(minSaleAmountStr, out parsedMinAmount))
					d.AddParameter("@MinSaleAmount", parsedMinAmount);
				int parsedMaxIdle;
				// Parsed with int.TryParse, so "7.5" or "abc" leaves @MaxIdleDays off the call.
				if (maxIdleDaysStr.Length > 0 && int.TryParse(maxIdleDaysStr, out parsedMaxIdle))
					d.AddParameter("@MaxIdleDays", (long)parsedMaxIdle);

				DataSet pipelineDataset = d.ExecuteDataset("spApiAIGetPipelineLeads");

				// A null dataset or one with no tables is reported as a database error.
				if (pipelineDataset == null || pipelineDataset.Tables.Count == 0)
				{
					writeToLog("ToolGetPipelineLeads: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				DataTable tbl0 = pipelineDataset.Tables[0];

				// With exactly one table, the message comes from errorMessage in its first row, or
				// the fixed text when there are no rows or the value is blank. If that column is
				// missing, row access throws and the catch below returns an internal error.
				if (pipelineDataset.Tables.Count == 1)
				{
					string dbError = tbl0.Rows.Count > 0
						? u.OverrideBlank(tbl0.Rows[0]["errorMessage"], "Pipeline leads error.")
						: "Pipeline leads error.";
					writeToLog("ToolGetPipelineLeads: Fatal error from SP - " + dbError);
					return ToolErrorResult(id, dbError);
				}

				// The single-table case has already returned, so a meta table exists here, but the
				// leads table can still be absent when only two tables come back, and then it is
				// left null.
				DataTable metaTbl    = pipelineDataset.Tables.Count > 1 ? pipelineDataset.Tables[1] : null;
				DataTable leadsTbl   = pipelineDataset.Tables.Count > 2 ? pipelineDataset.Tables[2] : null;

				ASObject output = new ASObject();
				// meta is the first row of table 1 as an object, or an empty object when that
				// table has no rows.
				output.Add("meta",  metaTbl  != null && metaTbl.Rows.Count > 0
					? (ASObject)McpGetRows(metaTbl,  null)[0] : new ASObject());
				// A missing leads table becomes an empty list, so the leads key is always present.
				output.Add("leads", leadsTbl != null ? McpGetRows(leadsTbl, null) : new ArrayList());
				// The warnings key is added only when table 0 has rows, so clients must handle its
				// absence.
				if (tbl0.Rows.Count > 0)
					output.Add("warnings", McpGetRows(tbl0, null));

				int count = leadsTbl != null ? leadsTbl.Rows.Count : 0;

				// The display has one section of summary fields, which the instruction text says
				// come from meta, plus rendering instructions for the client. The instructions
				// refer to flags and severity on each lead, which come straight from the
				// procedure's columns.
				ASObject displayMsg = makeDetailDisplay(
					new object[] {
						makeSection(
							"Today's Call List",
							makeField("leadOwnerName", "Owner"),
							makeField("openCount", "Open"),
							makeField("totalOpenValue", "Pipeline", "currency"),
							makeField("totalWeightedValue", "Weighted", "currency"),
							makeField("averageScore", "Avg Score"),
							makeField("staleCount", "Stale (>14d)"),
							makeField("slippedCount", "Slipped"))
					},
					"Lead with a one-line summary: '<openCount> open · <totalWeightedValue> weighted · " +
					"<staleCount> stale · <slippedCount> slipped.' Then render `leads[]` as a prioritized " +
					"call list. Columns: # (rank) | Lead (leadSubject) | Company (contactCompanyName) | " +
					"Stage (stageName) | Value | Weighted | Days Since Touch | Close. " +
					"Color each row's left border by `severity`. " +
					"Append the flag as a tag after the row: slipped → '🔴 SLIPPED', cold → '❄ COLD', " +
					"stalled → '⚠ STALLED', due_soon → '⏰ DUE SOON', hot → '🔥 HOT'. " +
					"For the top 3 by score, write a one-line talking point: 'Last touch <N> days ago, " +
					"last activity was <lastActivityType> — open with X' (LLM generates the X based on " +
					"stage + activity context). " +
					"If meta.openCount = 0: explicitly say 'No open leads for this owner. Try " +
					"includeUnowned=1 or pass a leadOwnerID.' " +
					"If `warnings[]` is non-empty, list each with a ⚠️ prefix above the call list.");

				writeToLog(String.Format("ToolGetPipelineLeads: Returning {0} leads", count));
				// The success message carries the number of lead rows, for example "Pipeline leads
				// retrieved — 3." when table 2 has three rows.
				return ToolSuccessResult(id, output,
					String.Format("Pipeline leads retrieved — {0}.", count), displayMsg);
			}
			catch (Exception ex)
			{
				// The type, message and stack trace go to the log, but only the exception message
				// goes back to the caller.
				writeToLog("ToolGetPipelineLeads: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetPipelineLeads: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		#endregion

		#region Tool: get_opportunities

		/// <summary>
		/// Queries the opportunity pipeline via SP with five optional filters.
		/// </summary>
		/// <param name="id">JSON-RPC request id.</param>
		/// <param name="args">MCP arguments: stage, status, owner, startDate, endDate (all optional).</param>
		/// <returns>MCP response with passthrough "opportunities" array and list display UI metadata.</returns>
		private string ToolGetOpportunities(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetOpportunities: Method started");

				// All five filters are optional, and blank ones still go to the procedure through
				// u.DBValue.
				string stage     = u.OverrideBlank(args["stage"]);
				string status    = u.OverrideBlank(args["status"]);
				string owner     = u.OverrideBlank(args["owner"]);
				string startDate = u.OverrideBlank(args["startDate"]);
				string endDate   = u.OverrideBlank(args["endDate"]);

				writeToLog("ToolGetOpportunities: Parameters - stage='" + stage + "', status='" + status +
					"', owner='" + owner + "', startDate='" + startDate + "', endDate='" + endDate + "'");

				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey", companyKey);
				d.AddParameter("@UserKey",    userKey);
				d.AddParameter("@Stage",      u.DBValue(stage));
				d.AddParameter("@Status",     u.DBValue(status));
				d.AddParameter("@Owner",      u.DBValue(owner));
				d.AddParameter("@StartDate",  u.DBValue(startDate));
				d.AddParameter("@EndDate",    u.DBValue(endDate));

				writeToLog("ToolGetOpportunities: Executing spApiAIGetOpportunities");
				DataSet results    = d.ExecuteDataset("spApiAIGetOpportunities");
				// tableCount is computed safely for a null result and is used again below to
				// choose the data table.
				int     tableCount = (results != null) ? results.Tables.Count : 0;

				if (results == null || tableCount == 0)
					return ToolErrorResult(id, "No response from database.");

				DataTable errorsTbl = results.Tables[0];

				// Rows that AItableErrorsExist treats as errors abort the call with the message
				// from getCombinedErrorMessage, built using this tool's text.
				if (AItableErrorsExist(errorsTbl)) {
					string combinedError = getCombinedErrorMessage("Opportunities query failed.");
					return ToolErrorResult(id, combinedError);
				}

				// The first table counts as an error table only if it has an errorType column. If
				// that column is present and a second table exists, the data comes from table 1.
				// Otherwise table 0 is the data, for example when the procedure returns only
				// opportunity rows.
				bool hasErrorTypeCol       = errorsTbl.Columns.Contains("errorType");
				// If errorType is present but only one table came back, that table is used as the
				// data, so with no rows the call ends in the "No opportunities found" error below.
				DataTable opportunitiesTbl = (hasErrorTypeCol && tableCount > 1)
					? results.Tables[1] : errorsTbl;

				int oppCount = (opportunitiesTbl != null) ? opportunitiesTbl.Rows.Count : 0;
				writeToLog(String.Format("ToolGetOpportunities: returned {0} opportunities", oppCount));

				// An empty result is reported as an error, not as a success with an empty list.
				if (oppCount == 0) {
					writeToLog("ToolGetOpportunities: No opportunities found");
					return ToolErrorResult(id, "No opportunities found matching the provided filters.");
				}

				ASObject output = new ASObject();
				// Rows left in the error table after the check above are passed back as warnings,
				// but only when table 0 really was an error table.
				if (hasErrorTypeCol && errorsTbl.Rows.Count > 0)
					output.Add("warnings", McpGetRows(errorsTbl, null));
				output.Add("opportunities", McpGetRows(opportunitiesTbl, null));

				// The list is grouped by stageName. The first column merges ID and subject through
				// a template, and description is a detail field shown under each row.
				ASObject oppDisplay = makeListDisplay(
					"stageName",
					"Show '### {stageName}' as a heading.",
					new object[] {
						makeColumn(null, "Opportunity", "{opportunityID} – {subject}", null, null),
						makeColumn("companyName", "Company", null, null, null),
						makeColumn("contactName", "Contact", null, null, null),
						makeColumn("ownerName", "Owner", null, null, null),
						makeColumn("projectTypeName", "Project Type", null, null, null),
						makeColumn("statusName", "Status", null, null, null),
						makeColumn("outcomeName", "Outcome", null, null, null),
						makeColumn("probability", "Win %", null, null, null),
						makeColumn("saleAmount", "Value", null, "currency", null),
						makeColumn("startDate", "Start", null, null, null),
						makeColumn("estCloseDate", "Est. Close", null, null, null)
					},
					new object[] {
						makeField("description", "Description")
					},
					"Group opportunities by stage. Under each stage, render a table with columns showing opportunity details. Format saleAmount as currency ($#,##0). If description is non-empty, show it below each row.");

				writeToLog(String.Format("ToolGetOpportunities: Returning {0} opportunities", oppCount));

				return ToolSuccessResult(id, output, "Opportunities retrieved successfully.", oppDisplay);
			}
			catch (Exception ex)
			{
				writeToLog("ToolGetOpportunities: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetOpportunities: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		#endregion

		#region Tool: search_contacts

		/// <summary>
		/// Searches contacts (name, email, or company) via spApiAISearchContacts.
		/// </summary>
		/// <param name="id">JSON-RPC request id.</param>
		/// <param name="args">MCP arguments: searchTerm (required).</param>
		/// <returns>MCP response with passthrough "contacts" array and list display UI metadata.</returns>
		private string ToolSearchContacts(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolSearchContacts: Method started");

				string searchTerm = u.OverrideBlank(args["searchTerm"]);
				writeToLog("ToolSearchContacts: Parameters - searchTerm='" + searchTerm + "'");

				// The required search term is checked before any database work, so a blank term
				// never reaches the procedure.
				if (searchTerm.Length == 0) {
					writeToLog("ToolSearchContacts: searchTerm is required");
					return ToolErrorResult(id, "searchTerm is required.");
				}

				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey",  companyKey);
				d.AddParameter("@UserKey",     userKey);
				// The term is passed as given, without u.DBValue, because it is known to be
				// non-empty here.
				d.AddParameter("@SearchTerm",  searchTerm);

				writeToLog("ToolSearchContacts: Executing spApiAISearchContacts");
				DataSet results    = d.ExecuteDataset("spApiAISearchContacts");
				int     tableCount = (results != null) ? results.Tables.Count : 0;

				if (results == null || tableCount == 0)
					return ToolErrorResult(id, "No response from database.");

				DataTable errorsTbl = results.Tables[0];

				if (AItableErrorsExist(errorsTbl)) {
					string combinedError = getCombinedErrorMessage("Search failed.");
					writeToLog("ToolSearchContacts: Error - " + combinedError);
					return ToolErrorResult(id, combinedError);
				}

				// Uses the same error-table and data-table selection as ToolGetOpportunities:
				// table 1 when table 0 has errorType and a second table exists, otherwise table 0.
				bool hasErrorTypeCol   = errorsTbl.Columns.Contains("errorType");
				DataTable contactsTbl  = (hasErrorTypeCol && tableCount > 1)
					? results.Tables[1] : errorsTbl;

				int contactCount = (contactsTbl != null) ? contactsTbl.Rows.Count : 0;
				writeToLog(String.Format("ToolSearchContacts: returned {0} contacts", contactCount));

				// No matches returns an error result rather than an empty contacts list.
				if (contactCount == 0) {
					writeToLog("ToolSearchContacts: No contacts found");
					return ToolErrorResult(id, "No contacts found matching the search term.");
				}

				ASObject output = new ASObject();
				if (hasErrorTypeCol && errorsTbl.Rows.Count > 0)
					output.Add("warnings", McpGetRows(errorsTbl, null));
				output.Add("contacts", McpGetRows(contactsTbl, null));

				// Contacts are grouped under a companyName heading, and the first column joins
				// firstName and lastName through a template. There are no detail fields, so null
				// is passed.
				ASObject contactDisplay = makeListDisplay(
					"companyName",
					"Show '### {companyName}' as a heading.",
					new object[] {
						makeColumn(null, "Contact", "{firstName} {lastName}", null, null),
						makeColumn("title", "Title", null, null, null),
						makeColumn("email", "Email", null, null, null),
						makeColumn("phone1", "Phone", null, null, null),
						makeColumn("city", "Location", null, null, null)
					},
					null,
					"Group contacts by company name. Under each company, render a table showing contact details.");

				writeToLog(String.Format("ToolSearchContacts: Returning {0} contacts", contactCount));

				return ToolSuccessResult(id, output, "Contacts retrieved successfully.", contactDisplay);
			}
			catch (Exception ex)
			{
				writeToLog("ToolSearchContacts: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolSearchContacts: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		#endregion

		#region Tool: add_opportunity

		/// <summary>
		/// Adds or updates an opportunity via spApiAIAddUpdateOpportunity.
		/// </summary>
		/// <param name="id">JSON-RPC request id.</param>
		/// <param name="args">MCP arguments: opportunityID, subject, companyName, contactName, projectType, status, stage,
		/// currentStatus, probability, saleAmount, startDate, estCloseDate, description.</param>
		/// <returns>MCP response with saved opportunity object and any warnings, or an error.</returns>
		private string ToolAddOpportunity(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolAddOpportunity: Method started");

				// A blank opportunityID is treated as an add, which changes which numeric
				// parameters are sent below.
				string opportunityID  = u.OverrideBlank(args["opportunityID"]);
				string subject        = u.OverrideBlank(args["subject"]);
				string companyName    = u.OverrideBlank(args["companyName"]);
				string contactName    = u.OverrideBlank(args["contactName"]);
				string projectType    = u.OverrideBlank(args["projectType"]);
				string status         = u.OverrideBlank(args["status"]);
				string stage          = u.OverrideBlank(args["stage"]);
				string currentStatus  = u.OverrideBlank(args["currentStatus"]);
				string probability    = u.OverrideBlank(args["probability"]);
				string saleAmount     = u.OverrideBlank(args["saleAmount"]);
				string startDate      = u.OverrideBlank(args["startDate"]);
				string estCloseDate   = u.OverrideBlank(args["estCloseDate"]);
				string description    = u.OverrideBlank(args["description"]);

				writeToLog("ToolAddOpportunity: Parameters - opportunityID='" + opportunityID + "', subject='" + subject +
					"', companyName='" + companyName + "', saleAmount='" + saleAmount + "'");

				// Parse optional numeric/date fields
				int probVal = 100;
				// Unparsed or blank numbers keep these defaults: probability 100 and sale amount
				// 0. These defaults are sent only when adding; an update that omits them leaves
				// the parameters out, so the procedure's own defaults apply.
				decimal saleAmountVal    = 0;
				// A date stays null unless it parses, and a null date means its parameter is never
				// added.
				DateTime? startDateVal   = null;
				DateTime? estCloseDateVal = null;

				int parsedProb;
				// Probability is not range-checked, so "150" is sent as 150.
				if (probability.Length > 0 && int.TryParse(probability, out parsedProb))
					probVal = parsedProb;

				decimal parsedAmtVal;
				if (saleAmount.Length > 0 && decimal.TryParse(saleAmount, out parsedAmtVal))
					saleAmountVal = parsedAmtVal;

				DateTime parsedDate;
				// parsedDate is reused for both dates. Each assignment happens only after its own
				// successful TryParse, so one date's value cannot spill into the other.
				if (startDate.Length > 0 && DateTime.TryParse(startDate, out parsedDate))
					startDateVal = parsedDate;
				if (estCloseDate.Length > 0 && DateTime.TryParse(estCloseDate, out parsedDate))
					estCloseDateVal = parsedDate;

				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey",    companyKey);
				d.AddParameter("@UserKey",       userKey);
				d.AddParameter("@OpportunityID", u.DBValue(opportunityID));
				d.AddParameter("@Subject",       u.DBValue(subject));
				d.AddParameter("@CompanyName",   u.DBValue(companyName));
				d.AddParameter("@ContactName",   u.DBValue(contactName));
				d.AddParameter("@ProjectType",   u.DBValue(projectType));
				d.AddParameter("@Status",        u.DBValue(status));
				d.AddParameter("@Stage",         u.DBValue(stage));
				d.AddParameter("@CurrentStatus", u.DBValue(currentStatus));
				// The number is parsed again here to decide whether to send it. On an add, a
				// probability of "abc" sends the default 100. On an update, a blank or unparsable
				// probability leaves @Probability off the call.
				if (opportunityID.Length == 0 || int.TryParse(probability, out parsedProb))
					d.AddParameter("@Probability",   (long)probVal);
				// The same rule applies to sale amount: on an update, "12.5x" leaves @SaleAmount
				// off the call, while on an add it sends 0.
				if (opportunityID.Length == 0 || decimal.TryParse(saleAmount, out parsedAmtVal))
					d.AddParameter("@SaleAmount",    saleAmountVal);
				// Unparsable dates are dropped without any error, whether the call is an add or an
				// update.
				if (startDateVal.HasValue)
					d.AddParameter("@StartDate", startDateVal.Value);
				if (estCloseDateVal.HasValue)
					d.AddParameter("@EstCloseDate", estCloseDateVal.Value);
				d.AddParameter("@Description",   u.DBValue(description));

				writeToLog("ToolAddOpportunity: Executing spApiAIAddUpdateOpportunity");
				DataSet results = d.ExecuteDataset("spApiAIAddUpdateOpportunity");
				writeToLog("ToolAddOpportunity: ExecuteDataset returned " + (results != null ? results.Tables.Count : 0) + " tables");

				if (results == null || results.Tables.Count == 0) {
					writeToLog("ToolAddOpportunity: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				DataTable errorsTbl = results.Tables[0];

				// Error rows in table 0 stop the call before the saved row is read.
				if (AItableErrorsExist(errorsTbl)) {
					string combinedError = getCombinedErrorMessage("Opportunity operation failed.");
					writeToLog("ToolAddOpportunity: Error in result table - " + combinedError);
					return ToolErrorResult(id, combinedError);
				}

				// A save counts as successful only when table 1 exists and has at least one row.
				if (results.Tables.Count < 2 || results.Tables[1].Rows.Count == 0) {
					writeToLog("ToolAddOpportunity: Opportunity operation failed - no result returned");
					return ToolErrorResult(id, "Opportunity operation failed — no result returned.");
				}

				// Only the first returned row is used. opportunityKey falls back to 0 and is used
				// only for logging.
				ASObject opp = (ASObject)McpGetRows(results.Tables[1], null)[0];
				long opportunityKey = u.OverrideBlank(opp["opportunityKey"], 0L, "");

				ASObject addOppOutput = new ASObject();
				addOppOutput.Add("opportunity", opp);
				// Rows left in table 0 after the error check are returned as warnings alongside
				// the saved opportunity.
				if (errorsTbl.Rows.Count > 0)
				{
					writeToLog(String.Format("ToolAddOpportunity: Opportunity saved with {0} warnings - opportunityKey={1}", errorsTbl.Rows.Count, opportunityKey));
					addOppOutput.Add("warnings", McpGetRows(errorsTbl, null));
				}
				else
				{
					writeToLog(String.Format("ToolAddOpportunity: Opportunity saved successfully - opportunityKey={0}", opportunityKey));
				}

				// Unlike the query tools, this result carries no display metadata or summary
				// message.
				return ToolSuccessResult(id, addOppOutput);
			}
			catch (Exception ex)
			{
				// Exceptions, including ones from u.OverrideBlank or the procedure call, are
				// logged in full and returned with their message only.
				writeToLog("ToolAddOpportunity: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolAddOpportunity: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		#endregion
	}
}
