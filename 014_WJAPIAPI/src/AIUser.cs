/*
 * Serves read-only GET requests for the current user and routes them by the fifth path segment.
 * Each handler reads its inputs from the query string and sends them as AddParameter values to a
 * stored procedure or SQL command. Rows are converted with getArrayListFromDataTable and added to
 * data under fixed keys, while bad input and exceptions go to appendError with a 400 or 500
 * status. The calendar, action log, search and approval handlers each catch every exception
 * themselves, so getHandler never sees a throw from them. POST, PUT and DELETE all end in
 * responseInvalid.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Web;
using com.TheSilentGroup.Fluorine;
namespace WJAPI.API
{
    /// <summary> API methods for AI use with users</summary>
    public class AIUser : APIBase
    {
        #region Constructor
        /// <summary>Constructor</summary>
        /// <param name="path">Path</param>
        public AIUser(string path)
        {
            // Stored as given; getHandler splits it on every request to pick the task.
            this.path = path;
        }

        #endregion

        #region Public methods
        /// <summary>
        /// GetHandler
        /// </summary>
        public override void getHandler()
        {
            // Trailing slashes are trimmed first so a final "/" does not add an empty segment. For
            // example, "/a/b/c/actionlog/" becomes "/a/b/c/actionlog", which splits into five
            // parts, the first of them empty, so paths[4] is "actionlog".
            string[] paths = path.TrimEnd('/').Split('/');
            // Lower-casing makes the task match case-insensitive, so "ActionLog" and "actionlog"
            // route alike. A path with fewer than five segments yields an empty task.
            string task = (paths.Length >= 5 ? paths[4].ToLower() : "");
            switch (task)
            {
                case "notifications":
                    getNotifications(); break;
                case "actionlog":
                    getActionLog(); break;
                case "search":
                    getGlobalSearch(); break;
                case "approveitems":
                    getItemsToApprove(); break;
                // The default covers both the empty task and any unrecognised segment, so a
                // misspelled task returns calendar events rather than an error.
                default:
                    getCalendarEvents(); break;
            }
        }

        /// <summary>
        /// Gets the calendar events
        /// </summary>
        private void getCalendarEvents()
        {
            try
            {
                // Every step is written to the log so a failed call can be traced without a
                // debugger; the same pattern repeats in the other handlers.
                writeToLog("getCalendarEvents: Method started");
                writeToLog($"getCalendarEvents: Full QueryString = {request.QueryString}");

                string startDateStr = u.OverrideBlank(request.QueryString["startDate"]);
                string endDateStr = u.OverrideBlank(request.QueryString["endDate"]);

                writeToLog($"getCalendarEvents: startDateStr = '{startDateStr}', endDateStr = '{endDateStr}'");

                // Emptiness is checked before parsing so a missing value and a malformed value get
                // different 400 messages.
                if (startDateStr.Length == 0 || endDateStr.Length == 0)
                {
                    writeToLog("getCalendarEvents: Missing required date parameters, returning BAD_REQUEST");
                    appendError("startDate and endDate are required.", "", 400, StatusCodes.UNKNOWN);
                    return;
                }

                DateTime startDate, endDate;
                // Both dates are required. Because of short-circuit evaluation, endDate is only
                // parsed when startDate parsed, and the early return keeps either variable from
                // being read unassigned.
                if (!DateTime.TryParse(startDateStr, out startDate) || !DateTime.TryParse(endDateStr, out endDate))
                {
                    writeToLog("getCalendarEvents: Invalid date format, returning BAD_REQUEST");
                    appendError("startDate and endDate must be valid dates.", "", 400, StatusCodes.UNKNOWN);
                    return;
                }

                writeToLog($"getCalendarEvents: Building parameters for UserKey={userKey}, StartDate={startDate:yyyy-MM-dd}, EndDate={endDate:yyyy-MM-dd}");

                // Get timezone offset
                int idx = Convert.ToInt32(glib.GetTimeZoneIndex(userKey));
                // One offset, taken at startDate, is used for the whole range. TimeSpan.Hours is
                // only the whole-hour component, so an offset of +5:30 sends 5 and one of -3:30
                // sends -3.
                DateTime atDate = startDate;
                TimeSpan ts = u.getTimeZoneOffset(atDate, idx);
                int offset = ts.Hours;

                // Every command in this file is preceded by RemoveParameters(false) and then only
                // its own AddParameter calls, in that order.
                db.RemoveParameters(false);
                db.AddParameter("@UserKey", userKey);
                db.AddParameter("@StartDate", startDate);
                db.AddParameter("@EndDate", endDate);
                // The offset is passed as a long, as are the other integer settings in this file.
                db.AddParameter("@UTCOffsetHours", (long)offset);

                writeToLog("getCalendarEvents: Executing spApiAIGetCalendarEvents");
                DataTable dt = db.ExecuteDataTable("spApiAIGetCalendarEvents");
                // The null-conditional keeps the log line from throwing when no table comes back;
                // it reports 0 instead.
                int rowCount = dt?.Rows.Count ?? 0;
                writeToLog($"getCalendarEvents: ExecuteDataTable returned {rowCount} rows");

                // An empty ArrayList stands in for a null or empty result, so a successful call
                // always includes the "events" key.
                data.Add("events", (dt != null && dt.Rows.Count > 0 ? getArrayListFromDataTable(dt) : new ArrayList()));

                writeToLog("getCalendarEvents: Method completed successfully");
            }
            catch (Exception ex)
            {
                // Logged before appendError so the stack trace is kept; the client only receives
                // the message text with status 500.
                writeToLog($"getCalendarEvents: Exception caught - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"getCalendarEvents: StackTrace - {ex.StackTrace}");
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.UNKNOWN);
            }
        }

        /// <summary>
        /// Gets the notifications
        /// </summary>
        private void getNotifications()
        {
 
        }

        /// <summary>
        /// Gets the action log for time entries
        /// </summary>
        private void getActionLog()
        {
            try
            {
                writeToLog("getActionLog: Method started");
                writeToLog($"getActionLog: Full QueryString = {request.QueryString}");

                // All four filters are optional; nothing here rejects a missing one.
                string pProjectNumber = u.OverrideBlank(request.QueryString["projectNumber"]);
                string pUsername = u.OverrideBlank(request.QueryString["username"]);
                string pStartDateStr = u.OverrideBlank(request.QueryString["startDate"]);
                string pEndDateStr = u.OverrideBlank(request.QueryString["endDate"]);

                writeToLog($"getActionLog: Parameters - projectNumber='{pProjectNumber}', username='{pUsername}', startDate='{pStartDateStr}', endDate='{pEndDateStr}'");

                // Parse dates if provided
                DateTime? startDate = null;
                DateTime? endDate = null;

                // A date that fails to parse is treated the same as one that is absent. It stays
                // null with no 400 error, and the procedure receives the null through u.DBValue.
                if (pStartDateStr.Length > 0 && DateTime.TryParse(pStartDateStr, out DateTime parsedStart))
                    startDate = parsedStart;

                if (pEndDateStr.Length > 0 && DateTime.TryParse(pEndDateStr, out DateTime parsedEnd))
                    endDate = parsedEnd;

                // Get timezone offset
                writeToLog($"getActionLog: Retrieving user timezone for UserKey={userKey}");
                db.RemoveParameters(false);
                db.AddParameter("@UserKey", userKey);
                DataTable tableTimeOffset = d.ExecuteDataTable(CommandType.Text, "SELECT TimeZone FROM tUser WHERE UserKey = @UserKey");
                // With no startDate, the offset is taken for DateTime.Today, the server's local
                // date.
                int idx = Convert.ToInt32(glib.GetTimeZoneIndex(userKey));
                TimeSpan ts = u.getTimeZoneOffset(startDate ?? DateTime.Today, idx);
                int offset = ts.Hours;
                writeToLog($"getActionLog: UTC offset hours = {offset}");

                // Execute stored procedure
                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@UserKey", userKey);
                db.AddParameter("@ProjectNumber", u.DBValue(pProjectNumber));
                db.AddParameter("@Username", u.DBValue(pUsername));
                db.AddParameter("@StartDate", u.DBValue(startDate));
                db.AddParameter("@EndDate", u.DBValue(endDate));
                db.AddParameter("@UTCOffsetHours", (long)offset);

                writeToLog("getActionLog: Executing spApiAIGetActionLog");
                DataSet ds = db.ExecuteDataset("spApiAIGetActionLog");

                // A null DataSet or one with no tables is reported as a 500 rather than as an
                // empty log.
                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("getActionLog: No response from database");
                    appendError("No response from database.", "", 500, StatusCodes.UNKNOWN);
                    return;
                }

                DataTable dtResults = ds.Tables[0];
                // When AItableErrorsExist returns true, the method returns without adding an
                // actionLog key.
                if (AItableErrorsExist(dtResults))
                {
                    writeToLog("getActionLog: Errors returned from stored procedure");
                    return;
                }

                // An errorType column marks the first table as warnings, and the log is then read
                // from the second table. With tables [warnings, log], Tables[1] is the log. With a
                // single table that has no errorType column, Tables[0] is the log. With only a
                // warnings table, Tables[0] serves as both.
                bool hasWarnings = dtResults.Columns.Contains("errorType");
                DataTable dtActionLog = (hasWarnings && ds.Tables.Count > 1) ? ds.Tables[1] : dtResults;
                int count = dtActionLog.Rows.Count;

                writeToLog($"getActionLog: Returning {count} action log entries");

                // "warnings" is only added when the warnings table has rows, so clients must treat
                // the key as optional.
                if (hasWarnings && dtResults.Rows.Count > 0)
                    data.Add("warnings", getArrayListFromDataTable(dtResults));

                data.Add("actionLog", (count > 0 ? getArrayListFromDataTable(dtActionLog) : new ArrayList()));

                writeToLog("getActionLog: Method completed successfully");
            }
            catch (Exception ex)
            {
                writeToLog($"getActionLog: Exception caught - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"getActionLog: StackTrace - {ex.StackTrace}");
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.UNKNOWN);
            }
        }

        /// <summary>
        /// Gets the global search results across multiple entity types
        /// </summary>
        private void getGlobalSearch()
        {
            try
            {
                writeToLog("getGlobalSearch: Method started");
                writeToLog($"getGlobalSearch: Full QueryString = {request.QueryString}");

                string pSearchText = u.OverrideBlank(request.QueryString["searchText"]);
                
                writeToLog($"getGlobalSearch: searchText = '{pSearchText}'");
                
                // Search text is the one required input; an empty value is answered with 400
                // before any database call.
                if (pSearchText.Length == 0)
                {
                    writeToLog("getGlobalSearch: searchText is empty, returning BAD_REQUEST");
                    appendError("searchText is required.", "", 400, StatusCodes.UNKNOWN);
                    return;
                }

                // Get user's search settings
                db.RemoveParameters(false);
                db.AddParameter("@UserKey", userKey);
                db.AddParameter("@GroupID", "globalSearch");
                writeToLog("getGlobalSearch: Executing sptAppSessionGetUserSettings");
                // The user's stored settings for the "globalSearch" group decide which sections
                // are searched; missing settings fall back to defaultValues.
                DataTable settings = db.ExecuteDataTable("sptAppSessionGetUserSettings");
                int settingsCount = settings?.Rows.Count ?? 0;
                writeToLog($"getGlobalSearch: Retrieved {settingsCount} user settings");

                // Helper function to get setting value
                Func<string, int, int> getSetting = (sessionId, defaultValue) =>
                {
                    if (settings != null && settings.Rows.Count > 0)
                    {
                        // sessionId only ever comes from the settingNames literals, none of which
                        // contain a quote, so the filter expression stays well-formed. If several
                        // rows match, only the first is used.
                        DataRow[] rows = settings.Select($"SessionID = '{sessionId}'");
                        if (rows.Length > 0)
                        {
                            int value = (int)u.OverrideBlank(rows[0]["Value"], (long)defaultValue, "");
                            writeToLog($"getGlobalSearch: Setting {sessionId} = {value}");
                            return value;
                        }
                    }
                    writeToLog($"getGlobalSearch: Setting {sessionId} not found, using default = {defaultValue}");
                    return defaultValue;
                };

                // Names of the sections that are enabled, in search order
                ArrayList enabledColumnNames = new ArrayList();

                // Build column names array for better readability
                string[] columnNames = new[] 
                {
                    "Active Projects", "Inactive Projects", "Invoices", "Receipts", "Purchase Orders", 
                    "Vendor Invoices", "Vendor Payments", "Broadcast Orders", "Insertion Orders", "Meetings", 
                    "Companies", "Contacts", "Opportunities", "Leads", "Activities", "Activity Notes", 
                    "Tracking Forms", "Credit Card Charges", "Active Campaigns", "Inactive Campaigns", 
                    "Project Requests", "Employees", "Request Quotes", "Media Estimates", "Journal Entries", 
                    "Active Planning Projects", "Inactive Planning Projects", "Expense Reports", "Stations", 
                    "Publications", "Active Estimates", "Inactive Estimates", "Media Plans"
                };

                // Setting IDs matching the stored procedure parameter names
                string[] settingNames = new[]
                {
                    "ActiveProjects", "InactiveProjects", "Invoices", "Receipts", "PurchaseOrders",
                    "VendorInvoices", "VendorPayments", "BroadcastOrders", "InsertionOrders", "Meetings",
                    "Companies", "Contacts", "Opportunities", "Leads", "Activities", "ActivityNotes",
                    "TrackingForms", "CreditCardCharges", "ActiveCampaigns", "InactiveCampaigns",
                    "ProjectRequests", "Employees", "RequestQuotes", "MediaEstimates", "JournalEntries",
                    "ActivePlanningProjects", "InactivePlanningProjects", "ExpenseReports", "Stations",
                    "Publications", "ActiveEstimates", "InactiveEstimates", "MediaPlans"
                };

                // Default values for each setting
                int[] defaultValues = new[]
                {
                    1, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 0, 0, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1,
                    1, 1, 1, 1, 1
                };

                // columnNames, settingNames and defaultValues are parallel arrays of 33 entries
                // each, so index i describes the same section in all three. Adding a section means
                // adding it to all three at the same position; otherwise the loop below misaligns
                // or throws IndexOutOfRangeException.
                writeToLog($"getGlobalSearch: Building parameters for CompanyKey={companyKey}, UserKey={userKey}");

                // Build parameters for spGlobalSearch
                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@UserKey", userKey);
                db.AddParameter("@SearchText", pSearchText);

                // Every setting is sent, whether enabled or not. Sections are enabled by default
                // except Inactive Projects, Activity Notes and Tracking Forms, whose defaults are
                // 0.
                for (int i = 0; i < settingNames.Length; i++)
                {
                    int value = getSetting(settingNames[i], defaultValues[i]);
                    // The parameter name is "@" plus the setting name, so each settingNames entry
                    // has to match a parameter of spGlobalSearch exactly.
                    db.AddParameter($"@{settingNames[i]}", (long)value);
                    
                    // Track which sections are enabled for response mapping
                    if (value == 1)
                    {
                        // Only a value of exactly 1 counts as enabled; any other value, such as 2,
                        // is still sent but the section is not listed. The list keeps array order,
                        // which the table loop below relies on for naming.
                        enabledColumnNames.Add(columnNames[i]);
                    }
                }

                // @AsOfDateAdded remains hard-coded
                db.AddParameter("@AsOfDateAdded", SqlDbType.DateTime, DBNull.Value);

                // The count here equals the number of names available for the returned tables.
                writeToLog($"getGlobalSearch: {enabledColumnNames.Count} sections enabled out of {columnNames.Length}");

                writeToLog("getGlobalSearch: Executing spGlobalSearch");
                DataSet ds = db.ExecuteDataset("spGlobalSearch");
                
                if (ds == null)
                {
                    writeToLog("getGlobalSearch: ExecuteDataset returned NULL");
                }
                else
                {
                    writeToLog($"getGlobalSearch: ExecuteDataset returned {ds.Tables.Count} tables");
                }

                // Convert DataSet to ArrayList structure - each table becomes a section
                ArrayList sections = new ArrayList();
                int totalRecords = 0;
                // Despite its name, this cap applies to the running total across all sections.
                // With tables of 150, 100 and 40 rows, the first gives 150, the second min(100,
                // 50) = 50, and the loop then stops before the third because the total has reached
                // 200.
                int maxResultsPerSection = 200;

                if (ds != null && ds.Tables.Count > 0)
                {
                    // Iterate through each table and its corresponding enabled section name
                    for (int tableIndex = 0; tableIndex < ds.Tables.Count; tableIndex++)
                    {
                        // The check runs before each table, so once the cap is hit the remaining
                        // tables are not read at all.
                        if (totalRecords >= maxResultsPerSection)
                        {
                            writeToLog($"getGlobalSearch: Reached max results limit of {maxResultsPerSection}, stopping");
                            break; // Stop processing tables once we hit the maximum
                        }

                        DataTable dt = ds.Tables[tableIndex];
                        int rowCount = dt.Rows.Count;
                        // Table n is labelled with the n-th enabled section name, which lines up
                        // only while the procedure returns one table per enabled section, in array
                        // order. Tables past the end of the list are named "Section" plus their
                        // index. Empty tables are skipped in the output but still use up a name.
                        string sectionName = tableIndex < enabledColumnNames.Count ? enabledColumnNames[tableIndex].ToString() : $"Section{tableIndex}";

                        writeToLog($"getGlobalSearch: Table {tableIndex} ({sectionName}) has {rowCount} rows");

                        if (rowCount > 0 && dt.Columns.Count > 0)
                        {
                            // Limit rows to not exceed maximum
                            int rowsToProcess = Math.Min(rowCount, maxResultsPerSection - totalRecords);
                            // Clone copies only the schema, and ImportRow then copies just the
                            // allowed rows, so only the truncated copy is converted and the result
                            // set is left unchanged.
                            DataTable limitedTable = dt.Clone();
                            
                            // Copy limited rows
                            for (int i = 0; i < rowsToProcess; i++)
                            {
                                limitedTable.ImportRow(dt.Rows[i]);
                            }

                            var sectionData = getArrayListFromDataTable(limitedTable);
                            ASObject section = new ASObject();
                            section.Add("sectionName", sectionName);
                            section.Add("resultCount", sectionData.Count);
                            section.Add("results", sectionData);
                            sections.Add(section);

                            // The running total adds the number of converted rows, which is what
                            // the cap check at the top of the loop compares against 200.
                            totalRecords += sectionData.Count;
                            writeToLog($"getGlobalSearch: Added section '{sectionName}' with {sectionData.Count} results (total: {totalRecords})");
                        }
                    }
                }

                writeToLog($"getGlobalSearch: Total results count = {totalRecords} across {sections.Count} sections");
                // The response always carries sections, totalResults and maxResults, even when the
                // DataSet is null; in that case there are zero sections and a total of 0.
                data.Add("sections", sections);
                data.Add("totalResults", totalRecords);
                data.Add("maxResults", maxResultsPerSection);

                writeToLog("getGlobalSearch: Method completed successfully");
            }
            catch (Exception ex)
            {
                writeToLog($"getGlobalSearch: Exception caught - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"getGlobalSearch: StackTrace - {ex.StackTrace}");
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.UNKNOWN);
            }
        }

        /// <summary>
        /// Gets items (expense reports, time entries, campaigns, journal entries, etc.) that require approval
        /// </summary>
        private void getItemsToApprove()
        {
            try
            {
                writeToLog("getItemsToApprove: Method started");
                writeToLog($"getItemsToApprove: Full QueryString = {request.QueryString}");

                string entityFilter = u.OverrideBlank(request.QueryString["entity"]);
                
                writeToLog($"getItemsToApprove: entity = '{entityFilter}', UserKey={userKey}");

                // Keep connection open for multiple DataSet operations
                db.AutoCloseConnection = false;

                // A table whose name starts with # is a SQL Server temporary table scoped to its
                // session. AutoCloseConnection is set to false first so the connection stays open
                // from this CREATE until the procedure runs and can see it.
                db.RemoveParameters(false);
                db.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCustomFields1 (CustomFieldKey int null)", true);

                db.RemoveParameters(false);
                db.AddParameter("@UserKey", userKey);
                // @Entity is sent in both branches; the filter only changes how the result is read
                // and shaped below.
                db.AddParameter("@Entity", u.DBValue(entityFilter));

                // If no entity filter, use ExecuteDataset to get multiple tables
                if (entityFilter.Length == 0)
                {
                    // With no filter, the procedure's tables are read as separate sections; with a
                    // filter, a single flat table is expected.
                    writeToLog("getItemsToApprove: No entity filter specified, retrieving all approval types");
                    writeToLog("getItemsToApprove: Executing spAppApprovalGetList (DataSet mode)");
                    
                    DataSet dsList = db.ExecuteDataset("spAppApprovalGetList");
                    // Set back to true right after the call, so later commands on the same object
                    // close their connection as before.
                    db.AutoCloseConnection = true;
                    
                    if (dsList == null)
                    {
                        writeToLog("getItemsToApprove: ExecuteDataset returned NULL");
                    }
                    else
                    {
                        writeToLog($"getItemsToApprove: ExecuteDataset returned {dsList.Tables.Count} tables");
                    }

                    ArrayList sections = new ArrayList();
                    int totalRecords = 0;

                    if (dsList != null && dsList.Tables.Count > 0)
                    {
                        for (int tableIndex = 0; tableIndex < dsList.Tables.Count; tableIndex++)
                        {
                            DataTable dt = dsList.Tables[tableIndex];
                            int rowCount = dt.Rows.Count;

                            // Get metadata from the first row if available
                            string sectionName = "Unknown";
                            string entityType = "";

                            // Section name and entity type come from the first row's Type and
                            // Entity columns. A table without those columns keeps "Unknown" and an
                            // empty entity.
                            if (rowCount > 0 && dt.Columns.Contains("Type"))
                            {
                                sectionName = u.OverrideBlank(dt.Rows[0]["Type"]);
                            }

                            if (rowCount > 0 && dt.Columns.Contains("Entity"))
                            {
                                entityType = u.OverrideBlank(dt.Rows[0]["Entity"]);
                            }

                            writeToLog($"getItemsToApprove: Table {tableIndex} - Type='{sectionName}', Entity='{entityType}', Rows={rowCount}");

                            // Tables with no rows are left out, so the number of sections can be
                            // smaller than the number of tables.
                            if (rowCount > 0 && dt.Columns.Count > 0)
                            {
                                var sectionData = getArrayListFromDataTable(dt);
                                ASObject section = new ASObject();
                                section.Add("sectionName", sectionName);
                                section.Add("entityType", entityType);
                                section.Add("resultCount", sectionData.Count);
                                section.Add("results", sectionData);
                                sections.Add(section);

                                totalRecords += sectionData.Count;
                                writeToLog($"getItemsToApprove: Added section '{sectionName}' ({entityType}) with {sectionData.Count} results (total: {totalRecords})");
                            }
                        }
                    }

                    writeToLog($"getItemsToApprove: Total results count = {totalRecords} across {sections.Count} sections");
                    // In this branch itemsToApprove holds a list of sections, each with its own
                    // results. In the filtered branch it holds the rows directly, and totalResults
                    // is only sent here.
                    data.Add("itemsToApprove", sections);
                    data.Add("totalResults", totalRecords);
                }
                // If entity filter is specified, use ExecuteDataTable for single result set
                else
                {
                    writeToLog($"getItemsToApprove: Entity filter specified: '{entityFilter}', retrieving single result set");
                    writeToLog("getItemsToApprove: Executing spAppApprovalGetList (DataTable mode)");
                    
                    DataTable dtItems = db.ExecuteDataTable("spAppApprovalGetList");
                    db.AutoCloseConnection = true;
                    int rowCount = dtItems?.Rows.Count ?? 0;
                    writeToLog($"getItemsToApprove: ExecuteDataTable returned {rowCount} rows");
                    
                    // As with calendar events, a null or empty result becomes an empty list so the
                    // key is always present.
                    data.Add("itemsToApprove", (dtItems != null && dtItems.Rows.Count > 0 ? getArrayListFromDataTable(dtItems) : new ArrayList()));
                }

                writeToLog("getItemsToApprove: Method completed successfully");
            }
            catch (Exception ex)
            {
                writeToLog($"getItemsToApprove: Exception caught - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"getItemsToApprove: StackTrace - {ex.StackTrace}");
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.UNKNOWN);
            }
        }

        /// <summary>
        /// PostHandler
        /// </summary>
        public override void postHandler()
        {
            // Only GET is served here; POST is answered through responseInvalid.
            responseInvalid();
        }

        /// <summary>
        /// PutHandler
        /// </summary>
        public override void putHandler()
        {
            // PUT is answered through responseInvalid in the same way as POST.
            responseInvalid();
        }

        /// <summary>
        /// DeleteHandler
        /// </summary>
        public override void deleteHandler()
        {
            // DELETE is answered through responseInvalid as well, so no verb other than GET
            // reaches the database.
            responseInvalid();
        }
        #endregion
    }
}
