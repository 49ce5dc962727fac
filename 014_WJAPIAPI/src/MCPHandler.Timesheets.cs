/*
 * Implements MCP tool handlers on the partial MCPHandler class: starting a timer, submitting a
 * timesheet, reading calendar events and the action log, running a global search, and listing
 * items awaiting approval, plus row and parse-to-DBNull helpers and string arrays naming lookup
 * lists, user lookup field groups, tool argument names and sensitive-name patterns. Each tool
 * reads its arguments by casting args to Hashtable, resets and refills the parameters on d, runs
 * one or two database commands, and turns the result tables into row lists with McpGetRows. Each
 * result goes through ToolSuccessResult or ToolErrorResult, which return the JSON-RPC response
 * string, and each tool catches its own exceptions, logs them and returns them as an "Internal
 * error" result. The timer, timesheet and action-log tools share one result shape: a first table
 * with an errorType column is a status table whose rows become warnings, and the data then comes
 * from the second table when there is one.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;
using System.Data;
using System.Data.SqlClient;
using System.Web;


namespace WJAPI.API
{
    /// <summary>
    /// MCP tool methods and their argument/column constants.
    /// </summary>
    public partial class MCPHandler
    {
        /// <summary>Lookup lists that may not be read through MCP.</summary>
        private static readonly string[] _disallowedLookupLists = new string[]
        {
            "tAssignment", "tUserGLCompanyAccess", "tUserService", "tUserServiceRestrict", "tUserServiceMap",
            "tSecurityGroup", "tRptSecurityGroup", "tViewSecurityGroup", "tGLAccountUser", "tGLAccountCC",
            "tGLCompanyMap", "tGLBudget", "tCurrencyCompany", "tCurrencyCompanyNew", "tMasterTask",
            "tLaborBudget", "tLayout", "tTimelineSegment", "tItemRateSheetDetail", "tTimeRateSheetDetail",
            "tTitleRateSheetDetail", "tEstimateTemplate", "tRequestDef", "POLineType", "tInvoiceTemplate",
            "strings", "preferences", "timePreferences", "listings", "dynamicReports",
            "tReport", "tReportGroup", "tFormTemplate", "tStandardText", "ActionLogActions",
            "ActionLogSection", "currentUser", "tCalendarType", "tContactDatabase", "tSyncFolder",
            "tCMFolderContact", "tCMFolderCompany", "tCMFolderLead", "tCMFolderOpportunity", "tCMFolderActivity",
            "tNotification", "tDistributionGroup", "tCalendarResource", "tWebDavServer", "tFlatFile",
            "tPublishCalendar", "tColumnSet", "tUserSkill", "tUserSkillSpecialty", "tTaskAssignmentType",
            "tCampaign", "tEstimate", "tClientDivision", "tClientProduct", "tSkill",
            "tSkillSpecialty", "tMarketingList", "tActivityType", "tMediaMarket", "tMediaRevisionReason",
            "tAddress"
        };

        /// <summary>User lookup fields holding login and security settings.</summary>
        private static readonly string[] _userLookupLoginFields = new string[]
        {
            "userID", "securityGroupKey", "administrator", "locked", "rightLevel",
            "systemID", "lastLogin", "lastPwdChange", "numberOfAttempts", "forcePwdChangeOnNextLogin",
            "ssoAutoUpdateOff", "ssoAuthenticationOff", "enableAPIMCPUse", "suspendAdmin", "loggedOut",
            "lastLoggedOutDate"
        };

        /// <summary>User lookup fields holding billing, cost and approval settings.</summary>
        private static readonly string[] _userLookupBillingFields = new string[]
        {
            "hourlyRate", "hourlyCost", "hourlyCost2", "monthlyCost", "overtimeCost",
            "vendorCost", "overtimeVendorCost", "rateLevel", "poLimit", "ioLimit",
            "bcLimit", "timeApproverKey", "expenseApproverKey", "creditCardApproverKey", "calendarApproverKey",
            "backupApproverKey", "glCompanyKey", "glCompanyID", "glCompanyName", "classKey",
            "vendorKey", "titleKey", "contractor"
        };

        /// <summary>User lookup fields holding project and time settings.</summary>
        private static readonly string[] _userLookupProjectTimeFields = new string[]
        {
            "autoAssign", "noUnassign", "subscribeDiary", "subscribeDiaryPA", "subscribeToDo",
            "subscribeToDoPA", "subscribeFileUpload", "deliverableReviewer", "deliverableNotify", "requireUserTimeDetails"
        };

        /// <summary>User lookup fields holding the default service.</summary>
        private static readonly string[] _userLookupServiceFields = new string[] { "defaultServiceKey", "serviceDescription", "serviceCode" };

        /// <summary>Argument names accepted by <see cref="ToolCreateClientInvoice"/>.</summary>
        private static readonly string[] _clientInvoiceArgs = new string[] { "invoiceKey", "invoiceNumber", "clientID", "clientName", "projectNumber", "invoiceDate", "postingDate", "dueDate", "termsDescription", "glCompanyID", "officeID", "classID", "arAccountNumber", "salesTaxID", "salesTax2ID", "contactName", "headerComment", "advanceBill", "currencyID", "exchangeRate", "lines", "advanceBills", "approve", "post" };

        /// <summary>Argument names accepted by <see cref="ToolGetUnappliedAdvanceBillCredits"/>.</summary>
        private static readonly string[] _unappliedAdvanceBillArgs = new string[] { "invoiceNumber", "invoiceKey", "clientID", "clientName", "glCompanyID", "currencyID", "maxRows" };

        /// <summary>MCPSensitivePatterns.</summary>
        private static readonly string[] _mcpSensitivePatterns = new string[]
        {
            "password", "token", "secret", "cvv", "salt",
            "cardnumber", "ccnumber", "cardlogin", "bankaccountnumber", "routingnumber",
            "iban", "einnumber", "ssn", "socialsecurity",
            "twofactorauthcode", "twofactorauthexpire"
        };
        // ═════════════════════════════════════════════════════════════════════
        // Remaining inline tools and consolidated tool methods (StartTimer,
        //           SubmitTimesheet, GetCalendarEvents, GetActionLog,
        //           SearchEverything, GetItemsToApprove), the lookup list
        //           restriction constants, and their local conversion helpers.
        // ═════════════════════════════════════════════════════════════════════

        /// <summary>Tool start timer.</summary>
        /// <param name="id">JSON-RPC request id.</param>
        /// <param name="args">Tool arguments (MCP arguments ASObject), or null for tool calls without arguments.</param>
        /// <returns>JSON-RPC response string.</returns>
        private string ToolStartTimer(object id, ASObject args)
        {
            // Every step below, from argument reading to building the response, is inside this
            // try, so any exception becomes an error result rather than escaping to the caller.
            try
            {
                writeToLog("ToolStartTimer: Method started");
                string projectNumber = u.OverrideBlank(((Hashtable)args)["projectNumber"]);
                string taskId = u.OverrideBlank(((Hashtable)args)["taskId"]);
                string serviceName = u.OverrideBlank(((Hashtable)args)["serviceName"]);
                // The three values are logged exactly as received, before anything is sent to the
                // database.
                writeToLog("ToolStartTimer: Parameters - projectNumber='" + projectNumber + "', taskId='" + taskId + "', serviceName='" + serviceName + "'");
                // Every database call in this file starts with RemoveParameters(false), and its
                // parameters are added between that call and the execute.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                // The three timer arguments go through DBValue and have no blank check, unlike
                // workDate in ToolSubmitTimesheet, so any of them may be sent empty.
                d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
                d.AddParameter("@TaskID", u.DBValue(taskId));
                d.AddParameter("@ServiceName", u.DBValue(serviceName));
                writeToLog("ToolStartTimer: Executing spApiAITimerInsert");
                DataSet ds = d.ExecuteDataset("spApiAITimerInsert");
                // A null DataSet and a DataSet with no tables both produce this generic message.
                if (ds == null || ds.Tables.Count == 0) return ToolErrorResult(id, "Failed to start timer.");

                DataTable result = ds.Tables[0];
                // The first table is checked for errors before anything else; when errors are
                // found, the text from getCombinedErrorMessage, called with the generic message,
                // is returned unchanged.
                if (AItableErrorsExist(result))
                {
                    string message = getCombinedErrorMessage("Failed to start timer.");
                    return ToolErrorResult(id, message);
                }

                // A first table with an errorType column is a status table; the timer data is then
                // read from the second table if one exists, else from the status table itself.
                // Example: tables [status with errorType, timer row] give payload = timer table;
                // one table without errorType gives payload = that table.
                bool hasWarningTable = result.Columns.Contains("errorType");
                DataTable payload = hasWarningTable && ds.Tables.Count > 1 ? ds.Tables[1] : result;
                // No payload row is reported with the same generic failure text as an empty
                // DataSet.
                if (payload == null || payload.Rows.Count == 0) return ToolErrorResult(id, "Failed to start timer.");

                // Only the first payload row is read, and 0L is passed as the value for a blank
                // TimerKey.
                long timerKey = u.OverrideBlank(payload.Rows[0]["TimerKey"], 0L);
                writeToLog(String.Format("ToolStartTimer: Timer started successfully - timerKey={0}", timerKey));

                ASObject response = new ASObject();
                // Warning rows are added only when the status table exists and has rows, and they
                // are added ahead of the timer fields.
                if (hasWarningTable && result.Rows.Count > 0) response.Add("warnings", McpGetRows(result));
                // The caller receives the result of Encrypt applied to the key's decimal string,
                // never the raw number.
                response.Add("timerKey", Encrypt(timerKey.ToString()));
                // The project number is echoed back as received, not as the database resolved it.
                response.Add("projectNumber", projectNumber);
                response.Add("message", "Timer started.");
                return ToolSuccessResult(id, response);
            }
            catch (Exception ex)
            {
                // The exception type, message and stack trace go to the log; only the message
                // reaches the caller.
                writeToLog("ToolStartTimer: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolStartTimer: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>Tool submit timesheet.</summary>
        /// <param name="id">JSON-RPC request id.</param>
        /// <param name="args">Tool arguments (MCP arguments ASObject), or null for tool calls without arguments.</param>
        /// <returns>JSON-RPC response string.</returns>
        private string ToolSubmitTimesheet(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolSubmitTimesheet: Method started");
                // workDate is the only argument this tool reads.
                string workDate = u.OverrideBlank(((Hashtable)args)["workDate"]);
                writeToLog("ToolSubmitTimesheet: Parameters - workDate='" + workDate + "'");

                // An empty workDate is rejected before any database call is made.
                if (workDate.Length == 0)
                {
                    writeToLog("ToolSubmitTimesheet: workDate is required");
                    return ToolErrorResult(id, "workDate is required.");
                }

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                // workDate is sent as the raw string, with no DBValue wrapper and no date parsing
                // here.
                d.AddParameter("@WorkDate", workDate);
                writeToLog("ToolSubmitTimesheet: Executing spApiAITimeSubmitTimesheet");
                DataSet ds = d.ExecuteDataset("spApiAITimeSubmitTimesheet");
                if (ds == null || ds.Tables.Count == 0) return ToolErrorResult(id, "Failed to submit timesheet.");

                DataTable result = ds.Tables[0];
                // Errors in the first table end the call before the submitted flag is looked at.
                if (AItableErrorsExist(result))
                {
                    string message = getCombinedErrorMessage("Failed to submit timesheet.");
                    return ToolErrorResult(id, message);
                }

                // Same status-table rule as in ToolStartTimer: with an errorType column and a
                // second table, the second table holds the result row.
                bool hasWarningTable = result.Columns.Contains("errorType");
                DataTable payload = hasWarningTable && ds.Tables.Count > 1 ? ds.Tables[1] : result;
                if (payload == null || payload.Rows.Count == 0) return ToolErrorResult(id, "Failed to submit timesheet.");
                DataRow row = payload.Rows[0];
                // The submitted column is converted with false passed as the default.
                bool submitted = (bool)u.convertBoolean(row["submitted"], false);
                // The database message is kept both for the error path and for the success
                // response.
                string message2 = u.OverrideBlank(row["message"]);
                writeToLog(String.Format("ToolSubmitTimesheet: Result - submitted={0}, message='{1}'", submitted, message2));

                // When not submitted, the procedure's message is returned as the error if it is
                // non-empty, else a fixed text; warnings are dropped on this path.
                if (!submitted) return ToolErrorResult(id, message2.Length > 0 ? message2 : "Timesheet submission failed.");

                ASObject data = new ASObject();
                if (hasWarningTable && result.Rows.Count > 0) data.Add("warnings", McpGetRows(result));
                // The success response repeats the submitted flag and message so the caller sees
                // the same text as the log.
                data.Add("submitted", submitted);
                data.Add("message", message2);
                writeToLog("ToolSubmitTimesheet: Timesheet submitted successfully");
                return ToolSuccessResult(id, data);
            }
            catch (Exception ex)
            {
                // The exception message is passed back to the caller as part of the error text.
                writeToLog("ToolSubmitTimesheet: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolSubmitTimesheet: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>Tool get calendar events.</summary>
        /// <param name="id">JSON-RPC request id.</param>
        /// <param name="args">Tool arguments (MCP arguments ASObject), or null for tool calls without arguments.</param>
        /// <returns>JSON-RPC response string.</returns>
        private string ToolGetCalendarEvents(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetCalendarEvents: Method started");
                // startDate, endDate and userName are all optional; no argument here is checked
                // for being empty.
                string startDate = u.OverrideBlank(((Hashtable)args)["startDate"]);
                string endDate = u.OverrideBlank(((Hashtable)args)["endDate"]);
                string userName = u.OverrideBlank(((Hashtable)args)["userName"]);
                // The two date strings become a DateTime pair through getDateRangeFromParms, so
                // how a blank or missing date is handled depends on that method.
                DateTime start, end;
                (start, end) = getDateRangeFromParms(startDate, endDate, false);

                // The user's time zone index is fetched once and reused for the query offset and
                // for every event row below.
                int timeZone = Convert.ToInt32(dw.GetTimeZoneIndex(userKey));
                DateTime date = start;
                TimeSpan ts = u.getTimeZoneOffset(date, timeZone);
                // Only the Hours part of the offset at the range start is sent, so minutes are
                // dropped: an offset of 5 hours 30 minutes is sent as 5. An offset change inside
                // the range is not reflected in this value.
                int offSet = ts.Hours;

                writeToLog(String.Format("ToolGetCalendarEvents: Parameters - startDate={0:yyyy-MM-dd}, endDate={1:yyyy-MM-dd}, userName='{2}'", start, end, userName));
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@StartDate", start);
                d.AddParameter("@EndDate", end);
                d.AddParameter("@UTCOffsetHours", offSet);

                // @UserName is added only for a non-empty name; otherwise the procedure gets no
                // such parameter.
                if (userName.Length > 0)
                    d.AddParameter("@UserName", userName);

                writeToLog("ToolGetCalendarEvents: Executing spApiAIGetCalendarEvents");
                DataSet ds = d.ExecuteDataset("spApiAIGetCalendarEvents");
                // events is null when the DataSet is null or has no tables, and that null is what
                // AItableErrorsExist receives.
                DataTable events = ds?.Tables.Count > 0 ? ds.Tables[0] : null;
                if (AItableErrorsExist(events))
                {
                    string message = getCombinedErrorMessage("Calendar events query failed.");
                    writeToLog("ToolGetCalendarEvents: Error in result - " + message);
                    return ToolErrorResult(id, message);
                }
                // The event count falls back to 0 when there is no table.
                int eventCount = events?.Rows.Count ?? 0;
                writeToLog(String.Format("ToolGetCalendarEvents: ExecuteDataset returned {0} events", eventCount));

                // Convert event times to local time
                for (int i = 0; i < events.Rows.Count; i++)
                {
                    // Each offset is computed at that event's own start time, not at the range
                    // start, so events on either side of an offset change are shifted by different
                    // amounts. The column is overwritten in place with the shifted value.
                    DateTime eventStart = (DateTime)events.Rows[i]["EventStart"];
                    ts = u.getTimeZoneOffset(eventStart, timeZone);
                    events.Rows[i]["EventStart"] = ((DateTime)events.Rows[i]["EventStart"]).Add(ts);

                    // The end time gets its own offset, so a start and end that straddle an offset
                    // change are shifted by different amounts.
                    DateTime eventEnd = (DateTime)events.Rows[i]["EventEnd"];
                    ts = u.getTimeZoneOffset(eventEnd, timeZone);
                    events.Rows[i]["EventEnd"] = ((DateTime)events.Rows[i]["EventEnd"]).Add(ts);
                }

                ASObject data = new ASObject();
                // An empty ArrayList, never null, is returned when there are no rows.
                data.Add("events", events?.Rows.Count > 0 ? McpGetRows(events) : new ArrayList());

                writeToLog(String.Format("ToolGetCalendarEvents: Returning {0} events", eventCount));
                // The fixed success text is passed alongside the data.
                return ToolSuccessResult(id, data, "Calendar events retrieved successfully.");
            }
            catch (Exception ex)
            {
                writeToLog("ToolGetCalendarEvents: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetCalendarEvents: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>Tool get action log.</summary>
        /// <param name="id">JSON-RPC request id.</param>
        /// <param name="args">Tool arguments (MCP arguments ASObject), or null for tool calls without arguments.</param>
        /// <returns>JSON-RPC response string.</returns>
        private string ToolGetActionLog(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetActionLog: Method started");
                // Every filter is optional; entityID is read under that exact key casing.
                string entity = u.OverrideBlank(((Hashtable)args)["entity"]);
                string entityId = u.OverrideBlank(((Hashtable)args)["entityID"]);
                string projectNumber = u.OverrideBlank(((Hashtable)args)["projectNumber"]);
                string startDate = u.OverrideBlank(((Hashtable)args)["startDate"]);
                string endDate = u.OverrideBlank(((Hashtable)args)["endDate"]);
                // maxRows defaults to 500 and is narrowed from long to int.
                int maxRows = (int)u.OverrideBlank(((Hashtable)args)["maxRows"], 500L);

                writeToLog(String.Format("ToolGetActionLog: Parameters - entity='{0}', entityID='{1}', projectNumber='{2}', startDate='{3}', endDate='{4}', maxRows={5}", entity, entityId, projectNumber, startDate, endDate, maxRows));

                // Dates are parsed with DateTime.TryParse under the current culture; a blank or
                // unparseable date becomes null instead of an error, and null is what the
                // procedure receives.
                DateTime? start = startDate.Length > 0 && DateTime.TryParse(startDate, out var s) ? (DateTime?)s : null;
                DateTime? end   = endDate.Length   > 0 && DateTime.TryParse(endDate,   out var e) ? (DateTime?)e : null;

                // The offset lookup is best effort: any failure in it leaves 0, and the action-log
                // query still runs.
                int utcOffsetHours = 0;
                try
                {
                    d.RemoveParameters(false);
                    d.AddParameter("@UserKey", userKey);
                    // The time zone is read straight from tUser for the current user with a text
                    // command that uses its own parameter set, which is why the parameters are
                    // reset again before the main call.
                    DataRow tzRow = d.ExecuteDataRow(CommandType.Text, "SELECT TimeZone FROM tUser (nolock) WHERE UserKey = @UserKey");
                    if (tzRow != null)
                    {
                        // 0L is passed as the value for a blank TimeZone.
                        int userTimeZone = (int)u.OverrideBlank(tzRow["TimeZone"], 0L);
                        // The offset is taken at the start date when one parsed, else at today;
                        // only whole hours are kept, as in the calendar tool.
                        DateTime offsetDate = start ?? DateTime.Today;
                        utcOffsetHours = u.getTimeZoneOffset(offsetDate, userTimeZone).Hours;
                    }
                }
                catch { utcOffsetHours = 0; } // best-effort

                writeToLog(String.Format("ToolGetActionLog: UTC offset hours = {0}", utcOffsetHours));

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@Entity", u.DBValue(entity));
                d.AddParameter("@EntityID", u.DBValue(entityId));
                d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
                d.AddParameter("@StartDate", u.DBValue(start));
                d.AddParameter("@EndDate", u.DBValue(end));
                // The offset sent here is the one logged above, which is 0 whenever the lookup
                // failed.
                d.AddParameter("@UTCOffsetHours", utcOffsetHours);
                // The int from maxRows goes to the procedure as is; there is no upper limit in
                // this method.
                d.AddParameter("@MaxRows", maxRows);

                writeToLog("ToolGetActionLog: Executing spApiAIGetActionLog");
                DataSet ds = d.ExecuteDataset("spApiAIGetActionLog");
                int tableCount = ds?.Tables.Count ?? 0;
                writeToLog(String.Format("ToolGetActionLog: ExecuteDataset returned {0} tables", tableCount));

                // A null DataSet and one with no tables are reported together as no response.
                if (ds == null || tableCount == 0)
                {
                    writeToLog("ToolGetActionLog: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable statusRow = ds.Tables[0];
                if (AItableErrorsExist(statusRow))
                {
                    string message = getCombinedErrorMessage("Action log query failed.");
                    writeToLog("ToolGetActionLog: Error returned - " + message);
                    return ToolErrorResult(id, message);
                }

                // Same status-table rule as the timer tool, using the table count taken above.
                bool hasWarningTable = statusRow.Columns.Contains("errorType");
                DataTable payload = hasWarningTable && tableCount > 1 ? ds.Tables[1] : statusRow;
                // count is the row count of whichever table became the payload.
                int count = (payload?.Rows.Count) ?? 0;
                writeToLog(String.Format("ToolGetActionLog: Returning {0} action log entries", count));

                ASObject data = new ASObject();
                // The warning rows come from the status table, which also holds any errors checked
                // for above.
                if (hasWarningTable && statusRow.Rows.Count > 0)
                    data.Add("warnings", McpGetRows(statusRow));
                // actionLog is an empty list when there are no rows.
                data.Add("actionLog", count > 0 ? McpGetRows(payload) : new ArrayList());

                // The rows are not grouped or sorted here; makeListDisplay gets the grouping field
                // actionDateFormat, a heading hint, five columns and instructions that leave
                // grouping, column omission and ordering to the client.
                ASObject display = makeListDisplay(
                    "actionDateFormat",
                    "Show the date as a level-3 heading.",
                    new object[] {
                        makeColumn("action", "Action"),
                        makeColumn("actionBy", "By"),
                        makeColumn("fullProjectName", "Project"),
                        makeColumn("clientName", "Client"),
                        makeColumn("comments", "Details")
                    },
                    instructions: "Group action log entries by date. Under each date render a table with " +
                               "columns: Action, By, Project, Client, Details. Omit Project/Client columns " +
                               "when blank or 'No Project'/'No Client'. Sort entries newest first.");

                // The display object is passed as the fourth argument, after the data and the
                // success text.
                return ToolSuccessResult(id, data, "Action log retrieved successfully.", display);
            }
            catch (Exception ex)
            {
                writeToLog("ToolGetActionLog: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetActionLog: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>Tool search everything.</summary>
        /// <param name="id">JSON-RPC request id.</param>
        /// <param name="args">Tool arguments (MCP arguments ASObject), or null for tool calls without arguments.</param>
        /// <returns>JSON-RPC response string.</returns>
        private string ToolSearchEverything(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolSearchEverything: Method started");
                // searchTerm is the only argument, and it is required.
                string searchTerm = u.OverrideBlank(((Hashtable)args)["searchTerm"]);
                writeToLog("ToolSearchEverything: Parameters - searchTerm='" + searchTerm + "'");

                // An empty term is rejected before either database call.
                if (searchTerm.Length == 0)
                {
                    writeToLog("ToolSearchEverything: searchTerm is required");
                    return ToolErrorResult(id, "searchTerm is required.");
                }

                // Load user's search settings (which entity types to include)
                writeToLog("ToolSearchEverything: Loading user search settings");
                // The first call loads the user's saved settings in the globalSearch group; these
                // decide which entity types the search covers.
                d.RemoveParameters(false);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@GroupID", "globalSearch");
                DataTable settingsTable = d.ExecuteDataTable("sptAppSessionGetUserSettings");

                // Build a lookup dictionary: SessionID -> Value ("1" or "0")
                Dictionary<string, string> searchSettings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                // A null settings table leaves the dictionary empty, so every flag takes its
                // default. Keys compare without regard to case, and a later row with the same
                // SessionID replaces an earlier one. A Value that is not a string is stored as
                // null.
                if (settingsTable != null)
                {
                    foreach (DataRow row in settingsTable.Rows)
                        searchSettings[row["SessionID"].ToString()] = row["Value"] as string;
                }

                // Helper to get flag from settings, with optional default
                Func<string, int, int> getFlag = (sessionId, defaultValue) => 
                { 
                    // Only the exact string "1" turns a type on; any other non-empty value,
                    // including "true", turns it off, and a missing, null or empty value uses the
                    // default. Example: ActiveProjects="0" gives 0 although its default is 1, and
                    // no Invoices entry gives 0.
                    string sessionIdStr;
                    if (searchSettings.TryGetValue(sessionId, out sessionIdStr) && !string.IsNullOrEmpty(sessionIdStr)) 
                        return sessionIdStr == "1" ? 1 : 0; 
                    return defaultValue; 
                };

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@SearchText", searchTerm);
                // With no saved settings, only ActiveProjects, Companies, Contacts and
                // ActiveCampaigns are on; every other type defaults to off.
                d.AddParameter("@ActiveProjects", getFlag("ActiveProjects", 1));
                d.AddParameter("@InactiveProjects", getFlag("InactiveProjects", 0));
                d.AddParameter("@Invoices", getFlag("Invoices", 0));
                d.AddParameter("@Receipts", getFlag("Receipts", 0));
                d.AddParameter("@PurchaseOrders", getFlag("PurchaseOrders", 0));
                d.AddParameter("@VendorInvoices", getFlag("VendorInvoices", 0));
                d.AddParameter("@VendorPayments", getFlag("VendorPayments", 0));
                d.AddParameter("@BroadcastOrders", getFlag("BroadcastOrders", 0));
                d.AddParameter("@InsertionOrders", getFlag("InsertionOrders", 0));
                d.AddParameter("@Meetings", getFlag("Meetings", 0));
                d.AddParameter("@Companies", getFlag("Companies", 1));
                d.AddParameter("@Contacts", getFlag("Contacts", 1));
                d.AddParameter("@Opportunities", getFlag("Opportunities", 0));
                d.AddParameter("@Leads", getFlag("Leads", 0));
                d.AddParameter("@Activities", getFlag("Activities", 0));
                d.AddParameter("@ActivityNotes", getFlag("ActivityNotes", 0));
                // Unlike the other flags, no user setting is read for tracking forms.
                int trackingForms = 0; // Always disabled
                d.AddParameter("@TrackingForms", trackingForms);
                d.AddParameter("@CreditCardCharges", getFlag("CreditCardCharges", 0));
                d.AddParameter("@ActiveCampaigns", getFlag("ActiveCampaigns", 1));
                d.AddParameter("@InactiveCampaigns", getFlag("InactiveCampaigns", 0));
                d.AddParameter("@ProjectRequests", getFlag("ProjectRequests", 0));
                d.AddParameter("@Employees", getFlag("Employees", 0));
                d.AddParameter("@RequestQuotes", getFlag("RequestQuotes", 0));
                d.AddParameter("@MediaEstimates", getFlag("MediaEstimates", 0));
                d.AddParameter("@JournalEntries", getFlag("JournalEntries", 0));
                d.AddParameter("@ActivePlanningProjects", getFlag("ActivePlanningProjects", 0));
                d.AddParameter("@InactivePlanningProjects", getFlag("InactivePlanningProjects", 0));
                d.AddParameter("@ExpenseReports", getFlag("ExpenseReports", 0));
                d.AddParameter("@Stations", getFlag("Stations", 0));
                d.AddParameter("@Publications", getFlag("Publications", 0));
                d.AddParameter("@ActiveEstimates", getFlag("ActiveEstimates", 0));
                d.AddParameter("@InactiveEstimates", getFlag("InactiveEstimates", 0));
                d.AddParameter("@MediaPlans", getFlag("MediaPlans", 0));
                // This parameter is added with an explicit SqlDbType.DateTime, unlike the others,
                // and with DBValue(null) as its value.
                d.AddParameter("@AsOfDateAdded", SqlDbType.DateTime, u.DBValue(null));

                writeToLog("ToolSearchEverything: Executing spGlobalSearch");
                // The search runs with the same parameter set just built, so the settings lookup
                // above must stay ahead of the reset at the start of this block.
                DataSet ds = d.ExecuteDataset("spGlobalSearch");

                // Combine all result tables into a flat list
                ArrayList results = new ArrayList();
                // Rows from every table are appended in table order into one flat list and empty
                // tables are skipped; which table a row came from is not recorded, so grouping
                // depends on fields inside the rows.
                if (ds != null)
                {
                    foreach (DataTable dt in ds.Tables)
                    {
                        if (dt.Rows.Count > 0)
                            results.AddRange(McpGetRows(dt));
                    }
                }
                int resultCount = results.Count;
                // The table count in the log includes tables that returned no rows.
                writeToLog(String.Format("ToolSearchEverything: {0} search results across {1} entity types", resultCount, ds?.Tables.Count ?? 0));

                ASObject data = new ASObject();
                data.Add("results", results);

                // Grouping is left to the client through each row's entity field; entityName is
                // the only fixed column.
                ASObject display = makeListDisplay(
                    "entity",
                    "Show '### {entity}' as a category heading (e.g. Active Projects, Invoices, Contacts).",
                    new object[] { makeColumn("entityName", "Item") },
                    instructions: "Group search results by the 'entity' field. Under each type, render a simple " +
                               "table showing entityName. Extra descriptive fields (companyName, customerID, " +
                               "projectNumber, phone1, etc.) vary by entity type — include them as additional " +
                               "columns when present on a row.");

                writeToLog(String.Format("ToolSearchEverything: Returning {0} search results", resultCount));
                return ToolSuccessResult(id, data, "Search completed successfully.", display);
            }
            catch (Exception ex)
            {
                writeToLog("ToolSearchEverything: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolSearchEverything: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>Tool get items to approve.</summary>
        /// <param name="id">JSON-RPC request id.</param>
        /// <param name="args">Tool arguments (MCP arguments ASObject), or null for tool calls without arguments.</param>
        /// <returns>JSON-RPC response string.</returns>
        private string ToolGetItemsToApprove(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetItemsToApprove: Method started");
                // entity may be empty, and the procedure can then return several tables, one per
                // approval type.
                string entity = u.OverrideBlank(((Hashtable)args)["entity"]);
                writeToLog(String.Format("ToolGetItemsToApprove: entity='{0}', UserKey={1}", entity, userKey));

                // Auto-close is turned off so that the temporary table and the procedure call
                // share one connection; a SQL Server #temp table exists only for the session that
                // created it.
                d.AutoCloseConnection = false;

                d.RemoveParameters(false);
                // The temporary table is created empty, with one nullable int column, before the
                // procedure runs.
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCustomFields1 (CustomFieldKey int null)");
                d.RemoveParameters(false);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@Entity", u.DBValue(entity));
                writeToLog("ToolGetItemsToApprove: Executing spAppApprovalGetList (DataSet mode)");
                DataSet ds = d.ExecuteDataset("spAppApprovalGetList");
                // Auto-close is restored right after the procedure; the catch block restores it as
                // well, so an exception does not leave it off.
                d.AutoCloseConnection = true;
                writeToLog(String.Format("ToolGetItemsToApprove: ExecuteDataset returned {0} tables", ds?.Tables.Count ?? 0));

                // Process each table in the dataset - multiple tables possible when entity is empty
                ArrayList sections = new ArrayList();
                int      totalCount = 0;

                // Every table in the DataSet is looked at in order; no table is treated as a
                // status table here.
                if (ds != null && ds.Tables.Count > 0)
                {
                    for (int t = 0; t < ds.Tables.Count; t++)
                    {
                        DataTable currentTable = ds.Tables[t];
                        int           rowCount     = currentTable.Rows.Count;
                        // Type and Entity start as "Unknown" and "" and are read only from the
                        // first row, and only when that column exists.
                        string        type         = "Unknown";
                        string        tableEntity  = "";

                        // Extract type and entity from first row if available
                        if (rowCount > 0 && currentTable.Columns.Contains("Type"))
                            type = u.OverrideBlank(currentTable.Rows[0]["Type"]);
                        if (rowCount > 0 && currentTable.Columns.Contains("Entity"))
                            tableEntity = u.OverrideBlank(currentTable.Rows[0]["Entity"]);

                        writeToLog(String.Format("ToolGetItemsToApprove: Table {0} - Type='{1}', Entity='{2}', Rows={3}", t, type, tableEntity, rowCount));

                        // Only tables with rows and columns become sections, so an empty table is
                        // logged but not returned. Example: tables with 3, 0 and 2 rows give two
                        // sections and totalResults 5.
                        if (rowCount > 0 && currentTable.Columns.Count > 0)
                        {
                            ArrayList entityResults = McpGetRows(currentTable);

                            ASObject sectionData = new ASObject();
                            sectionData.Add("sectionName", type);
                            sectionData.Add("entityType", tableEntity);
                            // resultCount is the converted row count of this section alone.
                            sectionData.Add("resultCount", entityResults.Count);
                            sectionData.Add("results", entityResults);

                            sections.Add(sectionData);
                            totalCount += entityResults.Count;

                            writeToLog(String.Format("ToolGetItemsToApprove: Added section '{0}' ({1}) with {2} results", type, tableEntity, entityResults.Count));
                        }
                    }
                }
                writeToLog(String.Format("ToolGetItemsToApprove: Returning {0} total items across {1} sections", totalCount, sections.Count));

                ASObject data = new ASObject();
                data.Add("sections", sections);
                // totalResults is the sum of the section counts, not a separate query.
                data.Add("totalResults", totalCount);

                // No display object is passed for this tool, unlike the action log and search
                // tools.
                return ToolSuccessResult(id, data);
            }
            catch (Exception ex)
            {
                // Restoring auto-close here covers exceptions thrown between the two assignments
                // above.
                d.AutoCloseConnection = true;
                writeToLog("ToolGetItemsToApprove: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetItemsToApprove: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>
        /// Converts the whole table with McpGetRows and keeps element 0, or returns an empty
        /// ASObject when the table is null or has no rows.
        /// </summary>
        private ASObject McpFirstRow(DataTable t) => t == null || t.Rows.Count <= 0 ? new ASObject() : (ASObject)McpGetRows(t)[0];

        // Conversion helpers: parse a string to the given type, or DBNull when blank or invalid.
        internal static object ToDbInt(string s) => s.Length > 0 && int.TryParse(s, out var v1) ? (object)v1 : DBNull.Value;
        /// <summary>
        /// Out-of-range values fail TryParse and become DBNull; for example "40000" is too large
        /// for a short.
        /// </summary>
        internal static object ToDbShort(string s) => s.Length > 0 && short.TryParse(s, out var v2) ? (object)v2 : DBNull.Value;
        /// <summary>
        /// Only 0 to 255 parse, so "-1" and "256" both become DBNull.
        /// </summary>
        internal static object ToDbByte(string s) => s.Length > 0 && byte.TryParse(s, out var v3) ? (object)v3 : DBNull.Value;
        /// <summary>
        /// decimal.TryParse reads the separators of the current culture, so the same text can parse
        /// to different values under different cultures.
        /// </summary>
        internal static object ToDbDecimal(string s) => s.Length > 0 && decimal.TryParse(s, out var v4) ? (object)v4 : DBNull.Value;
    }
}
