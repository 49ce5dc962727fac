/*
 * Implements four MCP tool handlers: a project summary, task assignments, resource availability
 * and a project schedule. Each reads a fixed set of values from args and passes them, with
 * companyKey and userKey, as parameters on the shared d accessor before calling a stored
 * procedure. The summary, assignments and schedule tools share one result layout: if the first
 * table has an errorType column it carries warnings, and the data starts in the next table. Rows
 * become records through McpGetRows and getKeyIgnoreList, and three tools attach a display spec
 * with rendering text. Each method catches any exception and returns it through ToolErrorResult.
 */
#region

using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using BlockoutDays = GALTEVIO.Framework.CommonFunctions.BlockoutDays;
using ListManager = GALTEVIO.Framework.CommonFunctions.ListManager;

#endregion

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        /// <summary>
        /// MCP targeted tool: project summary.
        /// </summary>
        /// <remarks>
        /// Calls the spApiAIProjectGetSummary proc. A projectNumber alone gives a
        /// single project lookup; any other filter gives a project list.
        ///
        /// forcedFilter, when not null, replaces the filter from the arguments.
        /// </remarks>
        private string ToolGetProjectSummary(object id, ASObject args, string forcedFilter)
        {
            // Any exception in the body, including from parsing, the database or the custom-field
            // load, is caught below and returned as an error result rather than rethrown.
            try
            {
                writeToLog($"ToolGetProjectSummary: Method started with forcedFilter='{forcedFilter}'");

                // Whitelisted args only. ClientID and the status/type filters go as
                // individual stored proc parameters, so there is nothing to strip.
                string projectNumber    = u.OverrideBlank(args["projectNumber"]);
                string clientId         = u.OverrideBlank(args["clientId"]);
                string projectType      = u.OverrideBlank(args["projectType"]);
                string projectStatus    = u.OverrideBlank(args["projectStatus"]);
                string projectManager    = u.OverrideBlank(args["projectManager"]);
                string accountManager    = u.OverrideBlank(args["accountManager"]);
                // A non-null forcedFilter wins over args["filter"], even when it is an empty
                // string, and its presence also rules out the single-project path below.
                string filter           = forcedFilter ?? u.OverrideBlank(args["filter"]);
                string closeDateStart   = u.OverrideBlank(args["closeDateStart"]);
                string closeDateEnd     = u.OverrideBlank(args["closeDateEnd"]);
                // The default of 0 means closed projects are left out unless the caller asks for
                // them or passes a close-date bound.
                long includeClosed      = u.OverrideBlank(args["includeClosed"], 0L);

                writeToLog($"ToolGetProjectSummary: Parameters - projectNumber='{projectNumber}', clientId='{clientId}', projectType='{projectType}', projectStatus='{projectStatus}', projectManager='{projectManager}', accountManager='{accountManager}', filter='{filter}', closeDateStart='{closeDateStart}', closeDateEnd='{closeDateEnd}', includeClosed={includeClosed}");
    
                // Single lookup needs a projectNumber, no filter text, no forced filter and no
                // close-date bounds; clientId and the other list filters are not checked here.
                bool isSingleLookup = projectNumber.Length > 0 && string.IsNullOrEmpty(filter) && forcedFilter == null && closeDateStart.Length == 0 && closeDateEnd.Length == 0;
                // List lookup is true when any list filter or either close-date bound is
                // non-empty. With projectNumber '1234' and clientId 'C1', both flags are true, and
                // the single path still runs because it is tested first below.
                bool isListLookup = !(string.IsNullOrEmpty(filter) && clientId.Length <= 0 && projectType.Length <= 0 && projectStatus.Length <= 0 && projectManager.Length <= 0 && accountManager.Length <= 0 && closeDateStart.Length <= 0) || closeDateEnd.Length > 0;
    
                writeToLog($"ToolGetProjectSummary: isSingleLookup={isSingleLookup}, isListLookup={isListLookup}");

                // Reached only when neither path applies, for example with no arguments, or when
                // only projectNumber is given together with an empty non-null forcedFilter.
                if (!isSingleLookup && !isListLookup)
                {
                    writeToLog("ToolGetProjectSummary: Invalid parameters, returning error");
                    return ToolErrorResult(id, "Provide projectNumber for a single lookup, or clientId / projectType / projectStatus / filter / closeDateStart / closeDateEnd for a list.");
                }

                // A provided close-date range implies closed projects are wanted, so
                // force includeClosed on rather than requiring two parameters that must
                // agree. This only ever widens results, never narrows them.
                DateTime? parsedCloseDateStart = null;
                // Dates are parsed here, before any database work, so a bad value returns an error
                // without running the proc.
                DateTime? parsedCloseDateEnd   = null;
    
                if (closeDateStart.Length > 0)
                {
                    // DateTime.TryParse uses the current culture, so it takes more formats than
                    // the one named in the error text; the text only serves as guidance to the
                    // caller.
                    if (!DateTime.TryParse(closeDateStart, out DateTime parsedStart))
                        return ToolErrorResult(id, "closeDateStart is not a valid date (expected YYYY-MM-DD).");
                    parsedCloseDateStart = parsedStart;
                }
    
                if (closeDateEnd.Length > 0)
                {
                    if (!DateTime.TryParse(closeDateEnd, out DateTime parsedEnd))
                        return ToolErrorResult(id, "closeDateEnd is not a valid date (expected YYYY-MM-DD).");
                    parsedCloseDateEnd = parsedEnd;
                }
    
                // Either bound alone is enough. Example: closeDateEnd '2024-03-31' with
                // includeClosed 0 leaves includeClosed at 1.
                if (parsedCloseDateStart.HasValue || parsedCloseDateEnd.HasValue)
                    includeClosed = 1;

                // Every filter parameter is added whether or not it was supplied, with the string
                // values passed through u.DBValue.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
                d.AddParameter("@ClientID",      u.DBValue(clientId));
                d.AddParameter("@ProjectType",   u.DBValue(projectType));
                d.AddParameter("@ProjectStatus", u.DBValue(projectStatus));
                d.AddParameter("@ProjectManager", u.DBValue(projectManager));
                d.AddParameter("@AccountManager", u.DBValue(accountManager));
                d.AddParameter("@Filter",        u.DBValue(filter));

                // The close-date parameters are added only when a bound was parsed, so the proc
                // sees no value for a missing bound.
                if (parsedCloseDateStart.HasValue)
                    d.AddParameter("@CloseDateStart", parsedCloseDateStart.Value);
                    
                if (parsedCloseDateEnd.HasValue)
                    d.AddParameter("@CloseDateEnd", parsedCloseDateEnd.Value);
    
                // Any non-zero includeClosed is sent as 1. For example, 5 becomes 1L and 0 stays
                // 0L.
                d.AddParameter("@IncludeClosed", (includeClosed == 0 ? 0L : 1L));

                writeToLog("ToolGetProjectSummary: Executing spApiAIProjectGetSummary");
                DataSet ds = d.ExecuteDataset("spApiAIProjectGetSummary");

                // A null DataSet counts as zero tables, so the check below covers both a null
                // result and an empty one.
                int tableCount = ds?.Tables.Count ?? 0;
                if (ds == null || tableCount == 0)
                    return ToolErrorResult(id, "No response from database.");

                // Table 0 always goes through the error check first; whether it is an error,
                // warning or data table is decided by its columns.
                DataTable errorTable = ds.Tables[0];
                if (AItableErrorsExist(errorTable))
                {
                    string msg = getCombinedErrorMessage("Project summary query failed.");
                    return ToolErrorResult(id, msg);
                }

                // The errorType column marks table 0 as a warnings table. Without that column,
                // table 0 holds the project rows themselves.
                bool hasWarnings = errorTable.Columns.Contains("errorType");
                // With warnings and at least two tables, the data is table 1. With warnings but
                // only one table, resultTable falls back to the warnings table itself.
                DataTable resultTable = (hasWarnings && tableCount > 1) ? ds.Tables[1] : errorTable;
                int rowCount = resultTable?.Rows.Count ?? 0;
                writeToLog($"ToolGetProjectSummary: returned {rowCount} rows");

                // The empty-result message depends on the lookup path, so a single lookup names
                // the project number it searched for.
                if (resultTable == null || resultTable.Rows.Count == 0)
                {
                    string reason = isSingleLookup
                        ? $"No project found for project number '{projectNumber}'."
                        : "No projects found matching the provided filters.";
                    writeToLog($"ToolGetProjectSummary: No data found - {reason}");
                    return ToolErrorResult(id, reason);
                }

                // pruned is the payload handed to ToolSuccessResult; it gets a warnings key only
                // when the warnings table has rows.
                ASObject pruned = new ASObject();
                if (hasWarnings && errorTable.Rows.Count > 0)
                    pruned.Add("warnings", McpGetRows(errorTable));

                if (isSingleLookup)
                {
                    // Both keys are read from the raw first row, before McpGetRows builds the
                    // record, and each falls back to 0 when its column is absent.
                    long customFieldKey = resultTable.Columns.Contains("CustomFieldKey") ? u.OverrideBlank(resultTable.Rows[0]["CustomFieldKey"], 0L) : 0L;
                    long projectKey = resultTable.Columns.Contains("ProjectKey") ? u.OverrideBlank(resultTable.Rows[0]["ProjectKey"], 0L) : 0L;
                    // Only the first row becomes the summary; any further rows the proc returns
                    // for a single lookup are not used.
                    ASObject projectSummary = (ASObject)McpGetRows(resultTable, getKeyIgnoreList(resultTable))[0];

                    // projectKey is written onto the summary record only when the raw row holds a
                    // positive key.
                    if (projectKey > 0)
                        projectSummary["projectKey"] = projectKey;

                    // The rights object on r is created on first use for the current userKey and
                    // then reused on later calls.
                    if (r == null)
                        r = new Rights(userKey);

                    // Custom fields load only when the project has a custom-field key and the user
                    // is an admin or holds the prjDashCustomFields right.
                    if (customFieldKey > 0 && (r.Admin || r.hasRight("prjDashCustomFields")))
                    {
                        CFManager cfMgr = new CFManager();
                        ASObject cfResult = cfMgr.loadCF(0, customFieldKey, false, (int)userKey, "");
                        Array fields = cfResult["fields"] as Array;
                        ASObject cfValues = cfResult["values"] as ASObject;
                        ArrayList customFields = new ArrayList();

                        // If loadCF returns no fields array or no values object, the loop is
                        // skipped and no customFields key is added.
                        if (fields != null && cfValues != null)
                        {
                            foreach (ASObject field in fields)
                            {
                                // Each field's value is looked up under 'f' plus its FieldDefKey,
                                // so FieldDefKey 12 reads cfValues['f12'].
                                string key = "f" + u.OverrideBlank(field["FieldDefKey"]);
                                string name = u.OverrideBlank(field["Caption"]);
                                string value = u.OverrideBlank(cfValues[key]);

                                // Fields with a blank value are dropped, so the list holds only
                                // custom fields that have a value for this project.
                                if (value.Length == 0)
                                    continue;

                                ASObject entry = new ASObject();
                                entry.Add("name", name);
                                entry.Add("value", value);
                                customFields.Add(entry);
                            }
                        }

                        // customFields is attached only when at least one entry survived; the
                        // display text below relies on that to decide whether to show the section.
                        if (customFields.Count > 0)
                            projectSummary["customFields"] = customFields;
                    }

                    pruned.Add("projectSummary", projectSummary);

                    // The field names given to makeField name keys the renderer looks up in the
                    // projectSummary record, and the trailing text is the rendering instruction
                    // sent with the result.
                    ASObject singleDisplay = makeDetailDisplay(new object[] {
                        makeSection("Overview",
                            makeField("projectFullName",  "Project"),
                            makeField("clientName",       "Client"),
                            makeField("projectManager",       "Project Manager"),
                            makeField("accountManager",       "Account Manager"),
                            makeField("billingContact",   "Billing Contact"),
                            makeField("projectStatus",           "Status"),
                            makeField("billingStatus",    "Billing Status"),
                            makeField("billingMethod",    "Billing Method"),
                            makeField("startDate",        "Start"),
                            makeField("dueDate",          "Due"),
                            makeField("projectCloseDate",          "Close Date")
                        ),
                        makeSection("Budget vs Actuals",
                            makeField("budgetHours",      "Budget Hours"),
                            makeField("actualHours",      "Actual Hours"),
                            makeField("budgetTotal",      "Budget Total",   "currency"),
                            makeField("actualTotalGross", "Actual Gross",   "currency"),
                            makeField("actualTotalCost",  "Actual Cost",    "currency"),
                            makeField("amountBilled",     "Billed",         "currency"),
                            makeField("unbilledTotal",    "Unbilled",       "currency"),
                            makeField("budgetRemaining",  "Budget Remaining", "currency"),
                            makeField("budgetPct",        "Budget Used %"),
                            makeField("margin",           "Margin",         "currency")
                        ),
                        makeSection("Schedule & Activity",
                            makeField("daysLate",         "Days Late"),
                            makeField("lateTaskCount",    "Late Tasks"),
                            makeField("lastActivityDate", "Last Time Logged", "date")
                        ) },
                        "Render as a detail card, not a table. " +
                                           "Show each section as a level-4 heading followed " +
                                           "by a two-column label/value list. Format currency " +
                                           "fields as $#,##0. Omit fields whose value is blank, " +
                                           "zero, or null. If description or statusNotes is " +
                                           "non-empty, show it under the Overview section. If " +
                                           "customFields is present and non-empty, show a 'Custom Fields' section with each " +
                                           "entry's name and value.");

                    writeToLog($"ToolGetProjectSummary: Returning single project summary");
                    // Single lookups return here, and the list branch below is never reached for
                    // them.
                    return ToolSuccessResult(id, pruned, "Project summary retrieved successfully.", singleDisplay);
                }
                else
                {
                    // McpGetRows output is assumed to follow row order, so projectsArray[i]
                    // belongs to resultTable.Rows[i].
                    ArrayList projectsArray = McpGetRows(resultTable, getKeyIgnoreList(resultTable));
                    if (resultTable.Columns.Contains("ProjectKey"))
                    {
                        // The loop stops at the shorter of the two counts, so a length mismatch
                        // cannot index past either list; a row with no positive key leaves its
                        // record unchanged.
                        for (int r = 0; r < projectsArray.Count && r < resultTable.Rows.Count; r++)
                        {
                            long projectKey = u.OverrideBlank(resultTable.Rows[r]["ProjectKey"], 0L);
                            if (projectKey > 0)
                                ((ASObject)projectsArray[r])["projectKey"] = projectKey;
                        }
                    }

                    pruned.Add("projects", projectsArray);

                    // Rows are grouped under clientName headings. The Project column has no source
                    // field and builds its text from the format string, while statusNotes goes in
                    // the extra-field block rather than a column.
                    ASObject listDisplay = makeListDisplay("clientName",
                                            "Show '### {clientName}' as a heading.",
                                        new object[] {
                                            makeColumn(null, "Project",
                                                "{projectNumber} – {projectName}"),
                                            makeColumn("projectManager",  "PM"),
                                            makeColumn("projectStatus",          "Status"),
                                            makeColumn("billingMethod",  "Billing"),
                                            makeColumn("startDate",      "Start"),
                                            makeColumn("dueDate",        "Due"),
                                            makeColumn("projectCloseDate",        "Close Date"),
                                            makeColumn("budgetHours",    "Budget Hrs"),
                                            makeColumn("actualHours",    "Actual Hrs"),
                                            makeColumn("budgetTotal",    "Budget $",   null, "currency"),
                                            makeColumn("actualTotalGross", "Actual $", null, "currency"),
                                            makeColumn("amountBilled",   "Billed $",   null, "currency"),
                                            makeColumn("budgetRemaining", "Remaining", null, "currency"),
                                            makeColumn("budgetPct",      "Budget %"),
                                            makeColumn("margin",         "Margin $",   null, "currency"),
                                            makeColumn("daysLate",       "Days Late"),
                                            makeColumn("lastActivityDate", "Last Time", null, "date")
                                        },
                                        new object[] {
                                            makeField("statusNotes", "Notes") },
                                        "Group projects by client. Render each " +
                                            "client as a level-3 heading. Under each client, " +
                                            "render a table with all columns listed above. For " +
                                            "columns with a 'format' key, substitute {field} " +
                                            "placeholders with record values. Format currency " +
                                            "fields as $#,##0. If statusNotes is non-empty, show it as an indented line below the table row. " +
                                            "Sort clients alphabetically; sort projects within " +
                                            "each client by projectNumber.");

                    writeToLog($"ToolGetProjectSummary: Returning {rowCount} projects");
                    return ToolSuccessResult(id, pruned, "Project list retrieved successfully.", listDisplay);
                }
            }
            catch (Exception e)
            {
                // The exception type, message and stack trace go only to the log; the caller gets
                // just 'Internal error:' and the message.
                writeToLog($"ToolGetProjectSummary: Exception - {e.GetType().Name}: {e.Message}");
                writeToLog($"ToolGetProjectSummary: StackTrace - {e.StackTrace}");
                return ToolErrorResult(id, "Internal error: " + e.Message);
            }
        }

        /// <summary>
        /// MCP targeted tool: task assignments.
        /// </summary>
        private string ToolGetAssignments(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetAssignments: Method started");

                // Whitelisted args only. The date range is passed to the stored
                // proc's @StartDate/@EndDate parameters.
                long predecessorsComplete = u.OverrideBlank(args["predecessorsComplete"], 1L);
                // getDateRangeFromParms turns the two strings into the start and end dates passed
                // to the proc; the logged range is the resolved one, not the raw input.
                string startDate = u.OverrideBlank(args["startDate"]);
                string endDate   = u.OverrideBlank(args["endDate"]);
                (DateTime start, DateTime end) = getDateRangeFromParms(startDate, endDate);

                // These four filters are optional and are sent only when non-empty (see below).
                string person              = u.OverrideBlank(args["person"]);
                string departmentName      = u.OverrideBlank(args["departmentName"]);
                string officeName          = u.OverrideBlank(args["officeName"]);
                string serviceName         = u.OverrideBlank(args["serviceName"]);

                writeToLog($"ToolGetAssignments: Parameters - predecessorsComplete={predecessorsComplete}, startDate={start:yyyy-MM-dd}, endDate={end:yyyy-MM-dd}, person='{person}', departmentName='{departmentName}', officeName='{officeName}', serviceName='{serviceName}'");

                // Unlike the project summary, the optional filters are added only when given, so
                // an absent filter leaves the parameter out entirely.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                // predecessorsComplete defaults to 1 when args does not supply it.
                d.AddParameter("@PredecessorsComplete", predecessorsComplete);
                d.AddParameter("@StartDate", start);
                d.AddParameter("@EndDate", end);
                if (person.Length > 0)               d.AddParameter("@Person", person);
                if (departmentName.Length > 0)       d.AddParameter("@DepartmentName", departmentName);
                if (officeName.Length > 0)           d.AddParameter("@OfficeName",     officeName);
                if (serviceName.Length > 0)          d.AddParameter("@ServiceName",    serviceName);

                writeToLog("ToolGetAssignments: Executing spApiAIGetUserAssignments");
                DataSet ds = d.ExecuteDataset("spApiAIGetUserAssignments");
                // A null or table-less DataSet is reported as 'no assignments', not as a missing
                // database response.
                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("ToolGetAssignments: No assignments found");
                    return ToolErrorResult(id, "No assignments found for the specified criteria.");
                }

                DataTable errorTable = ds.Tables[0];
                if (AItableErrorsExist(errorTable))
                {
                    string msg = getCombinedErrorMessage("An error occurred retrieving assignments.");
                    writeToLog($"ToolGetAssignments: Error - {msg}");
                    return ToolErrorResult(id, msg);
                }

                bool hasWarnings = errorTable.Columns.Contains("errorType");
                // Uses the same warnings-then-data table choice as the project summary.
                DataTable data = (hasWarnings && ds.Tables.Count > 1) ? ds.Tables[1] : errorTable;
                int count = data.Rows.Count;
                writeToLog($"ToolGetAssignments: ExecuteDataset returned {count} rows");
                // An empty data table is returned as an error result, not as a success with an
                // empty list.
                if (count == 0)
                {
                    writeToLog("ToolGetAssignments: No assignments found");
                    return ToolErrorResult(id, "No assignments found for the specified criteria.");
                }

                ASObject pruned = new ASObject();
                if (hasWarnings && errorTable.Rows.Count > 0)
                    pruned.Add("warnings", McpGetRows(errorTable));
                // The three names passed to getKeyIgnoreList are added to whatever it chooses for
                // this table when the records are built.
                pruned.Add("assignments", McpGetRows(data, getKeyIgnoreList(data,
                                "projectkey", "taskkey", "taskuserkey")));

                // Rows are grouped by projectNumber. The Task column builds its text from the
                // format and takes its link from taskUrl, and description and comments go in the
                // extra-field block.
                ASObject display = makeListDisplay("projectNumber",
                                    "Show '### {projectNumber} – {projectName}' as a heading linked to projectUrl.",
                                new object[] {
                                    makeColumn(null, "Task",     "{taskID} - {taskName}", null, "taskUrl"),
                                    makeColumn("serviceDescription",   "Service"),
                                    makeColumn("planStart",   "Start"),
                                    makeColumn("planComplete",     "Due"),
                                    makeColumn("dueBy",        "Due By"),
                                    makeColumn("hours",     "Hours"),
                                    makeColumn("priority", "Priority"),
                                    makeColumn("constraint",  "Constraint"),
                                    makeColumn("constraintDate", "Constraint Date")
                                },
                                new object[] {
                                    makeField("description", "Description"),
                                    makeField("comments", "Comments")
                                },
                                "Group tasks by project. Render each " +
                                       "project as a level-3 heading; link the heading " +
                                       "text to projectUrl. Under each project, render a " +
                                       "table with columns: Task (linked to taskUrl), Service, Start, Due, Due By, Hours, Priority, Constraint, Constraint Date. Omit the Due By, Priority, Constraint, and Constraint Date columns for a row if that field is " +
                                       "blank. For columns with a 'format' key, build the " +
                                       "cell value by substituting {field} placeholders with the " +
                                       "record's field values. After each table row, if " +
                                       "description or comments is non-empty, show it on its own indented line as 'Description: ...' or 'Comments: ...' beneath the row. Sort projects alphabetically by projectNumber.");

                writeToLog($"ToolGetAssignments: Returning {count} assignments");
                return ToolSuccessResult(id, pruned, "Assignments retrieved successfully.", display);
            }
            catch (Exception e)
            {
                writeToLog($"ToolGetAssignments: Exception - {e.GetType().Name}: {e.Message}");
                writeToLog($"ToolGetAssignments: StackTrace - {e.StackTrace}");
                // As in the other tools, the exception reaches the caller only as message text in
                // an error result.
                return ToolErrorResult(id, "Internal error: " + e.Message);
            }
        }

        /// <summary>
        /// MCP targeted tool: resource availability.
        /// </summary>
        private string ToolGetResourceAvailability(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetResourceAvailability: Method started");

                // The date range is passed through to the blockout/schedule calculation.
                string startDate = u.OverrideBlank(args["startDate"]);
                // Blank dates are left to getDateRangeFromParms, which supplies the range used for
                // both the blockout lookup and the proc.
                string endDate   = u.OverrideBlank(args["endDate"]);

                (DateTime start, DateTime end) = getDateRangeFromParms(startDate, endDate);

                writeToLog($"ToolGetResourceAvailability: Parameters - startDate={start:yyyy-MM-dd}, endDate={end:yyyy-MM-dd}");

                // Blockout days for the date range, loaded into #BlockoutDetail for
                // the stored proc.
                ListManager lm = new ListManager { companyKey = companyKey, userKey = userKey };
                // Blockout days are computed in code for the whole date range and then loaded into
                // a temp table, so the proc can use them without working them out itself.
                writeToLog("ToolGetResourceAvailability: Getting blockout days");
                BlockoutDays bo = lm.getBlockOutOnScheduleAll(true, true, null, start, end, true, "MCPHandler/ToolGetResourceAvailability");
                // The blockout cache table is turned into an array so bulkCopyFromArray can load
                // it into #BlockoutDetail.
                Array boArray = u.getArrayFromDataTable(bo.blockoutCache);

                // The temp tables are read by spApiAIGetResourceAvailability.
                d.AutoCloseConnection = false;
                // AutoCloseConnection is false for the create, bulk copy and proc call. SQL Server
                // temp tables exist only for their session, so if the connection closed in
                // between, the later steps would not see them.
                d.RemoveParameters(false);
                // #CompanyBlockout is created empty here; nothing in this method fills it.
                d.ExecNonQuery(CommandType.Text,
                    "CREATE TABLE #BlockoutDetail ("
                  + "				OfficeKey      int            NULL,"
                  + "				CalendarDate   smalldatetime  NULL"
                  + ");"
                  + "CREATE TABLE #CompanyBlockout ("
                  + "				OfficeKey      int            NULL,"
                  + "				BlockoutHours  decimal(24,4)  NULL"
                  + ");", true);

                // The column list must match both the array's field order and the #BlockoutDetail
                // columns created above.
                d.bulkCopyFromArray(boArray, "#BlockoutDetail", "OfficeKey,CalendarDate");

                // Parameters are reset again after the create-table command, so only the four proc
                // parameters go to spApiAIGetResourceAvailability.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@StartDate", start);
                d.AddParameter("@EndDate", end);

                writeToLog("ToolGetResourceAvailability: Executing spApiAIGetResourceAvailability");
                // This proc returns a single DataTable, so there is no warnings-table offset here;
                // errors are checked on the result table itself.
                DataTable result = d.ExecuteDataTable("spApiAIGetResourceAvailability");
                // AutoCloseConnection is set back to true only after the proc has read the temp
                // tables.
                d.AutoCloseConnection = true;
                int tableCount = result?.Rows.Count ?? 0;
                writeToLog($"ToolGetResourceAvailability: ExecuteDataTable returned {tableCount} rows");

                // The error check runs before the null and empty check below, on the table
                // returned by the proc.
                if (AItableErrorsExist(result))
                {
                    string msg = getCombinedErrorMessage("Error retrieving resource availability.");
                    writeToLog($"ToolGetResourceAvailability: Error in result table - {msg}");
                    return ToolErrorResult(id, msg);
                }

                if (result == null || result.Rows.Count == 0)
                {
                    writeToLog("ToolGetResourceAvailability: No data found");
                    return ToolErrorResult(id, "No resource availability data found.");
                }

                ASObject pruned = new ASObject();
                // Availability returns just the record list, with no display spec or custom
                // message, unlike the other three tools.
                pruned.Add("availability", McpGetRows(result, getKeyIgnoreList(result)));

                writeToLog($"ToolGetResourceAvailability: Returning {tableCount} availability records");
                // tableCount holds the row count of result, not a number of tables.
                return ToolSuccessResult(id, pruned);
            }
            catch (Exception e)
            {
                writeToLog($"ToolGetResourceAvailability: Exception - {e.GetType().Name}: {e.Message}");
                writeToLog($"ToolGetResourceAvailability: StackTrace - {e.StackTrace}");
                return ToolErrorResult(id, "Internal error: " + e.Message);
            }
        }

        /// <summary>
        /// MCP targeted tool: schedule details.
        /// </summary>
        private string ToolGetScheduleDetails(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetScheduleDetails: Method started");

                // projectNumber is the required lookup key; userID is an optional filter.
                string projectNumber = u.OverrideBlank(args["projectNumber"]);
                string userID        = u.OverrideBlank(args["userID"]);

                writeToLog($"ToolGetScheduleDetails: Parameters - projectNumber='{projectNumber}', userID='{userID}'");

                // projectNumber is required, and a blank value is rejected before any database
                // call; userID may be blank and goes to the proc through u.DBValue.
                if (projectNumber.Length == 0)
                {
                    writeToLog("ToolGetScheduleDetails: projectNumber is required");
                    return ToolErrorResult(id, "projectNumber is required.");
                }

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",   companyKey);
                d.AddParameter("@UserKey",      userKey);
                d.AddParameter("@ProjectNumber", projectNumber);
                d.AddParameter("@UserID",        u.DBValue(userID));

                writeToLog("ToolGetScheduleDetails: Executing spApiAIGetScheduleDetails");
                DataSet ds = d.ExecuteDataset("spApiAIGetScheduleDetails");

                int tableCount = ds?.Tables.Count ?? 0;
                writeToLog($"ToolGetScheduleDetails: ExecuteDataset returned {tableCount} tables");
                // The DataSet layout is [warnings], project, tasks, assignments, where the
                // warnings table appears only when table 0 has an errorType column.
                if (ds == null || tableCount == 0)
                    return ToolErrorResult(id, "No response from database.");

                // Check for errors (table 0)
                DataTable errorTable = ds.Tables[0];
                if (AItableErrorsExist(errorTable))
                {
                    string msg = getCombinedErrorMessage("Schedule details query failed.");
                    return ToolErrorResult(id, msg);
                }

                // Without errorType, table 0 is both the error-check table and the project header.
                bool hasWarnings = errorTable.Columns.Contains("errorType");
                // errorOffset moves every later index by one when warnings come first. For
                // example, 4 tables with warnings gives project 1, tasks 2, assignments 3, and 3
                // tables without gives 0, 1, 2.
                int errorOffset = hasWarnings ? 1 : 0;

                // Must have project schedule header table
                if (tableCount <= errorOffset || ds.Tables[errorOffset].Rows.Count == 0)
                {
                    writeToLog("ToolGetScheduleDetails: Project not found or access denied");
                    return ToolErrorResult(id, "Project not found or access denied.");
                }

                // The tasks and assignments tables are optional. When the proc returns fewer
                // tables, they are null and the project comes back with an empty task list.
                DataTable dtProject     = ds.Tables[errorOffset];
                DataTable dtTasks       = tableCount > errorOffset + 1 ? ds.Tables[errorOffset + 1] : null;
                DataTable dtAssignments = tableCount > errorOffset + 2 ? ds.Tables[errorOffset + 2] : null;

                // Only the first header row becomes the project record; the ignore list also drops
                // 'projectkey'.
                ASObject projectObj = (ASObject)McpGetRows(dtProject, getKeyIgnoreList(dtProject, "projectkey"))[0];

                // Build assignment lists keyed by taskKey
                Hashtable assignmentsByTask = new Hashtable();
                // Assignments are grouped by task first, so each task can be given its list in one
                // pass below.
                if (dtAssignments != null && dtAssignments.Rows.Count > 0)
                {
                    // Records are matched to rows by position: allAssignments[i] is built from
                    // dtAssignments.Rows[i], and the counter i keeps the two in step.
                    ArrayList allAssignments = McpGetRows(dtAssignments, getKeyIgnoreList(dtAssignments, "taskkey", "taskuserkey"));
                    int i = 0;
                    foreach (DataRow ar in dtAssignments.Rows)
                    {
                        // Keys are boxed longs on both sides, so lookups from the task loop match
                        // by value; a row with no task key is filed under 0.
                        long taskKey = u.OverrideBlank(ar["taskKey"], 0L);
                        if (!assignmentsByTask.ContainsKey(taskKey))
                            assignmentsByTask[taskKey] = new ArrayList();
                        ((ArrayList)assignmentsByTask[taskKey]).Add(allAssignments[i]);
                        i++;
                    }
                }

                ArrayList tasksArray = new ArrayList();

                if (dtTasks != null && dtTasks.Rows.Count > 0)
                {
                    ArrayList allTasks = McpGetRows(dtTasks, getKeyIgnoreList(dtTasks, "taskkey"));
                    int i = 0;
                    foreach (DataRow tr in dtTasks.Rows)
                    {
                        long taskKey = u.OverrideBlank(tr["taskKey"], 0L);
                        // allTasks[i] pairs with the current task row in the same way as the
                        // assignment records above.
                        var taskObj = (ASObject)allTasks[i];
                        // Every task gets an assignments key; a task with no assignment rows gets
                        // an empty list, not a missing key.
                        taskObj["assignments"] = assignmentsByTask.ContainsKey(taskKey)
                            ? assignmentsByTask[taskKey]
                            : new ArrayList();
                        tasksArray.Add(taskObj);
                        i++;
                    }
                }

                // The tasks stay a flat list in row order. The display text asks the renderer to
                // rebuild the hierarchy from parentTaskKey.
                projectObj["tasks"] = tasksArray;

                ASObject pruned = new ASObject();
                // Warnings come from table 0 only when that table was identified as a warnings
                // table.
                if (hasWarnings && errorTable.Rows.Count > 0)
                    pruned.Add("warnings", McpGetRows(errorTable));
                pruned.Add("project", projectObj);

                int taskCount       = tasksArray.Count;
                int assignmentCount = dtAssignments?.Rows.Count ?? 0;
                writeToLog($"ToolGetScheduleDetails: Returning project with {taskCount} tasks and {assignmentCount} assignments");

                // The hierarchical display carries only rendering text. Its field names refer to
                // keys in the project and task records, and it covers the empty-task case itself.
                ASObject display = makeHierarchicalDisplay(
                    "Render the project schedule in a structured format. Start with " +
                    "a level-2 heading showing the project number and name. Below " +
                    "that, show project details: client, description, plan start/complete " +
                    "dates. Then render the task list as a hierarchy respecting the " +
                    "parentTaskKey relationships. For each task, show: taskID, " +
                    "taskName, plan dates, actual dates, baseline dates (baseStart/" +
                    "baseComplete) if present, estHours (estimated), actHours (actual), " +
                    "percent complete. Also show dueBy, priority, constraint, and constraintDate when present, omitting any of the four that are blank for that task. If a task has " +
                    "assignments, " +
                    "list them indented under the task showing the user name, " +
                    "allocatedHours (assigned), and actHours (actual). If " +
                    "predecessorsComplete is false, note that predecessors are " +
                    "incomplete. Use the predecessors and successors JSON arrays " +
                    "to show task dependencies when relevant. If no tasks are found, say 'No tasks found for this project.'");

                return ToolSuccessResult(id, pruned, "Schedule details retrieved successfully.", display);
            }
            catch (Exception e)
            {
                writeToLog($"ToolGetScheduleDetails: Exception - {e.GetType().Name}: {e.Message}");
                writeToLog($"ToolGetScheduleDetails: StackTrace - {e.StackTrace}");
                // Failures anywhere in the lookup or in building the records come back as an
                // 'Internal error:' result, with details in the log.
                return ToolErrorResult(id, "Internal error: " + e.Message);
            }
        }

    }
}
