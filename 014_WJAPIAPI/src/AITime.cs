/*
 * Exposes time tracking over an API: GET lists a user's time entries between two dates, and POST
 * adds entries, starts a timer or submits a day's timesheet, routed by the last path segment.
 * Every action follows the same pattern: read and check inputs from the query string or the posted
 * `parms["array"]`, rebuild the parameters on `d`, call one stored procedure and turn its rows
 * into `ASObject` results. Each result is reported through `appendSuccess` or `appendError`. All
 * actions are scoped by the inherited `companyKey` and `userKey`. PUT and DELETE are rejected.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    /// <summary>
    /// Endpoint class whose handlers read the request through inherited state (`request`, `parms`,
    /// `companyKey`, `userKey`) and write output via `data` and the append methods.
    /// </summary>
    public class AITime : APIBase
    {
        /// <summary>
        /// Keeps the request path, which `postHandler` later splits to pick the POST action.
        /// </summary>
        public AITime(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// Returns entries under `timeEntries` for the given date range; the dates are passed to
        /// the procedure as raw strings, not parsed here.
        /// </summary>
        public override void getHandler()
        {
            try
            {
                writeToLog("getHandler: Method started");
                writeToLog(string.Format("getHandler: Full QueryString = {0}", request.QueryString));

                string startDate = u.OverrideBlank(request.QueryString["startDate"]);
                string endDate = u.OverrideBlank(request.QueryString["endDate"]);

                writeToLog("getHandler: Parameters - startDate='" + startDate + "', endDate='" + endDate + "'");

                // Both bounds are required; a missing or blank value ends the request with a 400
                // before any database work or history logging.
                if (startDate.Length == 0 || endDate.Length == 0)
                {
                    writeToLog("getHandler: Missing required date parameters, returning BAD_REQUEST");
                    appendError("startDate and endDate are required.", "", 400);
                    return;
                }

                writeToLog(string.Format("getHandler: Building parameters for CompanyKey={0}, UserKey={1}", companyKey, userKey));

                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                d.AddParameter("@StartDate", startDate, 0, 0);
                d.AddParameter("@EndDate", endDate, 0, 0);

                // The call is recorded in app history before the query runs, so a failed query is
                // still logged.
                ag.logAppHistory(
                    companyKey, userKey,
                    "AITime", "getaitime",
                    0, "getaitime", "startdate: " + startDate + ", enddate: " + endDate,
                    "", false, ""
                );

                writeToLog("getHandler: Executing spApiAITimeGetEntries");
                DataTable dt = d.ExecuteDataTable("spApiAITimeGetEntries");
                int rowCount = dt != null ? dt.Rows.Count : 0;
                writeToLog(string.Format("getHandler: ExecuteDataTable returned {0} rows", rowCount));

                // A null or empty table yields an empty list, so a successful call always includes
                // the `timeEntries` key.
                data.Add("timeEntries",
                    (dt != null && dt.Rows.Count > 0)
                        ? getArrayListFromDataTable(dt, null, null)
                        : new ArrayList()
                );

                writeToLog("getHandler: Method completed successfully");
            }
            catch (Exception ex)
            {
                writeToLog("getHandler: Exception caught - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("getHandler: StackTrace - " + ex.StackTrace);
                // Any failure, including in the history log or the query, is reported as a 500
                // carrying the exception message.
                appendError("Unknown error: " + ex.Message, "", 500);
            }
        }

        /// <summary>
        /// Picks the POST action from the fifth element of the slash-split path. For example,
        /// "/api/v1/aitime/timer/" trims to "/api/v1/aitime/timer", splits into "", "api", "v1",
        /// "aitime", "timer", and index 4 gives "timer". Matching is case-insensitive because of
        /// `ToLower`.
        /// </summary>
        public override void postHandler()
        {
            string[] pathArray = path.TrimEnd('/').Split('/');
            string lastPath = (pathArray.Length >= 5) ? pathArray[4].ToLower() : "";

            switch (lastPath)
            {
                case "submit":
                    submitTimesheet();
                    break;
                case "timer":
                    addTimer();
                    break;
                // Paths with fewer than five elements, or any other final segment, fall through to
                // adding time entries.
                default:
                    addTimeEntry();
                    break;
            }
        }

        /// <summary>
        /// Processes each posted entry on its own: every entry adds exactly one success or error
        /// result, and a failed entry is skipped with `continue`, so one batch can partly succeed.
        /// An exception thrown mid-loop ends the loop and adds one 500 error; results already
        /// appended for earlier entries remain.
        /// </summary>
        private void addTimeEntry()
        {
            try
            {
                writeToLog("addTimeEntry: Method started");

                // An empty array is rejected as a whole with a single 400 instead of per-entry
                // results.
                if (((dynamic)parms["array"]).Length == 0)
                {
                    writeToLog("addTimeEntry: No time entries provided, returning BAD_REQUEST");
                    appendError("No time entries provided.", "", 400);
                    return;
                }

                int arrayCount = ((dynamic)parms["array"]).Length;
                writeToLog(string.Format("addTimeEntry: Processing {0} time entries", arrayCount));

                int successCount = 0;
                int failCount = 0;

                foreach (ASObject asTime in (IEnumerable)parms["array"])
                {
                    ASObject result = new ASObject();

                    string projectNumber = u.OverrideBlank(asTime["projectNumber"]);
                    string hoursStr      = u.OverrideBlank(asTime["hours"]);
                    string workDateStr   = u.OverrideBlank(asTime["workDate"]);
                    string taskId        = u.OverrideBlank(asTime["taskId"]);
                    string serviceName   = u.OverrideBlank(asTime["serviceName"]);
                    string comments      = u.OverrideBlank(asTime["comments"]);
                    string startTime     = u.OverrideBlank(asTime["startTime"]);
                    string endTime       = u.OverrideBlank(asTime["endTime"]);

                    writeToLog("addTimeEntry: Entry - projectNumber='" + projectNumber + "', hours='" + hoursStr + "', workDate='" + workDateStr + "', taskId='" + taskId + "'");

                    // Project number and hours are the only required fields; everything else is
                    // optional.
                    if (projectNumber.Length == 0 || hoursStr.Length == 0)
                    {
                        writeToLog("addTimeEntry: Missing projectNumber or hours");
                        result.Add("error", "projectNumber and hours are required.");
                        appendError(result);
                        failCount++;
                        continue;
                    }

                    decimal hours;
                    // Hours must parse as a decimal and be greater than zero. For example, "1.5"
                    // passes, while "0", "-2" and "abc" are rejected. `decimal.TryParse` follows
                    // the current culture's number format.
                    if (!decimal.TryParse(hoursStr, out hours) || hours <= 0)
                    {
                        writeToLog("addTimeEntry: Invalid hours value: '" + hoursStr + "'");
                        result.Add("error", "hours must be a positive number.");
                        appendError(result);
                        failCount++;
                        continue;
                    }

                    // The parameter list is rebuilt for each entry. This matters because the
                    // optional parameters below are added only when present, so one entry's values
                    // must not reach the next.
                    d.RemoveParameters();
                    d.AddParameter("@CompanyKey", companyKey, 0, 0);
                    d.AddParameter("@UserKey", userKey, 0, 0);
                    d.AddParameter("@ProjectNumber", projectNumber, 0, 0);
                    d.AddParameterDec("@Hours", hours);

                    // Optional fields are sent only when non-empty; blank ones are not added as
                    // parameters at all.
                    if (workDateStr.Length > 0)  d.AddParameter("@WorkDate",    workDateStr, 0, 0);
                    if (taskId.Length > 0)       d.AddParameter("@TaskID",      taskId, 0, 0);
                    if (serviceName.Length > 0)  d.AddParameter("@ServiceName", serviceName, 0, 0);
                    if (comments.Length > 0)     d.AddParameter("@Comments",    comments, 0, 0);
                    if (startTime.Length > 0)    d.AddParameter("@StartTime",   startTime, 0, 0);
                    if (endTime.Length > 0)      d.AddParameter("@EndTime",     endTime, 0, 0);

                    writeToLog("addTimeEntry: Executing spApiAITimeAddEntry for project '" + projectNumber + "'");
                    DataSet ds = d.ExecuteDataset("spApiAITimeAddEntry");

                    // The procedure returns a status table first and the created record second; a
                    // result with no tables at all counts as a failure.
                    if (ds == null || ds.Tables.Count == 0)
                    {
                        writeToLog("addTimeEntry: ExecuteDataset returned null/empty");
                        result.Add("error", "Failed to add time entry.");
                        appendError(result);
                        failCount++;
                        continue;
                    }

                    DataTable stepDt = ds.Tables[0];

                    // When the status table reports errors, the first row's `errorMessage` is
                    // returned as the error text, with a generic fallback if that table has no
                    // rows.
                    if (AItableErrorsExist(stepDt))
                    {
                        string stepMsg = (stepDt.Rows.Count > 0)
                            ? u.OverrideBlank(stepDt.Rows[0]["errorMessage"])
                            : "Failed to add time entry.";
                        writeToLog("addTimeEntry: Error - " + stepMsg);
                        result.Add("error", stepMsg);
                        appendError(result);
                        failCount++;
                        continue;
                    }

                    // A clean status table still needs a second table with at least one row;
                    // without it the entry counts as failed.
                    if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0)
                    {
                        writeToLog("addTimeEntry: No data row returned");
                        result.Add("error", "Failed to add time entry.");
                        appendError(result);
                        failCount++;
                        continue;
                    }

                    DataRow row = ds.Tables[1].Rows[0];
                    writeToLog(string.Format("addTimeEntry: Result - timeKey='{0}', workDate='{1}'", row["timeKey"], row["workDate"]));

                    result.Add("timeKey",    u.OverrideBlank(row["timeKey"]));
                    result.Add("workDate",   u.OverrideBlank(row["workDate"]));
                    result.Add("projectKey", u.OverrideBlank(row["projectKey"]));
                    result.Add("taskKey",    u.OverrideBlank(row["taskKey"]));
                    result.Add("serviceKey", u.OverrideBlank(row["serviceKey"]));
                    // Echoes the parsed decimal value rather than the string the client sent.
                    result.Add("hours",      hours);

                    // Rows in a status table that passed the error check are passed back as a
                    // non-fatal `warning` next to the success data.
                    if (stepDt.Rows.Count > 0)
                        result.Add("warning", u.OverrideBlank(stepDt.Rows[0]["errorMessage"]));

                    appendSuccess(result);
                    successCount++;
                }

                writeToLog(string.Format("addTimeEntry: Method completed - {0} succeeded, {1} failed", successCount, failCount));
            }
            catch (Exception ex)
            {
                writeToLog("addTimeEntry: Exception caught - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("addTimeEntry: StackTrace - " + ex.StackTrace);
                appendError("Unknown error: " + ex.Message, "", 500);
            }
        }

        /// <summary>
        /// Starts a timer from the first posted element only; every field is optional, and an empty
        /// array still calls the procedure with just the company and user keys.
        /// </summary>
        private void addTimer()
        {
            try
            {
                writeToLog("addTimer: Method started");

                string projectNumber = "";
                string taskId        = "";
                string serviceName   = "";

                if (((dynamic)parms["array"]).Length > 0)
                {
                    ASObject asObj = (ASObject)((dynamic)parms["array"])[0];
                    projectNumber = u.OverrideBlank(asObj["projectNumber"]);
                    taskId        = u.OverrideBlank(asObj["taskId"]);
                    serviceName   = u.OverrideBlank(asObj["serviceName"]);
                }

                writeToLog("addTimer: Parameters - projectNumber='" + projectNumber + "', taskId='" + taskId + "', serviceName='" + serviceName + "'");
                writeToLog(string.Format("addTimer: Building parameters for CompanyKey={0}, UserKey={1}", companyKey, userKey));

                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);

                // Each optional identifier is added only when non-empty, as in `addTimeEntry`.
                if (projectNumber.Length > 0) d.AddParameter("@ProjectNumber", projectNumber, 0, 0);
                if (taskId.Length > 0)        d.AddParameter("@TaskID",        taskId, 0, 0);
                if (serviceName.Length > 0)   d.AddParameter("@ServiceName",   serviceName, 0, 0);

                writeToLog("addTimer: Executing spApiAITimerInsert");
                DataRow row = d.ExecuteDataRow("spApiAITimerInsert");
                ASObject result = new ASObject();

                if (row != null)
                {
                    // The key read from the `TimerKey` column is returned encrypted via `Encrypt`,
                    // not as the raw number.
                    long timerKey = u.OverrideBlank(row["TimerKey"], 0L);
                    writeToLog(string.Format("addTimer: Timer started successfully - timerKey={0}", timerKey));
                    result.Add("timerKey",      Encrypt(timerKey.ToString()));
                    result.Add("projectNumber", projectNumber);
                    result.Add("message",       "Timer started.");
                    appendSuccess(result);
                }
                else
                {
                    writeToLog("addTimer: ExecuteDataRow returned null, timer failed to start");
                    result.Add("error", "Failed to start timer.");
                    appendError(result);
                }

                writeToLog("addTimer: Method completed");
            }
            catch (Exception ex)
            {
                writeToLog("addTimer: Exception caught - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("addTimer: StackTrace - " + ex.StackTrace);
                // This handler reports exceptions as a 400 with the bare message, unlike the other
                // handlers, which use 500 and an "Unknown error" prefix.
                appendError(ex.Message, "", 400);
            }
        }

        /// <summary>
        /// Submits the timesheet for one work date, read from the first posted element.
        /// </summary>
        private void submitTimesheet()
        {
            try
            {
                writeToLog("submitTimesheet: Method started");

                // An empty array and a blank `workDate` give the same 400 message, so clients
                // cannot tell the two cases apart.
                if (((dynamic)parms["array"]).Length == 0)
                {
                    writeToLog("submitTimesheet: No data provided, returning BAD_REQUEST");
                    appendError("workDate is required.", "", 400);
                    return;
                }

                ASObject asObj = (ASObject)((dynamic)parms["array"])[0];
                string workDate = u.OverrideBlank(asObj["workDate"]);

                writeToLog("submitTimesheet: workDate = '" + workDate + "'");

                if (workDate.Length == 0)
                {
                    writeToLog("submitTimesheet: workDate is empty, returning BAD_REQUEST");
                    appendError("workDate is required.", "", 400);
                    return;
                }

                writeToLog(string.Format("submitTimesheet: Building parameters for CompanyKey={0}, UserKey={1}", companyKey, userKey));

                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                d.AddParameter("@WorkDate", workDate, 0, 0);

                writeToLog("submitTimesheet: Executing spApiAITimeSubmitTimesheet");
                DataRow row = d.ExecuteDataRow("spApiAITimeSubmitTimesheet");
                ASObject result = new ASObject();

                if (row != null)
                {
                    // `submitted` falls back to false when the column cannot be converted.
                    // Together with `message`, it decides the outcome below.
                    bool submitted = (bool)u.convertBoolean(row["submitted"], false);
                    string msg      = u.OverrideBlank(row["message"]);

                    writeToLog(string.Format("submitTimesheet: Result - submitted={0}, message='{1}'", submitted, msg));

                    result.Add("submitted", submitted);
                    result.Add("message",   msg);

                    // A row with `submitted` false is sent through `appendError` with the same
                    // shape as a success, so the procedure's message reaches the client either
                    // way.
                    if (submitted) appendSuccess(result);
                    else           appendError(result);
                }
                else
                {
                    // No row at all is treated as a failure with a generic message and no
                    // `submitted` field.
                    writeToLog("submitTimesheet: ExecuteDataRow returned null");
                    result.Add("error", "Failed to submit timesheet.");
                    appendError(result);
                }

                writeToLog("submitTimesheet: Method completed");
            }
            catch (Exception ex)
            {
                writeToLog("submitTimesheet: Exception caught - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("submitTimesheet: StackTrace - " + ex.StackTrace);
                appendError("Unknown error: " + ex.Message, "", 500);
            }
        }

        /// <summary>
        /// PUT is not supported on this endpoint.
        /// </summary>
        public override void putHandler()
        {
            responseInvalid();
        }

        /// <summary>
        /// DELETE is not supported either; both handlers defer to `responseInvalid`.
        /// </summary>
        public override void deleteHandler()
        {
            responseInvalid();
        }
    }
}
