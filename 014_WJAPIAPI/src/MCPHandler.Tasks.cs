/*
 * Handles three MCP tools on the partial MCPHandler class that create tasks, activities and
 * to-dos: each reads named arguments from an ASObject, checks the required ones and passes them as
 * parameters to one stored procedure. Each handler runs in the same order: read and check
 * arguments, build the parameter set, execute, test the first result table for errors, then shape
 * result rows into an ASObject returned through ToolSuccessResult. Validation failures and empty
 * results return ToolErrorResult, and exceptions are logged with their stack trace and reported as
 * an internal error. Task creation also removes circular predecessors, queues a schedule
 * recalculation and sends assignment notifications; activity creation sends an email notification
 * and records either a diary or an activity update.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Framework.BusinessObjects;
using WJAPI.API;

namespace WJAPI.API {
    public partial class MCPHandler : APIBase {

        // =============================================================
        //  TOOL: Add_Task
        // =============================================================

        private string ToolAddTask(object id, ASObject args) {
            // Creates a task in the project named by projectNumber through spApiAIAddTask and
            // returns the task row plus any assignments and warnings; every early exit returns
            // ToolErrorResult with the caller's id and writes nothing to the database.
            try {
                writeToLog("ToolAddTask: Method started");

                // Arguments are read by key from args cast to Hashtable; the string results are
                // later tested with Length, so an absent argument has to come back as an empty
                // string for the required-field checks below to work.
                string projectNumber    = u.OverrideBlank(((Hashtable)args)["projectNumber"]);
                string taskName         = u.OverrideBlank(((Hashtable)args)["taskName"]);
                string taskID           = u.OverrideBlank(((Hashtable)args)["taskID"]);
                string description      = u.OverrideBlank(((Hashtable)args)["description"]);
                string parentTaskID     = u.OverrideBlank(((Hashtable)args)["parentTaskID"]);
                string insertBelowTaskID= u.OverrideBlank(((Hashtable)args)["insertBelowTaskID"]);
                long   planDuration     = u.OverrideBlank(((Hashtable)args)["planDuration"], (long)0, "");
                // -1 marks "not supplied", so an explicit 0 can still be sent. Example: no
                // estHours gives -1, the log shows 0 through estHoursVal, and @EstHours is sent as
                // DBNull; estHours 2.5 is logged and sent as 2.5.
                double estHours         = u.OverrideBlank(((Hashtable)args)["estHours"], -1d, "", 2);
                double estHoursVal      = (estHours >= 0) ? estHours : 0d;

                // assignedTo accepts a JSON array of {user, service?, hours?} objects,
                // or a single object — normalise to an array and serialize to JSON.
                object rawAssignedTo = ((Hashtable)args)["assignedTo"];
                // assignedTo is normalised to an array and serialised to JSON; on failure the
                // error text gets the expected entry shape appended, so a malformed assignedTo is
                // reported before the projectNumber and task identifier checks run.
                string assignedTo = mcpJsonArrayArg(mcpNormalizeAssignedTo(rawAssignedTo),
                    "assignedTo", out string assignedToErrMsg);
                if (assignedToErrMsg != null) return ToolErrorResult(id, assignedToErrMsg + " Each entry: {\"user\": \"Jane Smith\", \"service\": \"Design\", \"hours\": 4}.");

                string predecessorTaskIDs = u.OverrideBlank(((Hashtable)args)["predecessorTaskIDs"]);
                string comments           = u.OverrideBlank(((Hashtable)args)["comments"]);
                // -1 is the "not supplied" marker here; the parameter is only added when the value
                // is zero or greater.
                long   trackBudget        = u.OverrideBlank(((Hashtable)args)["trackBudget"], (long)-1, "");

                writeToLog($"ToolAddTask: Parameters - projectNumber='{projectNumber}', taskName='{taskName}', taskID='{taskID}', estHours={estHoursVal}, assignedTo='{assignedTo}', trackBudget={trackBudget}");

                if (projectNumber.Length == 0) {
                    writeToLog("ToolAddTask: projectNumber is required");
                    return ToolErrorResult(id, "projectNumber is required.");
                }
                // Either identifier is enough; both are passed on, and the stored procedure
                // decides how they are used.
                if (taskID.Length == 0 && taskName.Length == 0) {
                    writeToLog("ToolAddTask: taskID or taskName is required");
                    return ToolErrorResult(id, "Either taskID or taskName is required.");
                }

                // Collect raw comment objects from trafficComments (single object or array).
                // Each entry: { "user": "Full Name", "comments": "Comment text" }
                object rawComments = ((Hashtable)args)["trafficComments"];
                System.Collections.ArrayList commentList = new System.Collections.ArrayList();
                // The string check is needed because a string is itself enumerable and would
                // otherwise be walked one character at a time; a string value is skipped without
                // any error.
                if (rawComments != null && !(rawComments is string)) {
                    // A single object is tested first because ASObject is used as a Hashtable
                    // here, which is enumerable too, so the IEnumerable branch would split one
                    // comment into its key/value entries.
                    if (rawComments is ASObject) commentList.Add(rawComments);
                    else if (rawComments is System.Collections.IEnumerable en) {
                        foreach (object c in en) commentList.Add(c);
                    }
                }
                // Pass through verbatim.
                var comments_out = new List<ASObject>();
                // Every entry must have a user; the message uses a 1-based index, so a missing
                // user in the second entry gives "trafficComments[2].user is required." and
                // nothing is saved. Entries are read through dynamic, so an entry without a string
                // indexer throws at run time and reaches the outer catch.
                for (int i = 0; i < commentList.Count; i++) {
                    object entry = commentList[i];
                    int idx1 = i + 1;
                    string userVal = u.OverrideBlank(((dynamic)entry)["user"]);
                    if (userVal.Length == 0) return ToolErrorResult(id, $"trafficComments[{idx1}].user is required.");
                    var co = new ASObject();
                    co.Add("user", userVal);
                    co.Add("comments", u.OverrideBlank(((dynamic)entry)["comments"]));
                    comments_out.Add(co);
                }
                // Null rather than an empty JSON array when there are no entries.
                string trafficCommentsJson = comments_out.Count > 0 ? jsonSer.SerializeArray(comments_out.ToArray()) : null;
                string planStart          = u.OverrideBlank(((Hashtable)args)["planStart"]);
                string planComplete       = u.OverrideBlank(((Hashtable)args)["planComplete"]);

                DateTime? planStartDate   = parseDate(planStart);
                DateTime? planCompleteDate= parseDate(planComplete);

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",            companyKey);
                d.AddParameter("@UserKey",               userKey);
                d.AddParameter("@ProjectNumber",         u.DBValue(projectNumber));
                d.AddParameter("@TaskID",                u.DBValue(taskID));
                d.AddParameter("@TaskName",              u.DBValue(taskName));
                d.AddParameter("@Description",           u.DBValue(description));
                d.AddParameter("@ParentTaskID",          u.DBValue(parentTaskID));
                d.AddParameter("@InsertBelowTaskID",     u.DBValue(insertBelowTaskID));
                d.AddParameter("@PlanStart",             u.DBDateValue(planStartDate));
                d.AddParameter("@PlanComplete",          u.DBDateValue(planCompleteDate));
                d.AddParameter("@PlanDuration",          u.DBValue(planDuration, (long)0));
                // A negative estHours (the "not supplied" marker) goes out as DBNull; zero and
                // above go out as the value.
                d.AddParameter("@EstHours",              estHours >= 0 ? (object)estHours : DBNull.Value);
                d.AddParameter("@AssignedTo",            u.DBValue(assignedTo));
                d.AddParameter("@PredecessorTaskIDs",    u.DBValue(predecessorTaskIDs));
                d.AddParameter("@Comments",              u.DBValue(comments));
                // When trackBudget was not supplied, @TrackBudget is left out of the parameter set
                // entirely rather than sent as null.
                if (trackBudget >= 0)
                    d.AddParameter("@TrackBudget",       (byte)trackBudget);
                d.AddParameter("@TrafficCommentsJson",   u.DBValue(trafficCommentsJson));

                writeToLog("ToolAddTask: Executing spApiAIAddTask");
                // The result sets are read by position: table 0 holds the task row and any error
                // rows, table 1 warnings, table 2 assignments and table 3 the users to notify.
                DataSet ds = d.ExecuteDataset("spApiAIAddTask");
                writeToLog($"ToolAddTask: ExecuteDataset returned {ds?.Tables.Count ?? 0} tables");

                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolAddTask: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable resultTable = ds.Tables[0];
                // The error check comes before the row count check, so error rows in table 0 are
                // reported instead of being read as the task.
                if (AItableErrorsExist(resultTable)) {
                    string err = getCombinedErrorMessage("Task operation failed.");
                    writeToLog("ToolAddTask: Error in result table - " + err);
                    return ToolErrorResult(id, err);
                }
                if (resultTable.Rows.Count == 0) {
                    writeToLog("ToolAddTask: Task operation failed - no result returned");
                    return ToolErrorResult(id, "Task operation failed — no result returned.");
                }

                DataRow row    = resultTable.Rows[0];
                // Both keys default to 0 when missing, and a 0 in either one skips the circular
                // predecessor step below.
                long projectKey= u.OverrideBlank(row["projectKey"], (long)0, "");
                long taskKey   = u.OverrideBlank(row["taskKey"], (long)0, "");

                ASObject taskObj  = (ASObject)McpGetRows(resultTable, getKeyIgnoreList(resultTable))[0];
                // Warnings stay in an ArrayList because circular predecessor warnings are appended
                // to it further down.
                System.Collections.ArrayList warnings = ds.Tables.Count > 1 && ds.Tables[1].Rows.Count > 0
                    ? McpGetRows(ds.Tables[1], getKeyIgnoreList(ds.Tables[1]))
                    : new System.Collections.ArrayList();
                System.Collections.ArrayList assignments = ds.Tables.Count > 2 && ds.Tables[2].Rows.Count > 0
                    ? McpGetRows(ds.Tables[2], getKeyIgnoreList(ds.Tables[2]))
                    : new System.Collections.ArrayList();

                // Validate and remove circular predecessors
                const int PREDECESSOR_TABLE_IDX = 3;
                // Runs only when predecessors were supplied and both keys came back. It reads the
                // predecessor links now stored for the task, loads the project's schedule views
                // once, and tests each link in turn.
                if (predecessorTaskIDs.Length > 0 && taskKey > 0 && projectKey > 0) {
                    d.RemoveParameters(false);
                    d.AddParameter("@TaskKey", taskKey);
                    DataTable predecessorsToCheck = d.ExecuteDataTable("sptTaskPredecessorGetList");
                    if (predecessorsToCheck != null && predecessorsToCheck.Rows.Count > 0) {
                        ScheduleMgr scheduleMgr = new ScheduleMgr();
                        scheduleMgr.LoadViews(projectKey);
                        foreach (DataRow predRow in predecessorsToCheck.Rows) {
                            if (scheduleMgr.CheckCircularPredecessor(projectKey, taskKey, u.OverrideNull(predRow["PredecessorKey"], (long)0), true)) {
                                // A flagged link is deleted on its own by its TaskPredecessorKey;
                                // the parameter set is rebuilt for each delete, and the loop
                                // continues over the rows already read.
                                d.RemoveParameters(false);
                                d.AddParameter("@TaskPredecessorKey", u.OverrideNull(predRow["TaskPredecessorKey"], (long)0));
                                d.ExecNonQuery("sptTaskPredecessorDelete");

                                // The predecessor's TaskID is looked up only for the warning text,
                                // with "Unknown" when no task row is found.
                                DataRow taskRow = dw.GetTaskRow(u.OverrideBlank(predRow["PredecessorKey"], (long)0, ""));
                                string predTaskID = taskRow != null ? u.OverrideBlank(taskRow["TaskID"]) : "Unknown";
                                ASObject warning = new ASObject();
                                warning["errorType"]    = "warning";
                                warning["errorCode"]    = "CIRCULAR_PREDECESSOR_REMOVED";
                                warning["errorMessage"] = "Circular predecessor removed. Predecessor TaskID: " + predTaskID;
                                warning["fieldName"]    = "predecessorTaskIDs";
                                warnings.Add(warning);
                            }
                        }
                    }
                }

                // Queue schedule recalc and log event
                dw.addProjectToScheduleQueue(projectKey, false, false);
                // The schedule queue call and this event log run for every task that gets this
                // far, after any predecessor cleanup, whether or not predecessors changed.
                dw.LogEvent(companyKey, userKey, "Project", projectKey,
                    "Schedule Updated", projectKey,
                    "Project " + projectNumber + " schedule was updated via MCP",
                    projectNumber, "", 0);

                // Send assignment notifications
                if (ds.Tables.Count > PREDECESSOR_TABLE_IDX && ds.Tables[PREDECESSOR_TABLE_IDX].Rows.Count > 0) {
                    // Each row in table 3 gets one notification about this single task. Email and
                    // culture come from the task row's userEmail and culture columns, so every
                    // recipient receives the same values.
                    System.Collections.ArrayList userRows = McpGetRows(ds.Tables[PREDECESSOR_TABLE_IDX], null);
                    System.Collections.ArrayList taskKeys  = new System.Collections.ArrayList { taskKey };
                    foreach (ASObject userObj in userRows) {
                        Notifications.sendAssignmentNotification(
                            projectKey,
                            u.OverrideBlank(((Hashtable)userObj)["UserKey"], (long)0, ""),
                            userKey,
                            u.OverrideBlank(((Hashtable)taskObj)["userEmail"]),
                            (int)u.OverrideBlank(((Hashtable)taskObj)["culture"], (long)0, ""),
                            companyKey,
                            taskKeys.ToArray(),
                            true, false);
                    }
                }

                // Build result: task + optional arrays
                ASObject resultObj = new ASObject();
                // The task is always present; assignments and warnings are added only when
                // non-empty, so callers must treat both keys as optional.
                resultObj.Add("task", taskObj);
                if (assignments.Count > 0)  resultObj.Add("assignments", assignments);
                if (warnings.Count > 0) {
                    writeToLog($"ToolAddTask: Task created with {warnings.Count} warnings");
                    resultObj.Add("warnings", warnings);
                } else {
                    writeToLog($"ToolAddTask: Task created successfully - taskKey={taskKey}");
                }
                return ToolSuccessResult(id, resultObj);
            }
            catch (Exception ex) {
                // Cast failures, dynamic binding errors and database exceptions all end here, and
                // the exception message is passed back to the caller in the error text.
                writeToLog("ToolAddTask: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolAddTask: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        // =============================================================
        //  TOOL: Add_Activity
        // =============================================================

        private string ToolAddActivity(object id, ASObject args) {
            // Creates an activity through spApiAIAddActivity, possibly linked to a project, task,
            // opportunity, company or contact, then notifies and records it as a diary entry when
            // a project key comes back, or as a plain activity otherwise.
            try {
                writeToLog("ToolAddActivity: Method started");

                string projectNumber = u.OverrideBlank(((Hashtable)args)["projectNumber"]);
                string taskID        = u.OverrideBlank(((Hashtable)args)["taskID"]);
                string opportunityID = u.OverrideBlank(((Hashtable)args)["opportunityID"]);
                string companyName   = u.OverrideBlank(((Hashtable)args)["companyName"]);
                string contactName   = u.OverrideBlank(((Hashtable)args)["contactName"]);
                string subject       = u.OverrideBlank(((Hashtable)args)["subject"]);
                string body          = u.OverrideBlank(((Hashtable)args)["body"]);
                string activityDate  = u.OverrideBlank(((Hashtable)args)["activityDate"]);
                string emailTo       = u.OverrideBlank(((Hashtable)args)["emailTo"]);
                string assignedTo    = u.OverrideBlank(((Hashtable)args)["assignedTo"]);

                writeToLog($"ToolAddActivity: Parameters - projectNumber='{projectNumber}', taskID='{taskID}', subject='{subject}', assignedTo='{assignedTo}'");

                // At least one of subject or body is needed; the block below fills in the other.
                if (subject.Length == 0 && body.Length == 0) {
                    writeToLog("ToolAddActivity: Either subject or body is required");
                    return ToolErrorResult(id, "Either 'subject' or 'body' is required.");
                }

                // Auto-derive subject from body (truncated to 40 chars) when only body is provided
                if (subject.Length > 0 && body.Length == 0) {
                    // When only subject is given, it is copied whole into body and subject is then
                    // cut to 40 characters. Example: a 55-character subject leaves body with all
                    // 55 and subject with the first 40.
                    body    = subject;
                    subject = body.Length <= 40 ? body : body.Substring(0, 40);
                } else if (subject.Length == 0 && body.Length > 0) {
                    // When only body is given, subject becomes its first 40 characters; when both
                    // are given, neither is changed and subject is not shortened.
                    subject = body.Length <= 40 ? body : body.Substring(0, 40);
                }

                // Default activityDate to today in the user's timezone if not supplied
                DateTime activityDateParsed;
                if (activityDate.Length > 0) {
                    // TryParse uses the current culture, so formats other than YYYY-MM-DD may be
                    // accepted too; any time part is then dropped.
                    if (!DateTime.TryParse(activityDate, out activityDateParsed))
                        return ToolErrorResult(id, $"'activityDate' is not a valid date: '{activityDate}'. Use YYYY-MM-DD.");
                    activityDateParsed = activityDateParsed.Date;  // date only, no time
                } else {
                    // Without a date, today is taken in the user's time zone. Example: at 23:30
                    // UTC with a +2 hour offset, the result is 01:30 on the next day, so the next
                    // day's date is used.
                    int tzIndex = Convert.ToInt32(dw.GetTimeZoneIndex(userKey));
                    activityDateParsed = (DateTime.UtcNow + u.getTimeZoneOffset(DateTime.UtcNow, tzIndex)).Date;
                }

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",   companyKey);
                d.AddParameter("@UserKey",      userKey);
                d.AddParameter("@ProjectNumber",u.DBValue(projectNumber));
                d.AddParameter("@TaskID",       u.DBValue(taskID));
                d.AddParameter("@OpportunityID",u.DBValue(opportunityID));
                d.AddParameter("@CompanyName",  u.DBValue(companyName));
                d.AddParameter("@ContactName",  u.DBValue(contactName));
                d.AddParameter("@Subject",      u.DBValue(subject));
                d.AddParameter("@Body",         u.DBValue(body));
                // Always a concrete date at this point, either parsed or defaulted, so it is
                // passed without any null handling.
                d.AddParameter("@ActivityDate", activityDateParsed);
                d.AddParameter("@EmailTo",      u.DBValue(emailTo));
                d.AddParameter("@AssignedTo",   u.DBValue(assignedTo));

                writeToLog("ToolAddActivity: Executing spApiAIAddActivity");
                DataSet ds = d.ExecuteDataset("spApiAIAddActivity");
                writeToLog($"ToolAddActivity: ExecuteDataset returned {ds?.Tables.Count ?? 0} tables");

                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolAddActivity: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable resultTable = ds.Tables[0];
                if (AItableErrorsExist(resultTable)) {
                    string err = getCombinedErrorMessage("Activity creation failed.");
                    writeToLog("ToolAddActivity: Error in result table - " + err);
                    return ToolErrorResult(id, err);
                }
                // Table 0 is used only for the error check; the created activity must be in table
                // 1, or the call is treated as failed even though no errors were reported.
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0) {
                    writeToLog("ToolAddActivity: Activity creation failed - no result returned");
                    return ToolErrorResult(id, "Activity creation failed — no result returned.");
                }

                DataRow actRow       = ds.Tables[1].Rows[0];
                long activityKey     = Convert.ToInt64(actRow["activityKey"]);
                // A null projectKey is what makes this an "Activity" rather than a "Diary" entry
                // for the notification and the update path below.
                long? diaryProjectKey= actRow["projectKey"] == DBNull.Value ? (long?)null : Convert.ToInt64(actRow["projectKey"]);
                long? diaryTaskKey   = actRow["taskKey"]    == DBNull.Value ? (long?)null : Convert.ToInt64(actRow["taskKey"]);
                string activityType  = diaryProjectKey.HasValue ? "Diary" : "Activity";

                // Send email notification
                try {
                    // Wrapped separately so a failed notification is only logged; the activity
                    // already exists and is still reported as created.
                    Notifications.sendEmailNotification(
                        companyKey, userKey,
                        dw.GetTimeZoneIndex(userKey),
                        activityType, activityKey, "Added", "",
                        (DataTable)null, false, "", (ASObject)null);
                } catch (Exception emailEx) {
                    writeToLog("ToolAddActivity: Notification failed - " + emailEx.GetType().Name + ": " + emailEx.Message);
                }

                // Log event and queue diary update
                if (diaryProjectKey.HasValue) {
                    // The diary path records the update against the project and writes an event
                    // log entry; the activity path records only the activity update.
                    ActivityBase.diaryUpdatedRTN(companyKey, userKey, activityKey, "tProject", diaryProjectKey.Value, false);
                    dw.LogEvent(companyKey, userKey, "Project", diaryProjectKey.Value,
                        "Activity Added", activityKey,
                        "Activity added via MCP for project " + projectNumber,
                        projectNumber, "", 0);
                } else {
                    ActivityBase.activityUpdatedRTN(companyKey, userKey, activityKey);
                }

                // The returned activity object comes from the same table 1 row read above.
                ASObject actObj = (ASObject)McpGetRows(ds.Tables[1], getKeyIgnoreList(ds.Tables[1]))[0];
                ASObject resultObj = new ASObject();
                resultObj.Add("activity", actObj);
                writeToLog($"ToolAddActivity: Activity created successfully - activityKey={activityKey}, projectKey={diaryProjectKey}");
                return ToolSuccessResult(id, resultObj);
            }
            catch (Exception ex) {
                writeToLog("ToolAddActivity: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolAddActivity: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        // =============================================================
        //  TOOL: Add_Update_To_Do
        // =============================================================

        private string ToolAddUpdateToDo(object id, ASObject args) {
            // Sends a to-do for the project to spApiAIAddUpdateToDo, which decides between adding
            // and updating; it returns the to-do row and any rows from table 0 as warnings.
            try {
                writeToLog("ToolAddUpdateToDo: Method started");

                string projectNumber  = u.OverrideBlank(((Hashtable)args)["projectNumber"]);
                string subject        = u.OverrideBlank(((Hashtable)args)["subject"]);
                string notes          = u.OverrideBlank(((Hashtable)args)["notes"]);
                string activityDate   = u.OverrideBlank(((Hashtable)args)["activityDate"]);
                // Defaults to 0 and is passed as a long without range checks.
                long   completed      = u.OverrideBlank(((Hashtable)args)["completed"], (long)0, "");
                string assignedUserName = u.OverrideBlank(((Hashtable)args)["assignedUserName"]);

                writeToLog($"ToolAddUpdateToDo: Parameters - projectNumber='{projectNumber}', subject='{subject}', assignedUserName='{assignedUserName}', completed={completed}");

                if (projectNumber.Length == 0) return ToolErrorResult(id, "projectNumber is required.");
                if (subject.Length == 0)       return ToolErrorResult(id, "subject is required.");

                DateTime? activityDateParsed = null;
                DateTime parsedDate;
                // An unparseable activityDate is not reported and is sent like an omitted one;
                // unlike ToolAddActivity, any time part of a parsed date is kept.
                if (activityDate.Length > 0 && DateTime.TryParse(activityDate, out parsedDate))
                    activityDateParsed = parsedDate;

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",        companyKey);
                d.AddParameter("@UserKey",           userKey);
                d.AddParameter("@ProjectNumber",     u.DBValue(projectNumber));
                d.AddParameter("@Subject",           u.DBValue(subject));
                d.AddParameter("@Notes",             u.DBValue(notes));
                d.AddParameter("@ActivityDate",      u.DBDateValue(activityDateParsed));
                d.AddParameter("@Completed",         completed);
                d.AddParameter("@AssignedUserName",  u.DBValue(assignedUserName));

                writeToLog("ToolAddUpdateToDo: Executing spApiAIAddUpdateToDo");
                DataSet ds = d.ExecuteDataset("spApiAIAddUpdateToDo");
                writeToLog($"ToolAddUpdateToDo: ExecuteDataset returned {ds?.Tables.Count ?? 0} tables");

                if (ds == null || ds.Tables.Count == 0) return ToolErrorResult(id, "No response from database.");

                DataTable resultTable = ds.Tables[0];
                if (AItableErrorsExist(resultTable)) {
                    string err = getCombinedErrorMessage("To Do operation failed.");
                    writeToLog("ToolAddUpdateToDo: Error in result - " + err);
                    return ToolErrorResult(id, err);
                }
                // The to-do row is expected in table 1; table 0 is only for errors and warnings.
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0)
                    return ToolErrorResult(id, "To Do operation failed — no result returned.");

                ASObject toDoObj = (ASObject)McpGetRows(ds.Tables[1], getKeyIgnoreList(ds.Tables[1]))[0];
                ASObject resultObj = new ASObject();
                resultObj.Add("toDo", toDoObj);
                // Rows left in table 0 after the error check are returned under "warnings".
                if (resultTable.Rows.Count > 0)
                    resultObj.Add("warnings", McpGetRows(resultTable, getKeyIgnoreList(resultTable)));

                writeToLog("ToolAddUpdateToDo: Completed successfully - subject='" + subject + "', projectNumber='" + projectNumber + "'");
                return ToolSuccessResult(id, resultObj);
            }
            catch (Exception ex) {
                // Same handling as the other tools: log the type, message and stack trace, and
                // return the message as an internal error.
                writeToLog("ToolAddUpdateToDo: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolAddUpdateToDo: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

    }
}
