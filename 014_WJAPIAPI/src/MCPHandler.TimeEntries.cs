/*
 * Adds time entries for the current company and user by running the spApiAITimeAddEntry stored
 * procedure once for each entry that passes validation, and gathers per-entry successes and
 * failures into one tool result. The input can be an "entries" or "array" list, a single entry
 * object, or entry fields placed directly on args. Each call reuses the shared data helper d, so
 * its parameters are cleared and rebuilt for every entry. The result is an error only when every
 * entry failed; a mix of successes and failures still returns success with both lists.
 */
namespace WJAPI.API
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data;
    using com.TheSilentGroup.Fluorine;
    using GALTEVIO.Framework;

    public partial class MCPHandler : APIBase
    {
        private string ToolAddTimeEntry(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolAddTimeEntry: Method started");

                // "entries" takes precedence over "array", and an empty list counts as missing, so
                // args can still be read as a bare entry below.
                object rawEntries = ((Hashtable)args)["entries"] ?? ((Hashtable)args)["array"];
                if (rawEntries is IList rawList && rawList.Count == 0)
                    rawEntries = null;

                // A request such as {projectNumber:"P1", hours:"2"} with no list becomes a
                // one-entry batch made from args itself.
                if (rawEntries == null && ((Hashtable)args)["projectNumber"] != null)
                {
                    writeToLog("ToolAddTimeEntry: no usable `entries`; treating args as a single bare entry");
                    rawEntries = args;
                }

                if (rawEntries == null)
                {
                    writeToLog("ToolAddTimeEntry: entries is required");
                    return ToolErrorResult(id, "entries is required (array, object, or top-level entry fields).");
                }

                var added = new ArrayList();
                var errors = new ArrayList();

                IEnumerable entryList;
                // A single object is checked before the general enumerable case, so it is wrapped
                // as one entry instead of being enumerated member by member.
                if (rawEntries is ASObject singleEntry)
                {
                    var wrapped = new ArrayList();
                    wrapped.Add(singleEntry);
                    entryList = wrapped;
                }
                else if (rawEntries is IEnumerable enumerable && !(rawEntries is string))
                {
                    // Strings are excluded above because they enumerate as characters. Any other
                    // non-enumerable value falls through to the error below.
                    entryList = enumerable;
                }
                else
                {
                    writeToLog("ToolAddTimeEntry: entries must be an array or object");
                    return ToolErrorResult(id, "entries must be an array of time-entry objects or a single time-entry object.");
                }

                int entryIndex = 0;
                int totalEntries = 0;
                // The total is counted in a separate pass only so the log can show "entry n of
                // total". The list is then enumerated a second time for the real work.
                foreach (var unused in entryList) totalEntries++;

                writeToLog($"ToolAddTimeEntry: Processing {totalEntries} time entries");

                // Entries are dynamic so the string indexer works on whatever element type the
                // list holds. An element that cannot be indexed throws, and the outer catch then
                // aborts the whole batch.
                foreach (dynamic oneEntry in entryList)
                {
                    entryIndex++;
                    string projectNumber = u.OverrideBlank(oneEntry["projectNumber"]);
                    string hoursStr = u.OverrideBlank(oneEntry["hours"]);
                    string workDateRaw = u.OverrideBlank(oneEntry["workDate"]);
                    string taskID = u.OverrideBlank(oneEntry["taskId"]);
                    string serviceName = u.OverrideBlank(oneEntry["serviceName"]);
                    string comments = u.OverrideBlank(oneEntry["comments"]);
                    string startTime = u.OverrideBlank(oneEntry["startTime"]);
                    string endTime = u.OverrideBlank(oneEntry["endTime"]);

                    writeToLog($"ToolAddTimeEntry: Entry {entryIndex}/{totalEntries} - projectNumber='{projectNumber}', hours='{hoursStr}', workDate='{workDateRaw}'");

                    // Validate required fields
                    if (projectNumber.Length == 0 || hoursStr.Length == 0)
                    {
                        writeToLog($"ToolAddTimeEntry: Entry {entryIndex} - projectNumber and hours are required");
                        var err = new ASObject();
                        err.Add("projectNumber", projectNumber);
                        err.Add("error", "projectNumber and hours are required.");
                        errors.Add(err);
                        continue;
                    }

                    // Parse hours
                    decimal hours;
                    // "1.5" parses to 1.5 and is accepted. "0", "-2" and "abc" are each rejected,
                    // and that entry is recorded as a failure.
                    if (!decimal.TryParse(hoursStr, out hours) || hours <= 0)
                    {
                        writeToLog($"ToolAddTimeEntry: Entry {entryIndex} - hours must be a positive number");
                        var err = new ASObject();
                        err.Add("projectNumber", projectNumber);
                        err.Add("error", "hours must be a positive number.");
                        errors.Add(err);
                        continue;
                    }

                    // Call the stored procedure
                    d.RemoveParameters(false);
                    // Required values are passed as read, while every optional field goes through
                    // u.DBValue. companyKey and userKey come from the enclosing handler, not from
                    // the entry.
                    d.AddParameter("@CompanyKey", companyKey, 0, 0);
                    d.AddParameter("@UserKey", userKey, 0, 0);
                    d.AddParameter("@ProjectNumber", projectNumber, 0, 0);
                    d.AddParameterDec("@Hours", hours);
                    d.AddParameter("@WorkDate", u.DBValue(workDateRaw), 0, 0);
                    d.AddParameter("@TaskID", u.DBValue(taskID), 0, 0);
                    d.AddParameter("@ServiceName", u.DBValue(serviceName), 0, 0);
                    d.AddParameter("@Comments", u.DBValue(comments), 0, 0);
                    d.AddParameter("@StartTime", u.DBValue(startTime), 0, 0);
                    d.AddParameter("@EndTime", u.DBValue(endTime), 0, 0);

                    writeToLog($"ToolAddTimeEntry: Entry {entryIndex} - Executing spApiAITimeAddEntry");
                    DataSet ds = d.ExecuteDataset("spApiAITimeAddEntry");

                    // A missing result fails only this entry. The loop continues with the next
                    // one.
                    if (ds == null || ds.Tables.Count == 0)
                    {
                        writeToLog($"ToolAddTimeEntry: Entry {entryIndex} - ExecuteDataset returned null/empty");
                        var err = new ASObject();
                        err.Add("projectNumber", projectNumber);
                        err.Add("error", "Failed to add time entry.");
                        errors.Add(err);
                        continue;
                    }

                    // Identify result tables: errorType table and data table (has timeKey)
                    DataTable errorTable = null;
                    DataTable dataTable = null;

                    // The first table with an errorType column becomes the error table, and the
                    // first other table with timeKey becomes the data table. Because of the
                    // else-if, a table with both columns is treated only as the error table.
                    foreach (DataTable table in ds.Tables)
                    {
                        if (table.Columns.Contains("errorType") && errorTable == null)
                            errorTable = table;
                        else if (table.Columns.Contains("timeKey") && dataTable == null)
                            dataTable = table;
                    }

                    // An error table alone does not fail the entry; it fails only when
                    // AItableErrorsExist reports errors. The message comes from
                    // getCombinedErrorMessage, which is given the default text.
                    if (errorTable != null && AItableErrorsExist(errorTable))
                    {
                        string errorMessage = getCombinedErrorMessage("Failed to add time entry.");
                        writeToLog($"ToolAddTimeEntry: Entry {entryIndex} - Error: {errorMessage}");
                        var err = new ASObject();
                        err.Add("projectNumber", projectNumber);
                        err.Add("error", errorMessage);
                        errors.Add(err);
                        continue;
                    }

                    // Even with no reported errors, an entry with no data row is counted as a
                    // failure.
                    if (dataTable == null || dataTable.Rows.Count == 0)
                    {
                        writeToLog($"ToolAddTimeEntry: Entry {entryIndex} - No data row returned");
                        var err = new ASObject();
                        err.Add("projectNumber", projectNumber);
                        err.Add("error", "Failed to add time entry.");
                        errors.Add(err);
                        continue;
                    }

                    // Success
                    DataRow row = dataTable.Rows[0];
                    // Only the first data row is read, and its keys are echoed back.
                    writeToLog($"ToolAddTimeEntry: Entry {entryIndex} - Success: timeKey='{row["timeKey"]}', workDate='{row["workDate"]}'");
                    var entry = new ASObject();
                    entry.Add("projectNumber", projectNumber);
                    entry.Add("timeKey", u.OverrideBlank(row["timeKey"]));
                    entry.Add("workDate", u.OverrideBlank(row["workDate"]));
                    entry.Add("taskID", u.OverrideBlank(row["taskID"]));
                    entry.Add("serviceName", u.OverrideBlank(row["serviceName"]));
                    // hours is the parsed input value, not a value read from the returned row.
                    entry.Add("hours", hours);

                    // Rows in an error table that did not fail the entry are reported on the
                    // success as a warning, taken from the first row's errorMessage.
                    if (errorTable != null && errorTable.Rows.Count > 0)
                        entry.Add("warning", u.OverrideBlank(errorTable.Rows[0]["errorMessage"]));

                    added.Add(entry);
                }

                // The "added" and "errors" keys appear only when their lists are non-empty.
                var result = new ASObject();
                if (added.Count > 0)
                    result.Add("added", added);
                if (errors.Count > 0)
                    result.Add("errors", errors);

                // With 3 added and 0 errors this gives "3 time entries added successfully."; with
                // 2 added and 1 failed it gives "2 added, 1 failed."
                string message = errors.Count == 0
                    ? string.Format("{0} time {1} added successfully.", added.Count, added.Count == 1 ? "entry" : "entries")
                    : string.Format("{0} added, {1} failed.", added.Count, errors.Count);
                result.Add("message", message);

                writeToLog($"ToolAddTimeEntry: Completed - {added.Count} added, {errors.Count} errors");

                // A batch counts as failed only when nothing was added. An enumerable that yields
                // no entries has no errors, so it returns success with "0 time entries added
                // successfully."
                bool batchFailed = added.Count == 0 && errors.Count > 0;
                if (batchFailed)
                {
                    string errorMsg;
                    if (errors.Count == 1)
                    {
                        // With a single failure, its own message is returned unchanged, or the
                        // default text if that message is blank.
                        errorMsg = u.OverrideBlank(((ASObject)errors[0])["error"]);
                        if (errorMsg.Length == 0) errorMsg = "Failed to add time entry.";
                    }
                    else
                    {
                        var parts = new ArrayList();
                        foreach (ASObject err in errors)
                        {
                            string pn = u.OverrideBlank(err["projectNumber"]);
                            string em = u.OverrideBlank(err["error"]);
                            // Failures for P1 and P2 produce "All time entries failed:" followed
                            // by lines such as "- P1: hours must be a positive number." An entry
                            // with a blank project number gets no prefix.
                            parts.Add((pn.Length > 0 ? pn + ": " : "") + em);
                        }
                        // parts holds only strings, so converting it to a string array succeeds.
                        errorMsg = "All time entries failed:\n- " + string.Join("\n- ", (string[])parts.ToArray(typeof(string)));
                    }
                    return ToolErrorResult(id, errorMsg);
                }

                return ToolSuccessResult(id, result);
            }
            catch (Exception ex)
            {
                // An exception anywhere in the loop discards the collected lists. Entries already
                // inserted by earlier calls are not listed in the returned error.
                writeToLog("ToolAddTimeEntry: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolAddTimeEntry: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }
    }
}
