/*
 * Routes GET and POST requests on the AI projects path to action methods, choosing the method by
 * the fifth slash-separated segment of the path given to the constructor. Each action method reads
 * query-string values or the first object of the posted "array", sends them with companyKey and
 * userKey to one stored procedure, and maps the returned tables into entries of the shared data
 * Hashtable, or records an error and status through appendError. Read actions return summaries,
 * assignments, availability, schedules with nested assignments, files and conversations. Write
 * actions save tasks, activities, to-dos, reassignments and projects, then run follow-up steps
 * such as schedule queueing, event logging and notifications. Each action method wraps its work in
 * a try block that reports any exception as a 500, and most row conversions pass the table's key
 * columns as an ignore list.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI.API
{
 /// <summary>
 /// AI-focused endpoints for project management and resource scheduling.
 /// Provides project summary, resource assignments, and resource availability lookups.
 ///
 /// GET /wjapi/ai/projects?projectNumber=X - Single project summary
 /// GET /wjapi/ai/projects?projectType=X&clientId=Y&projectStatus=Z - Filtered project list
 /// GET /wjapi/ai/projects/overbudget - Projects over budget
 /// GET /wjapi/ai/projects/behindschedule - Projects behind schedule
 /// GET /wjapi/ai/projects/near_overbudget - Projects nearing their budget
 /// GET /wjapi/ai/projects/assignments?predecessorsComplete=&startDate=&endDate=&person=&departmentName=&officeName=&serviceName=
 /// GET /wjapi/ai/projects/resourceavailability?startDate=&endDate=
 /// GET /wjapi/ai/projects/schedule?projectNumber=&userID=
 /// GET /wjapi/ai/projects/files?projectNumber=
 /// GET /wjapi/ai/projects/conversations?projectNumber=&startDate=&endDate=&userName=
 ///
 /// POST /wjapi/ai/projects/addtask, addactivity, reassigntask, addupdateproject, addtodo
 /// </summary>
 public class AIProjects : APIBase
 {
  /// <summary>
  /// Constructor
  /// </summary>
  /// <param name="path">Request path</param>
  public AIProjects(string path)
  {
   // Both getHandler and postHandler split this stored path to choose an action; no other state is
   // set here.
   this.path = path;
  }

  /// <summary>
  /// Gets list of key fields to exclude from output
  /// </summary>
  private static ArrayList getKeyIgnoreList(System.Data.DataTable dt)
  {
   // Collects the lowercased name of every column whose lowercased name ends in "key", so for
   // columns ProjectKey, taskKey and Name it returns ["projectkey", "taskkey"]. Callers pass the
   // list to getArrayListFromDataTable together with the same table. A table with no such column
   // gives an empty list.
   ArrayList ignore = new ArrayList();
   foreach (System.Data.DataColumn col in dt.Columns)
    if (col.ColumnName.ToLower().EndsWith("key"))
     ignore.Add(col.ColumnName.ToLower());
   return ignore;
  }

  /// <summary>
  /// Get handler
  /// </summary>
  public override void getHandler()
  {
   // For a path such as "/wjapi/ai/projects/overbudget/", TrimEnd drops the trailing slash and
   // Split yields ["", "wjapi", "ai", "projects", "overbudget"]. The leading empty entry is why
   // the action sits at index 4 rather than 3.
   string[] urlParts = path.TrimEnd('/').Split('/');
   // A bare "/wjapi/ai/projects" splits into only four parts, which gives an empty action. The
   // segment is lowercased, so "OverBudget" reaches the same case as "overbudget".
   string action = urlParts.Length >= 5 ? urlParts[4].ToLower() : "";

   switch (action)
   {
    // The URL segment and the filter value sent on can differ ("overbudget" becomes
    // "over_budget"), and it is the filter string that the stored procedure receives as @Filter.
    case "overbudget":
     executeProjectSummary("over_budget");
     break;
    case "behindschedule":
     executeProjectSummary("behind_schedule");
     break;
    case "near_overbudget":
     executeProjectSummary("near_overbudget");
     break;
    case "assignments":
     executeAssignments();
     break;
    case "resourceavailability":
     executeResourceAvailability();
     break;
    case "schedule":
     getScheduleDetails();
     break;
    case "files":
     getProjectFiles();
     break;
    case "conversations":
     getConversations();
     break;
    // Any unrecognised segment, including an empty one, falls through to the plain summary lookup
    // with no filter, so an unknown action is answered as a summary request rather than rejected.
    default:
     executeProjectSummary(null);
     break;
   }
  }

  /// <summary>
  /// Executes spApiAIProjectGetSummary - returns project summary for a single project or a filtered list of projects
  /// </summary>
  /// <param name="filter">Optional. "over_budget", "behind_schedule" or "near_overbudget".</param>
  void executeProjectSummary(string filter)
  {
   try
   {
    writeToLog("executeProjectSummary: Method started with filter='" + filter + "'");
    writeToLog(string.Format("executeProjectSummary: Full QueryString = {0}", request.QueryString));

    // The code below tests these strings only by Length, so a parameter counts as supplied exactly
    // when its value is non-empty.
    string projectNumber = u.OverrideBlank(request.QueryString["projectNumber"]);
    string clientId = u.OverrideBlank(request.QueryString["clientId"]);
    string projectType = u.OverrideBlank(request.QueryString["projectType"]);
    string projectStatus = u.OverrideBlank(request.QueryString["projectStatus"]);

    writeToLog("executeProjectSummary: Parameters - projectNumber='" + projectNumber + "', clientId='" + clientId + "', projectType='" + projectType + "', projectStatus='" + projectStatus + "'");

    // Returns:
    // - projectNumber with no filter → single project summary
    // - filter, clientId, projectType and/or projectStatus → list of projects

    bool isSingleLookup = projectNumber.Length > 0 && filter == null;
    // Both flags can be true at once: projectNumber=P1&clientId=7 sets both, the single-project
    // branch wins further down, and clientId is still sent to the procedure. A filter from the URL
    // always forces a list even when a projectNumber is present, because isSingleLookup requires
    // filter to be null.
    bool isListLookup = filter != null || clientId.Length > 0 || projectType.Length > 0 || projectStatus.Length > 0;
    writeToLog(string.Format("executeProjectSummary: isSingleLookup={0}, isListLookup={1}", isSingleLookup, isListLookup));

    // Reached only when there is no projectNumber, no URL filter and none of the three list
    // filters, as for a bare GET of /wjapi/ai/projects. The code "-504" goes into errors directly
    // rather than through appendError, so no message text or status is attached here.
    if (!isSingleLookup && !isListLookup)
    {
     writeToLog("executeProjectSummary: Invalid parameters, returning error -504");
     errors.Add("-504");
     return;
    }

    writeToLog(string.Format("executeProjectSummary: Building parameters for CompanyKey={0}, UserKey={1}",
     companyKey, userKey));

    // RemoveParameters(false) is called before the AddParameter calls in every action method; each
    // procedure call builds its parameter list from this point, so new parameters belong after it.
    d.RemoveParameters(false);
    d.AddParameter("@CompanyKey", companyKey);
    d.AddParameter("@UserKey", userKey);
    // Optional parameters are added only when non-empty, so the procedure receives no value at all
    // for an omitted filter rather than an empty string; companyKey and userKey are always sent.
    if (projectNumber.Length > 0) d.AddParameter("@ProjectNumber", projectNumber);
    if (clientId.Length > 0) d.AddParameter("@ClientID", clientId);
    if (projectType.Length > 0) d.AddParameter("@ProjectType", projectType);
    if (projectStatus.Length > 0) d.AddParameter("@ProjectStatus", projectStatus);
    if (filter != null) d.AddParameter("@Filter", filter);

    writeToLog("executeProjectSummary: Executing spApiAIProjectGetSummary");
    System.Data.DataTable dt = d.ExecuteDataTable("spApiAIProjectGetSummary");

    int rowCount = (dt?.Rows.Count ?? 0);
    writeToLog(string.Format("executeProjectSummary: ExecuteDataTable returned {0} rows", rowCount));

    // A null table is treated the same as zero rows. Either case is a 404 whose wording depends on
    // the lookup kind, for example "No project found for project number 'P1'." for a single
    // lookup.
    if (dt == null || dt.Rows.Count == 0)
    {
     string msg = isSingleLookup
      ? "No project found for project number '" + projectNumber + "'."
      : "No projects found matching the provided filters.";
     writeToLog("executeProjectSummary: No data found, returning NOT_FOUND - " + msg);
     appendError(msg, "", 404);
     return;
    }

    // For a single lookup only the first converted row is returned, under projectSummary, and any
    // further rows are dropped. Lists go out under the different key projects, so a client must
    // check which key is present.
    if (isSingleLookup)
    {
     ((Hashtable)this.data).Add("projectSummary", (ASObject)getArrayListFromDataTable(dt, getKeyIgnoreList(dt), null)[0]);
     writeToLog("executeProjectSummary: Returning single project summary");
    }
    else
    {
     ((Hashtable)this.data).Add("projects", getArrayListFromDataTable(dt, getKeyIgnoreList(dt), null));
     writeToLog(string.Format("executeProjectSummary: Returning {0} projects", rowCount));
    }

    writeToLog("executeProjectSummary: Method completed successfully");
   }
   catch (Exception err)
   {
    // Type, message and stack trace go to the log, while the client receives only the message
    // inside a 500 "Unknown error"; failures inside the procedure call land here too.
    writeToLog("executeProjectSummary: Exception caught - " + err.GetType().Name + ": " + err.Message);
    writeToLog("executeProjectSummary: StackTrace - " + err.StackTrace);
    appendError("Unknown error: " + err.Message, "", 500);
   }
  }

  /// <summary>
  /// Executes spApiAIGetUserAssignments - returns resource assignments with task details
  /// </summary>
  void executeAssignments()
  {
   string debug = "";
   // The default of 1 appears both here and in the OverrideBlank call below, so omitting the query
   // parameter sends 1 to @PredecessorsComplete.
   long predecessorsComplete = 1;
   try
   {
    // Get parameters
    predecessorsComplete = u.OverrideBlank(request.QueryString["predecessorsComplete"], 1L);
    // startDate and endDate are always sent to the procedure, whatever getDateRangeFromParms
    // yields for blank inputs. The false flag differs from the true that addTask passes.
    var (startDate, endDate) = getDateRangeFromParms(
     u.OverrideBlank(request.QueryString["startDate"]),
     u.OverrideBlank(request.QueryString["endDate"]),
     false);
    string person = u.OverrideBlank(request.QueryString["person"]);
    string departmentName = u.OverrideBlank(request.QueryString["departmentName"]);
    string officeName = u.OverrideBlank(request.QueryString["officeName"]);
    string serviceName = u.OverrideBlank(request.QueryString["serviceName"]);

    // debug is filled before the procedure runs so that, if anything later throws, the catch block
    // logs these parsed parameters together with the exception.
    debug = string.Format("[ExecuteAssignments] Parsed parameters - predecessorsComplete={0}, startDate={1:yyyy-MM-dd}, endDate={2:yyyy-MM-dd}, person='{3}', departmentName='{4}', officeName='{5}', serviceName='{6}'",
     predecessorsComplete, startDate, endDate, person, departmentName, officeName, serviceName);
    writeToLog(debug);


    d.RemoveParameters(false);
    d.AddParameter("@CompanyKey", companyKey);
    d.AddParameter("@UserKey", userKey);
    d.AddParameter("@PredecessorsComplete", predecessorsComplete);
    d.AddParameter("@StartDate", startDate);
    d.AddParameter("@EndDate", endDate);
    if (person.Length > 0) d.AddParameter("@Person", person);
    if (departmentName.Length > 0) d.AddParameter("@DepartmentName", departmentName);
    if (officeName.Length > 0) d.AddParameter("@OfficeName", officeName);
    if (serviceName.Length > 0) d.AddParameter("@ServiceName", serviceName);

    writeToLog("[ExecuteAssignments] Executing spApiAIGetUserAssignments");
    // A dataset is requested rather than a single table because an error-shaped table may come
    // back ahead of the assignment rows.
    var ds = d.ExecuteDataset("spApiAIGetUserAssignments");

    if (ds == null || ds.Tables.Count == 0)
    {
     appendError("No assignments found for the specified criteria.", "", 404);
     return;
    }

    // Check for errors in first table
    var dt = ds.Tables[0];
        // When AItableErrorsExist reports errors, the message is taken from the errorMessage
        // column of the first row, or a generic text if the table has no rows, and the request
        // ends with a 400.
        if (AItableErrorsExist(dt))
        {
            string err = dt.Rows.Count > 0 ? u.OverrideBlank(dt.Rows[0]["errorMessage"]) : "An error occurred retrieving assignments.";
            writeToLog("[ExecuteAssignments] Error - " + err);
            appendError(err, "", 400);
            return;
        }

        // Older database signals errors as a second error-shaped table.
        bool hasErrorTable = dt.Columns.Contains("errorType");
        // Example: tables [errorType table without errors, assignments] select Tables[1]. A first
        // table without an errorType column is itself the assignment list. A first table with
        // errorType but no second table is also used as the result.
        var resultTable = (hasErrorTable && ds.Tables.Count > 1) ? ds.Tables[1] : dt;
        writeToLog(string.Format("[ExecuteAssignments] spApiAIGetUserAssignments returned {0} rows", resultTable.Rows.Count));
        // An empty result is a 404 rather than an empty list, unlike getProjectFiles and
        // getConversations, which return empty arrays.
        if (resultTable.Rows.Count == 0)
        {
            appendError("No assignments found for the specified criteria.", "", 404);
            return;
        }

        ((Hashtable)this.data).Add("assignments", getArrayListFromDataTable(resultTable, getKeyIgnoreList(resultTable), null));
    }
    catch (Exception err)
    {
        // Appending the error and stack trace to debug keeps the parsed parameters and the failure
        // in the same log line.
        debug += " error=" + err.Message + " stack=" + err.StackTrace;
        writeToLog(debug);
        appendError("Unknown error: " + err.Message, "", 500);
    }
  }

  /// <summary>
  /// Executes spApiAIGetResourceAvailability - returns resource utilization and capacity
  /// </summary>
  void executeResourceAvailability()
  {
   string debug = "";
   try
   {
    // Get parameters
    var (startDate, endDate) = getDateRangeFromParms(
     u.OverrideBlank(request.QueryString["startDate"]),
     u.OverrideBlank(request.QueryString["endDate"]),
     false);
    
    debug = string.Format("[ExecuteResourceAvailability] userKey={0} startDate={1:yyyy-MM-dd} endDate={2:yyyy-MM-dd}",
     userKey, startDate, endDate);
    writeToLog(debug);

    // Populate the CompanyBlockout table before calling the stored procedure
    
    // Create a ListManager instance to use its blockout caching methods
    var listManager = new GALTEVIO.Framework.CommonFunctions.ListManager();
    listManager.companyKey = companyKey;
    listManager.userKey = userKey;

    // Call getBlockOutOnScheduleAll to populate the cache
    var blockoutList = listManager.getBlockOutOnScheduleAll(
     true,      // active offices
     true,      // internal users
     null,      // office keys filter (null = all)
     startDate,
     endDate,
     true,      // check deadlines
     "AIProjects/ExecuteResourceAvailability",
     0);
    
    // Bulk copy the blockout days to CompanyBlockout table for processing
    System.Array blockoutDays = u.getArrayFromDataTable(blockoutList.blockoutCache);
    // The blockout cache is turned into an array and bulk-copied into CompanyBlockout as OfficeKey
    // and CalendarDate columns before the availability procedure runs, so the procedure call must
    // stay after this step. AutoCloseConnection is switched off first and set back to true after
    // the availability rows are added.
    d.AutoCloseConnection = false;
    d.bulkCopyFromArray(blockoutDays, "CompanyBlockout", "OfficeKey,CalendarDate");
    
    d.RemoveParameters(false);
    d.AddParameter("@CompanyKey", companyKey);
    d.AddParameter("@UserKey", userKey);
    d.AddParameter("@StartDate", startDate);
    d.AddParameter("@EndDate", endDate);

    

    System.Data.DataTable dt = d.ExecuteDataTable("spApiAIGetResourceAvailability");
    // When the procedure reports errors, the method returns without calling appendError or adding
    // data.
    if (AItableErrorsExist(dt))
    {
     writeToLog("GetResourceAvailability: Found errors in response, returning BAD_REQUEST");
     return;
    }

    writeToLog(string.Format("[ExecuteResourceAvailability] spApiAIGetResourceAvailability returned {0} rows", (dt?.Rows.Count ?? 0)));
    // A missing or empty result is a 404. Otherwise every row is returned under availability, with
    // its key columns passed as ignored.
    if (dt == null || dt.Rows.Count == 0)
    {
     appendError("No resource availability found for the specified criteria.", "", 404);
     return;
    }

    ((Hashtable)this.data).Add("availability", getArrayListFromDataTable(dt, getKeyIgnoreList(dt), null));
    d.AutoCloseConnection = true;
   }
   catch (Exception err)
   {
    debug += " error=" + err.Message + " stack=" + err.StackTrace;
    writeToLog(debug);
    appendError("Unknown error: " + err.Message, "", 500);
   }
  }

  /// <summary>
  /// Executes spApiAIGetScheduleDetails - returns schedule details with tasks and assignments for a specific project
  /// </summary>
  void getScheduleDetails()
  {
   try
   {
    writeToLog("GetScheduleDetails: Method started");
    writeToLog(string.Format("GetScheduleDetails: Full QueryString = {0}", request.QueryString));

    // projectNumber is required and userID is optional. userID is sent through u.DBValue, while
    // projectNumber, already checked as non-empty, is sent as read.
    string projectNumber = u.OverrideBlank(request.QueryString["projectNumber"]);
    string userID = u.OverrideBlank(request.QueryString["userID"]);

    writeToLog("GetScheduleDetails: Parameters - projectNumber='" + projectNumber + "', userID='" + userID + "'");

    if (projectNumber.Length == 0)
    {
     writeToLog("GetScheduleDetails: Missing projectNumber, returning BAD_REQUEST");
     appendError("projectNumber is required.", "", 400);
     return;
    }

    writeToLog(string.Format("GetScheduleDetails: Building parameters for CompanyKey={0}, UserKey={1}",
     companyKey, userKey));

    d.RemoveParameters(false);
    d.AddParameter("@CompanyKey", companyKey);
    d.AddParameter("@UserKey", userKey);
    d.AddParameter("@ProjectNumber", projectNumber);
    d.AddParameter("@UserID", u.DBValue(userID));

    writeToLog("GetScheduleDetails: Executing spApiAIGetScheduleDetails");
    // The returned tables are used by position: 0 holds the project, 1 its tasks and 2 the
    // assignments. Tables 1 and 2 may be missing or empty without failing the request.
    var ds = d.ExecuteDataset("spApiAIGetScheduleDetails");

    if (ds == null)
    {
     writeToLog("GetScheduleDetails: ExecuteDataset returned NULL");
    }
    else
    {
     writeToLog(string.Format("GetScheduleDetails: ExecuteDataset returned {0} tables", ds.Tables.Count));
    }

    ASObject projectSummary = null;
    ArrayList tasks = new ArrayList();
    // Maps a task key, boxed as long, to the ArrayList of converted assignment rows for that task.
    // Keys are produced and looked up as long in both loops, so the boxed values compare equal.
    Hashtable assignmentsByTaskKey = new Hashtable();

        // A null dataset, a missing first table and an empty first table all give the same "not
        // found or access denied" 404. Only the first project row is kept.
        if (ds != null && ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
        {
            writeToLog(string.Format("GetScheduleDetails: Found project in table 0 with {0} rows", ds.Tables[0].Rows.Count));
      var projectArray = getArrayListFromDataTable(ds.Tables[0], getKeyIgnoreList(ds.Tables[0]), null);
            projectSummary = (ASObject)projectArray[0];
        }
        else
        {
            writeToLog("GetScheduleDetails: No project found or access denied, returning NOT_FOUND");
            appendError("Project not found or access denied.", "", 404);
            return;
        }

        // Table 2: assignments — group by taskKey
        if (ds.Tables.Count > 2 && ds.Tables[2].Rows.Count > 0)
        {
            int assignmentCount = ds.Tables[2].Rows.Count;
            writeToLog(string.Format("GetScheduleDetails: Found {0} assignments in table 2", assignmentCount));
            var assignmentIgnoreList = getKeyIgnoreList(ds.Tables[2]);
            var assignmentList = getArrayListFromDataTable(ds.Tables[2], assignmentIgnoreList, null);
            // ai walks the DataRows in step with assignmentList, which relies on the converted
            // list having one entry per row in the same order. Example: rows with taskKey 7, 7, 9
            // give {7: [a0, a1], 9: [a2]}.
            int ai = 0;
            foreach (System.Data.DataRow arow in ds.Tables[2].Rows)
            {
                // taskKey is read from the raw DataRow, not from the converted object, because key
                // columns were passed as ignored. A blank taskKey becomes 0 and groups with any
                // other rows whose key is 0.
                long taskKey = u.OverrideBlank(arow["taskKey"], (long)0);
                if (!assignmentsByTaskKey.ContainsKey(taskKey))
                {
                    assignmentsByTaskKey[taskKey] = new ArrayList();
                }
                ((ArrayList)assignmentsByTaskKey[taskKey]).Add(assignmentList[ai]);
                ai++;
            }
        }
        else
        {
            writeToLog("GetScheduleDetails: No assignments found (table 2 empty or missing)");
        }

        // Table 1: tasks — inject assignments per task, remove taskKey
        if (ds.Tables.Count > 1 && ds.Tables[1].Rows.Count > 0)
        {
            int taskCount = ds.Tables[1].Rows.Count;
            writeToLog(string.Format("GetScheduleDetails: Found {0} tasks in table 1", taskCount));
            var taskIgnoreList = getKeyIgnoreList(ds.Tables[1]);
            var taskList = getArrayListFromDataTable(ds.Tables[1], taskIgnoreList, null);

            // ti pairs each task DataRow with its converted task the same way ai does above, and
            // tasks keep the procedure's row order.
            int ti = 0;
            foreach (System.Data.DataRow trow in ds.Tables[1].Rows)
            {
                long taskKey = u.OverrideBlank(trow["taskKey"], (long)0);
                ASObject task = (ASObject)taskList[ti];
                // Every task gets an assignments array, which is empty when no assignment row
                // shares its key; with the grouping above, task 8 gets [] and task 7 gets its two
                // rows. Assignment rows whose taskKey matches no task are not returned.
                task["assignments"] = assignmentsByTaskKey.ContainsKey(taskKey) ? assignmentsByTaskKey[taskKey] : new ArrayList();
                tasks.Add(task);
                ti++;
            }
        }
        else
        {
            writeToLog("GetScheduleDetails: No tasks found (table 1 empty or missing)");
        }

        // tasks is attached even when empty, so the project object in a successful response always
        // carries a tasks array.
        projectSummary["tasks"] = tasks;
        writeToLog(string.Format("GetScheduleDetails: Final result - project with {0} tasks", tasks.Count));

        ((Hashtable)this.data).Add("project", projectSummary);
      writeToLog("GetScheduleDetails: Method completed successfully");
  }
  catch (Exception err)
  {
      writeToLog("GetScheduleDetails: Exception caught - " + err.GetType().Name + ": " + err.Message);
      writeToLog("GetScheduleDetails: StackTrace - " + err.StackTrace);
      appendError("Unknown error: " + err.Message, "", 500);
  }
 }
     

 /// <summary>
 /// Executes spApiAIgetProjectFiles - returns project files
 /// </summary>
 void getProjectFiles()
 {
     try
     {
         writeToLog("GetProjectFiles: Method started");
         writeToLog(string.Format("GetProjectFiles: Full QueryString = {0}", request.QueryString));

         string projectNumber = u.OverrideBlank(request.QueryString["projectNumber"]);
         writeToLog("GetProjectFiles: projectNumber = '" + projectNumber + "'");

         // projectNumber is the only input and it is required. A blank value gives a 400 before
         // any database call.
         if (projectNumber.Length == 0)
         {
             writeToLog("GetProjectFiles: Missing projectNumber, returning BAD_REQUEST");
             appendError("projectNumber is required.", "", 400);
             return;
         }

         writeToLog(string.Format("GetProjectFiles: Building parameters for CompanyKey={0}, UserKey={1}",
          companyKey, userKey));

         d.RemoveParameters(false);
         d.AddParameter("@CompanyKey", companyKey);
         d.AddParameter("@UserKey", userKey);
         d.AddParameter("@ProjectNumber", projectNumber);

         writeToLog("GetProjectFiles: Executing spApiAIgetProjectFiles");
         var dt = d.ExecuteDataTable("spApiAIgetProjectFiles");

         int rowCount = (dt?.Rows.Count ?? 0);
         writeToLog(string.Format("GetProjectFiles: ExecuteDataTable returned {0} rows", rowCount));

         // Unlike the summary endpoints, no rows is not an error here: the response always carries
         // files, as an empty array when nothing comes back.
         var files = (dt != null && dt.Rows.Count > 0)
          ? getArrayListFromDataTable(dt, getKeyIgnoreList(dt), null)
          : new ArrayList();

         ((Hashtable)this.data).Add("files", files);
         writeToLog("GetProjectFiles: Method completed successfully");
     }
     catch (Exception err)
     {
         writeToLog("GetProjectFiles: Exception caught - " + err.GetType().Name + ": " + err.Message);
         writeToLog("GetProjectFiles: StackTrace - " + err.StackTrace);
         appendError("Unknown error: " + err.Message, "", 500);
     }
 }

 /// <summary>
 /// Executes spApiAIGetConversations - returns diary entries for a project, date range, or user
 /// </summary>
 void getConversations()
 {
     try
     {
         writeToLog("GetConversations: Method started");
         writeToLog(string.Format("GetConversations: Full QueryString = {0}", request.QueryString));

         string projectNumber = u.OverrideBlank(request.QueryString["projectNumber"]);
         string startDate = u.OverrideBlank(request.QueryString["startDate"]);
         string endDate = u.OverrideBlank(request.QueryString["endDate"]);
         string userName = u.OverrideBlank(request.QueryString["userName"]);

         writeToLog("GetConversations: projectNumber='" + projectNumber + "', startDate='" + startDate + "', endDate='" + endDate + "', userName='" + userName + "'");

         // Any single filter is enough, for example only userName. With none supplied the request
         // is a 400 and the procedure is never called.
         if (projectNumber.Length == 0 && startDate.Length == 0 && endDate.Length == 0 && userName.Length == 0)
         {
             appendError("At least one filter is required: projectNumber, startDate, endDate, or userName.", "", 400);
             return;
         }

         d.RemoveParameters(false);
         d.AddParameter("@CompanyKey", companyKey);
         d.AddParameter("@UserKey", userKey);
         if (projectNumber.Length > 0) d.AddParameter("@ProjectNumber", projectNumber);
         // startDate and endDate are not parsed here; the strings go to the procedure exactly as
         // they arrived in the query string.
         if (startDate.Length > 0) d.AddParameter("@StartDate", startDate);
         if (endDate.Length > 0) d.AddParameter("@EndDate", endDate);
         if (userName.Length > 0) d.AddParameter("@UserName", userName);

         writeToLog("GetConversations: Executing spApiAIGetConversations");
         var dt = d.ExecuteDataTable("spApiAIGetConversations");

         int rowCount = (dt?.Rows.Count ?? 0);
         writeToLog(string.Format("GetConversations: ExecuteDataTable returned {0} rows", rowCount));

         // Conversion here is passed null rather than getKeyIgnoreList(dt), unlike the other read
         // actions. An empty result gives an empty array rather than a 404.
         var conversations = (dt != null && dt.Rows.Count > 0)
             ? getArrayListFromDataTable(dt, null, null)
             : new ArrayList();

         ((Hashtable)this.data).Add("conversations", conversations);
         writeToLog("GetConversations: Method completed successfully");
     }
     catch (Exception err)
     {
         writeToLog("GetConversations: Exception caught - " + err.GetType().Name + ": " + err.Message);
         writeToLog("GetConversations: StackTrace - " + err.StackTrace);
         appendError("Unknown error: " + err.Message, "", 500);
     }
 }

 /// <summary>
 /// Post handler
 /// </summary>
 public override void postHandler()
 {
   // Uses the same segment rule as getHandler, so "/wjapi/ai/projects/addtask" gives "addtask".
   // Here an unknown or empty action goes to responseInvalid instead of a default operation.
   string[] urlParts = path.TrimEnd('/').Split('/');
   string action = urlParts.Length >= 5 ? urlParts[4].ToLower() : "";

   switch (action)
   {
     case "addtask":
       addTask();
       break;
     case "addactivity":
       addActivity();
       break;
     case "reassigntask":
       reassignTask();
       break;
     case "addupdateproject":
       addUpdateProject();
       break;
     case "addtodo":
       addToDo();
       break;
     default:
       responseInvalid();
       break;
   }
 }

 /// <summary>
 /// Executes spApiAIAddTask - adds or updates a task on a project
 /// </summary>
 void addTask()
 {
   try
   {
     writeToLog("AddTask: Method started");

     // Every POST action expects parms to be a Hashtable whose "array" entry holds the request
     // objects. Only the first element is used, so any further objects in the array are ignored.
     if (parms == null || ((Hashtable)parms)["array"] == null)
     {
       writeToLog("AddTask: Request body is null, returning BAD_REQUEST");
       appendError("Request body is required.", "", 400);
       return;
     }

     Hashtable taskParms = null;
     // The array may arrive as object[] or as ArrayList, and the as-casts try each in turn. A
     // first element that is not a Hashtable leaves taskParms null.
     object[] rawArray = ((Hashtable)parms)["array"] as object[];

     if (rawArray != null && rawArray.Length > 0)
     {
       taskParms = rawArray[0] as Hashtable;
     }
     else
     {
       // Try as ArrayList
       ArrayList arrayList = ((Hashtable)parms)["array"] as ArrayList;
       if (arrayList != null && arrayList.Count > 0)
       {
         taskParms = arrayList[0] as Hashtable;
       }
     }

     // taskParms is null for an empty array, for an array of another type, or for a first element
     // that is not a Hashtable; all three give a 400.
     if (taskParms == null)
     {
       writeToLog("AddTask: Task object is invalid or empty array, returning BAD_REQUEST");
       appendError("Request body must be a valid task object.", "", 400);
       return;
     }
     writeToLog("AddTask: Task object received");

     // No field is checked for presence in this method. Every value, blank or not, is passed on to
     // spApiAIAddTask.
     string projectNumber = u.OverrideBlank(taskParms["projectNumber"]);
     string taskID = u.OverrideBlank(taskParms["taskID"]);
     string taskName = u.OverrideBlank(taskParms["taskName"]);
     string description = u.OverrideBlank(taskParms["description"]);
     string parentTaskID = u.OverrideBlank(taskParms["parentTaskID"]);
     string insertBelowTaskID = u.OverrideBlank(taskParms["insertBelowTaskID"]);
     long planDuration = u.OverrideBlank(taskParms["planDuration"], 0L);
     double estHours = u.OverrideBlank(taskParms["estHours"], 0.0, "", (short)2);
     string assignedTo = u.OverrideBlank(taskParms["assignedTo"]);
     string predecessorTaskIDs = u.OverrideBlank(taskParms["predecessorTaskIDs"]);
     string comments = u.OverrideBlank(taskParms["comments"]);

     writeToLog("AddTask: Parameters - projectNumber='" + projectNumber + "', taskID='" + taskID + "', taskName='" + taskName + "', assignedTo='" + assignedTo + "'");

     DateTime planStart = DateTime.MinValue;
     DateTime planComplete = DateTime.MaxValue;

     // The true flag differs from the false passed by the GET actions. The parsed values replace
     // the MinValue and MaxValue defaults assigned just above.
     var (parsedStart, parsedComplete) = getDateRangeFromParms(
      u.OverrideBlank(taskParms["planStart"]),
      u.OverrideBlank(taskParms["planComplete"]),
      true);
     planStart = parsedStart;
     planComplete = parsedComplete;

     writeToLog(string.Format("AddTask: Building parameters for CompanyKey={0}, UserKey={1}, planDuration={2}, estHours={3}",
      companyKey, userKey, planDuration, estHours));

     d.RemoveParameters(false);
     d.AddParameter("@CompanyKey", companyKey);
     d.AddParameter("@UserKey", userKey);
     d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
     d.AddParameter("@TaskID", u.DBValue(taskID));
     d.AddParameter("@TaskName", u.DBValue(taskName));
     d.AddParameter("@Description", u.DBValue(description));
     d.AddParameter("@ParentTaskID", u.DBValue(parentTaskID));
     d.AddParameter("@InsertBelowTaskID", u.DBValue(insertBelowTaskID));
     // DateTime.MinValue for planStart and DateTime.MaxValue for planComplete mean "no date" and
     // are sent as DBNull; any other value goes through u.DBDateValue.
     d.AddParameter("@PlanStart", planStart == DateTime.MinValue ? DBNull.Value : (object)u.DBDateValue(planStart, false));
     d.AddParameter("@PlanComplete", planComplete == DateTime.MaxValue ? DBNull.Value : (object)u.DBDateValue(planComplete, false));
     d.AddParameter("@PlanDuration", u.DBValue(planDuration, 0L));
     d.AddParameter("@EstHours", estHours);
     d.AddParameter("@AssignedTo", u.DBValue(assignedTo));
     d.AddParameter("@PredecessorTaskIDs", u.DBValue(predecessorTaskIDs));
     d.AddParameter("@Comments", u.DBValue(comments));

     writeToLog("AddTask: Executing spApiAIAddTask");
     // Tables used below: 0 is the error table or the task result row (projectKey, taskKey,
     // action, userEmail, culture), 1 holds warnings, and 2 lists the assignments to notify.
     var ds = d.ExecuteDataset("spApiAIAddTask");

     if (ds == null || ds.Tables.Count == 0)
     {
       writeToLog("AddTask: No response from database, returning INTERNAL_SERVER_ERROR");
       appendError("No response from database.", "", 500);
       return;
     }

     writeToLog(string.Format("AddTask: ExecuteDataset returned {0} tables", ds.Tables.Count));
     var errorTable = ds.Tables[0];
     // On errors the method returns without appendError and without data, so none of the later
     // steps run: predecessor checks, schedule queueing and notifications are all skipped.
     if (AItableErrorsExist(errorTable))
     {
       writeToLog(string.Format("AddTask: First table has errorType column with {0} rows", errorTable.Rows.Count));
       writeToLog("AddTask: Found errors in response, returning BAD_REQUEST");
       return;
     }

     ASObject taskAsObj = null;
     long projectKey = 0;
    long taskKey = 0;
    ArrayList warnings = null;

    // projectKey and taskKey are read from the raw row because key columns are left out of
    // taskAsObj. With no rows they keep 0 and taskAsObj stays null.
    if (errorTable.Rows.Count > 0)
    {
     System.Data.DataRow row = errorTable.Rows[0];
     projectKey = u.OverrideBlank(row["projectKey"], (long)0);
     taskKey = u.OverrideBlank(row["taskKey"], (long)0);
     taskAsObj = (ASObject)getArrayListFromDataTable(errorTable, getKeyIgnoreList(errorTable), null)[0];
     writeToLog(string.Format("AddTask: Task result - taskKey={0}, action={1}", taskKey, taskAsObj["action"]));
    }

    // Check for warnings
    // Second table contains warnings if any exist
    if (ds.Tables.Count > 1 && ds.Tables[1].Rows.Count > 0)
    {
     // Procedure warnings start this list, and circular-predecessor warnings found below are
     // appended to the same list.
     warnings = getArrayListFromDataTable(ds.Tables[1], getKeyIgnoreList(ds.Tables[1]), null);
     writeToLog(string.Format("AddTask: Found {0} warnings in table 1", warnings.Count));
    }

    // Re-validate predecessors for circular references and remove circular relationships
    if (predecessorTaskIDs.Length > 0)
    {
     // This pass runs only when the request named predecessors. It reads the stored predecessor
     // rows for the saved task by taskKey, not the IDs given in the request.
     d.RemoveParameters(false);
     d.AddParameter("@TaskKey", taskKey);
     System.Data.DataTable predecessors = d.ExecuteDataTable("sptTaskPredecessorGetList");

     if (predecessors != null && predecessors.Rows.Count > 0)
     {
      // Load the task list cache
      GALTEVIO.Framework.ScheduleMgr scheduleMgr = new GALTEVIO.Framework.ScheduleMgr();
      // LoadViews runs once for projectKey before any CheckCircularPredecessor call, and the same
      // scheduleMgr is reused for every predecessor row.
      scheduleMgr.LoadViews(projectKey);

      foreach (System.Data.DataRow predRow in predecessors.Rows)
      {
       // Check if this predecessor relationship is circular
       if (scheduleMgr.CheckCircularPredecessor(projectKey, taskKey, u.OverrideNull(predRow["PredecessorKey"], (long)0), true))
       {
        // Remove the circular predecessor relationship
        d.RemoveParameters(false);
        // Each circular relationship is deleted by its own TaskPredecessorKey, with one
        // sptTaskPredecessorDelete call per detected row.
        d.AddParameter("@TaskPredecessorKey", u.OverrideNull(predRow["TaskPredecessorKey"], (long)0));
        d.ExecNonQuery("sptTaskPredecessorDelete");

        writeToLog(string.Format("AddTask: Circular predecessor detected for taskKey={0} with predecessor {1}",
         taskKey, predRow["PredecessorKey"]));

        // Add warning about circular predecessor removal
        if (warnings == null)
        {
         // warnings is created lazily, so a request with neither procedure warnings nor circular
         // removals adds no warnings entry to the response.
         warnings = new ArrayList();
        }

        // Look up the predecessor TaskID
        System.Data.DataRow taskRow = ag.GetTaskRow(u.OverrideBlank(predRow["PredecessorKey"], (long)0));
        // If the predecessor's task row cannot be found, the warning names it as "Unknown" instead
        // of failing the request.
        string predecessorTaskID = taskRow != null ? u.OverrideBlank(taskRow["TaskID"]) : "Unknown";

        // The warning uses the errorType, errorCode, errorMessage and fieldName keys, with
        // fieldName pointing back to predecessorTaskIDs in the request body.
        ASObject warning = new ASObject();
        warning["errorType"] = "warning";
        warning["errorCode"] = "CIRCULAR_PREDECESSOR_REMOVED";
        warning["errorMessage"] = "A circular predecessor relationship was detected and removed. Predecessor TaskID: " + predecessorTaskID;
        warning["fieldName"] = "predecessorTaskIDs";
        warnings.Add(warning);
       }
      }
     }
    }

    // Schedule recalculation
    ag.addProjectToScheduleQueue(projectKey, false, false);
    // After the task is saved, the project is queued for schedule recalculation, a "Schedule
    // Updated" event is logged and scheduleUpdatedRTN is called, in that order, whether or not any
    // predecessor changed.
    ag.LogEvent(companyKey, userKey, "Project", projectKey, "Schedule Updated", projectKey, "Project " + projectNumber + " schedule was updated (MCP)", projectNumber, "", 0);
    ag.scheduleUpdatedRTN(companyKey, userKey, projectKey, "");

    // Assignment notifications
    ArrayList taskAssignments = null;
    // Notifications are sent only when table 2 has rows. Each row's UserKey is the recipient,
    // while userEmail and culture come from the task result in taskAsObj.
    if (ds.Tables.Count > 2 && ds.Tables[2].Rows.Count > 0)
    {
     taskAssignments = getArrayListFromDataTable(ds.Tables[2], null, null);
     ArrayList taskKeyList = new ArrayList();
     // The key list holds only the one saved taskKey and is reused for every notification in the
     // loop.
     taskKeyList.Add(taskKey);
     foreach (ASObject taskAssignment in taskAssignments)
     {
      GALTEVIO.Framework.BusinessObjects.Notifications.sendAssignmentNotification(
       projectKey,
              u.OverrideBlank(taskAssignment["UserKey"], (long)0),
              userKey,
              u.OverrideBlank(taskAsObj["userEmail"]),
              (int)u.OverrideBlank(taskAsObj["culture"], (long)0),
       companyKey,
       (object[])taskKeyList.ToArray(),
       true,
       false);
     }
    }

    // Build response
    ((Hashtable)this.data).Add("task", taskAsObj);
    // task is always added, and is null when table 0 had no rows; warnings is added only when at
    // least one exists.
    if (warnings != null && warnings.Count > 0)
    {
     ((Hashtable)this.data).Add("warnings", warnings);
    }
    writeToLog("AddTask: Method completed successfully");
  }
  catch (Exception err)
  {
    writeToLog("AddTask: Exception caught - " + err.GetType().Name + ": " + err.Message);
    writeToLog("AddTask: StackTrace - " + err.StackTrace);
    appendError("Unknown error: " + err.Message, "", 500);
  }
 }

 /// <summary>
 /// Executes spApiAIAddActivity - adds a task, opportunity, or company activity/thread-email
 /// </summary>
 void addActivity()
 {
  try
  {
   writeToLog("AddActivity: Method started");

   if (parms == null || ((Hashtable)parms)["array"] == null)
   {
    writeToLog("AddActivity: Request body is null, returning BAD_REQUEST");
    appendError("Request body is required.", "", 400);
    return;
   }

   // Extract activity object from array
   Hashtable activityParms = null;
   // Body extraction matches addTask: the first element of parms["array"], as object[] or
   // ArrayList, must be a Hashtable.
   object[] rawArray = ((Hashtable)parms)["array"] as object[];

   if (rawArray != null && rawArray.Length > 0)
   {
    activityParms = rawArray[0] as Hashtable;
   }
   else
   {
    ArrayList arrayList = ((Hashtable)parms)["array"] as ArrayList;
    if (arrayList != null && arrayList.Count > 0)
    {
     activityParms = arrayList[0] as Hashtable;
    }
   }

   if (activityParms == null)
   {
    writeToLog("AddActivity: Activity object is invalid or empty array, returning BAD_REQUEST");
    appendError("Request body must be a valid activity object.", "", 400);
    return;
   }

   writeToLog("AddActivity: Activity object received");

   string projectNumber = u.OverrideBlank(activityParms["projectNumber"]);
   string taskID = u.OverrideBlank(activityParms["taskID"]);
   string opportunityID = u.OverrideBlank(activityParms["opportunityID"]);
   string companyName = u.OverrideBlank(activityParms["companyName"]);
   string contactName = u.OverrideBlank(activityParms["contactName"]);
   string subject = u.OverrideBlank(activityParms["subject"]);
   string body = u.OverrideBlank(activityParms["body"]);
   string activityDate = u.OverrideBlank(activityParms["activityDate"]);
   string emailTo = u.OverrideBlank(activityParms["emailTo"]);
   string assignedTo = u.OverrideBlank(activityParms["assignedTo"]);

   writeToLog(string.Format("AddActivity: Raw parameters - projectNumber='{0}', taskID='{1}', opportunityID='{2}', subject='{3}', body.Length={4}, activityDate='{5}', emailTo='{6}', assignedTo='{7}'",
    projectNumber, taskID, opportunityID, subject, body.Length, activityDate, emailTo, assignedTo));

   // Parse activity date
   DateTime? parsedDate = null;
   // activityDate is optional. A value that DateTime.TryParse cannot read is dropped silently and
   // the date is sent as null rather than failing the request.
   if (activityDate.Length > 0)
   {
    DateTime tryDate;
    if (DateTime.TryParse(activityDate, out tryDate))
     parsedDate = tryDate;
   }

   // Validate: subject, body, or both must be provided
   if (subject.Length == 0 && body.Length == 0)
   {
    writeToLog("AddActivity: Neither subject nor body provided, returning BAD_REQUEST");
    appendError("Either 'subject' or 'body' is required.", "", 400);
    return;
   }

   // Sanitize: Ensure both subject and body are populated
   // If only one is provided, populate the other to ensure the database table is filled completely
   if (subject.Length > 0 && body.Length == 0)
   {
    // Only subject provided, use it as body so body isn't empty
    writeToLog("AddActivity: Only subject provided, treating as body");
    // With only a subject, the full subject becomes the body and the subject is cut to its first
    // 40 characters: a 55-character subject gives a 55-character body and a 40-character subject.
    body = subject;
    subject = body.Length <= 40 ? body : body.Substring(0, 40);
    writeToLog(string.Format("AddActivity: Generated subject='{0}', body.Length={1}", subject, body.Length));
   }
   else if (subject.Length == 0 && body.Length > 0)
   {
    // Only body provided, generate subject from it (first 40 chars)
    writeToLog("AddActivity: Only body provided, generating subject from body");
    // With only a body, the subject is the first 40 characters of it, or the whole body if it is
    // 40 characters or fewer. When both are supplied, neither is changed or truncated.
    subject = body.Length <= 40 ? body : body.Substring(0, 40);
    writeToLog("AddActivity: Generated subject='" + subject + "'");
   }

   writeToLog(string.Format("AddActivity: Final parameters - subject='{0}', body.Length={1}", subject, body.Length));

   // Build call to database
   writeToLog(string.Format("AddActivity: Building parameters for CompanyKey={0}, UserKey={1}",
    companyKey, userKey));

   d.RemoveParameters(false);
   d.AddParameter("@CompanyKey", companyKey);
   d.AddParameter("@UserKey", userKey);
   d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
   d.AddParameter("@TaskID", u.DBValue(taskID));
   d.AddParameter("@OpportunityID", u.DBValue(opportunityID));
   d.AddParameter("@CompanyName", u.DBValue(companyName));
   d.AddParameter("@ContactName", u.DBValue(contactName));
   d.AddParameter("@Subject", u.DBValue(subject));
   d.AddParameter("@Body", u.DBValue(body));
   d.AddParameter("@ActivityDate", u.DBValue(parsedDate));
   d.AddParameter("@EmailTo", u.DBValue(emailTo));
   d.AddParameter("@AssignedTo", u.DBValue(assignedTo));

   writeToLog("AddActivity: Executing spApiAIAddActivity");
   // Tables used below: 0 holds errors or warnings, and 1 is the single result row with
   // activityKey, projectKey, projectName, taskKey, leadKey, contactKey and recipientCount.
   var ds = d.ExecuteDataset("spApiAIAddActivity");

   if (ds == null || ds.Tables.Count == 0)
   {
    writeToLog("AddActivity: No response from database, returning INTERNAL_SERVER_ERROR");
    appendError("No response from database.", "", 500);
    return;
   }

   writeToLog(string.Format("AddActivity: ExecuteDataset returned {0} tables", ds.Tables.Count));
   var errorTable = ds.Tables[0];
   // On errors this returns without appendError; otherwise any rows in table 0 are returned as
   // warnings further down.
   if (AItableErrorsExist(errorTable))
   {
    writeToLog(string.Format("AddActivity: First table has errorType column with {0} rows", errorTable.Rows.Count));
    writeToLog("AddActivity: Found errors in response, returning BAD_REQUEST");
    return;
   }

   // Get result from second table
   if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0)
   {
    // Passing the error check but getting no second table, or an empty one, is a 500 rather than a
    // 404.
    writeToLog("AddActivity: Activity creation failed - no result returned, returning INTERNAL_SERVER_ERROR");
    appendError("Activity creation failed - no result returned.", "", 500);
    return;
   }

   System.Data.DataTable resultTable = ds.Tables[1];
   System.Data.DataRow resultRow = resultTable.Rows[0];
   // activityKey and recipientCount go straight through Convert, so a DBNull in either throws and
   // ends in the 500 handler. The nullable keys map DBNull to null instead.
   long activityKey = Convert.ToInt64(resultRow["activityKey"]);
   long? projectKey = resultRow["projectKey"] == DBNull.Value ? (long?)null : Convert.ToInt64(resultRow["projectKey"]);
   string projName = u.OverrideBlank(resultRow["projectName"]);
   long? taskKey = resultRow["taskKey"] == DBNull.Value ? (long?)null : Convert.ToInt64(resultRow["taskKey"]);
   long? leadKey = resultRow["leadKey"] == DBNull.Value ? (long?)null : Convert.ToInt64(resultRow["leadKey"]);
   long? contactKey = resultRow["contactKey"] == DBNull.Value ? (long?)null : Convert.ToInt64(resultRow["contactKey"]);
   int recipientCount = Convert.ToInt32(resultRow["recipientCount"]);

   writeToLog(string.Format("AddActivity: Activity created - activityKey={0}, projectKey={1}, recipientCount={2}",
    activityKey, projectKey, recipientCount));

   // Fire off notifications if this is a project diary entry
   if (projectKey.HasValue)
   {
    // Only an activity tied to a project triggers the diary real-time notification, the
    // "Conversation Added" event and the app-history entry; activities without a projectKey skip
    // all three.
    writeToLog(string.Format("AddActivity: Sending real-time notification for projectKey={0}", projectKey.Value));
    GALTEVIO.Framework.ActivityBase.diaryUpdatedRTN(companyKey, userKey, activityKey, "tProject", projectKey.Value, false);

    // subj joins project number, project name and the final subject, for example "P1 - Website -
    // Kickoff notes", and is used only for the app-history entry.
    string subj = projectNumber + " - " + projName + " - " + subject;
    ag.LogEvent(companyKey, userKey, "Activity", activityKey, "Conversation Added", (long)projectKey, "Conversation '" + subject + "' was added", projectNumber, "", (long)0);
    ag.logAppHistory(companyKey, userKey, "Activities", "projects.diary.thread", activityKey, subj, "", "i-activities", false, "");
   }

   // Send email notifications
   DataRow userRow = ag.GetUserRow(userKey);
   // The email notification runs for every created activity. The user's TimeZoneIndex is passed,
   // falling back to 35 when the user row is missing or the value is blank.
   long timeZoneIndex = userRow != null ? u.OverrideBlank(userRow["TimeZoneIndex"], (long)35) : (long)35;
   GALTEVIO.Framework.BusinessObjects.Notifications.sendEmailNotification(companyKey, userKey, timeZoneIndex, "Activity", activityKey, "added", "", null, false, "", null);

   // Build response
   ASObject activityObj = new ASObject();
   // The response returns the subject as it was sent to the database, which may be the generated
   // or truncated one.
   activityObj["recipientCount"] = recipientCount;
   activityObj["subject"] = subject;
   ((Hashtable)this.data).Add("activity", activityObj);

   // Catch warnings
   ArrayList warnings = null;
   // Table 0 has passed AItableErrorsExist by this point, so any rows it still holds are returned
   // as warnings next to the activity.
   if (errorTable.Rows.Count > 0)
   {
    warnings = getArrayListFromDataTable(errorTable, getKeyIgnoreList(errorTable), null);
    ((Hashtable)this.data).Add("warnings", warnings);
    writeToLog(string.Format("AddActivity: Added {0} warnings to response", warnings.Count));
   }

   writeToLog("AddActivity: Method completed successfully");
  }
  catch (Exception err)
  {
   writeToLog("AddActivity: Exception caught - " + err.GetType().Name + ": " + err.Message);
   writeToLog("AddActivity: StackTrace - " + err.StackTrace);
   appendError("Unknown error: " + err.Message, "", 500);
  }
 }

 /// <summary>
 /// Executes spApiAIAddUpdateToDo - adds a to-do item to a project
 /// </summary>
 void addToDo()
 {
  try
  {
   writeToLog("AddToDo: Method started");

   if (parms == null || ((Hashtable)parms)["array"] == null)
   {
    writeToLog("AddToDo: Request body is null, returning BAD_REQUEST");
    appendError("Request body is required.", "", 400);
    return;
   }

   // Extract to-do object from array
   ASObject todoObj = null;
   foreach (ASObject item in (IEnumerable)((Hashtable)parms)["array"]) { todoObj = item; break; }

   if (todoObj == null)
   {
    writeToLog("AddToDo: To Do object is invalid or empty, returning BAD_REQUEST");
    appendError("Request body must be a valid to-do object.", "", 400);
    return;
   }

   string projectNumber = u.OverrideBlank(todoObj["projectNumber"]);
   string subject = u.OverrideBlank(todoObj["subject"]);
   string notes = u.OverrideBlank(todoObj["notes"]);
   string activityDate = u.OverrideBlank(todoObj["activityDate"]);
   // completed defaults to 0 and is sent as read, without a range check.
   long completed = u.OverrideBlank(todoObj["completed"], (long)0);
   string assignedTo = u.OverrideBlank(todoObj["assignedTo"]);

   writeToLog(string.Format("AddToDo: Parameters - projectNumber='{0}', subject='{1}', assignedTo='{2}', completed={3}",
    projectNumber, subject, assignedTo, completed));

   // Parse activity date
   DateTime? parsedDate = null;
   if (activityDate.Length > 0)
   {
    DateTime tryDate;
    if (DateTime.TryParse(activityDate, out tryDate))
     parsedDate = tryDate;
   }

   // Resolve assignedTo name to userKey
   long? assignedUserKey = null;
   // assignedTo is turned into a user key before the main procedure call, using its own parameter
   // set; RemoveParameters runs again before the main parameters are added.
   if (assignedTo.Length > 0)
   {
    d.RemoveParameters(false);
    d.AddParameter("@CompanyKey", companyKey);
    d.AddParameter("@AssignedTo", assignedTo);
    // Matches an active user in this company whose "FirstName LastName" or Login contains the text
    // anywhere, so "ann" matches the login "annb" and any full name containing "ann". With several
    // matches, TOP 1 without ORDER BY does not fix which one is returned. The text is passed as a
    // parameter, not joined into the SQL.
    object lookupUserKey = d.ExecScalar("SELECT TOP 1 UserKey FROM tUser (nolock) WHERE CompanyKey = @CompanyKey AND (FirstName + ' ' + LastName LIKE '%' + @AssignedTo + '%' OR Login LIKE '%' + @AssignedTo + '%') AND Inactive = 0");
    // No match leaves assignedUserKey null, which reaches @AssignedUserKey through
    // u.DBValue(assignedUserKey, 0), and the request continues.
    if (lookupUserKey != null && lookupUserKey != DBNull.Value)
    {
     assignedUserKey = Convert.ToInt64(lookupUserKey);
    }
    writeToLog(string.Format("AddToDo: Resolved assignedTo='{0}' to assignedUserKey={1}", assignedTo, assignedUserKey));
   }

   // Build call to database
   d.RemoveParameters(false);
   d.AddParameter("@CompanyKey", companyKey);
   d.AddParameter("@UserKey", userKey);
   d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
   d.AddParameter("@Subject", u.DBValue(subject));
   d.AddParameter("@Notes", u.DBValue(notes));
   // u.DBDateValue receives null when the date was missing or could not be parsed, just as in
   // addActivity.
   d.AddParameter("@ActivityDate", u.DBDateValue(parsedDate, false));
   d.AddParameter("@Completed", completed);
   d.AddParameter("@AssignedUserKey", u.DBValue(assignedUserKey, (long)0));

   writeToLog("AddToDo: Executing spApiAIAddUpdateToDo");
   // Tables used below: 0 holds errors or warnings, and 1 is the to-do result.
   var ds = d.ExecuteDataset("spApiAIAddUpdateToDo");

   if (ds == null || ds.Tables.Count == 0)
   {
    writeToLog("AddToDo: No response from database, returning INTERNAL_SERVER_ERROR");
    appendError("No response from database.", "", 500);
    return;
   }

   writeToLog(string.Format("AddToDo: ExecuteDataset returned {0} tables", ds.Tables.Count));
   var errorTable = ds.Tables[0];
   // On errors the method returns without appendError and without data.
   if (AItableErrorsExist(errorTable))
   {
    writeToLog("AddToDo: Found errors in response, returning BAD_REQUEST");
    return;
   }

   // Get result from second table
   if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0)
   {
    writeToLog("AddToDo: To Do operation failed - no result returned, returning INTERNAL_SERVER_ERROR");
    appendError("To Do operation failed - no result returned.", "", 500);
    return;
   }

   var result = (ASObject)getArrayListFromDataTable(ds.Tables[1], getKeyIgnoreList(ds.Tables[1]), null)[0];

   // Build response
   ((Hashtable)this.data).Add("toDo", result);

   // Catch warnings
   if (errorTable.Rows.Count > 0) ((Hashtable)this.data).Add("warnings", getArrayListFromDataTable(errorTable, getKeyIgnoreList(errorTable), null));
   writeToLog("AddToDo: Method completed successfully");
  }
  catch (Exception err)
  {
   writeToLog("AddToDo: Exception caught - " + err.GetType().Name + ": " + err.Message);
   writeToLog("AddToDo: StackTrace - " + err.StackTrace);
   appendError("Unknown error: " + err.Message, "", 500);
  }
 }

 /// <summary>
 /// Executes spApiAIReassignTask - reassigns a task from one person to another
 /// </summary>
 void reassignTask()
 {
   try
   {
     writeToLog("ReassignTask: Method started");

     if (parms == null || ((Hashtable)parms)["array"] == null)
     {
       writeToLog("ReassignTask: Request body is null, returning BAD_REQUEST");
       appendError("Request body is required.", "", 400);
       return;
     }

     Hashtable reassignmentParms = null;
     object[] rawArray = ((Hashtable)parms)["array"] as object[];

     if (rawArray != null && rawArray.Length > 0)
     {
       reassignmentParms = rawArray[0] as Hashtable;
     }
     else
     {
       ArrayList arrayList = ((Hashtable)parms)["array"] as ArrayList;
       if (arrayList != null && arrayList.Count > 0)
       {
         reassignmentParms = arrayList[0] as Hashtable;
       }
     }

     if (reassignmentParms == null)
     {
       writeToLog("ReassignTask: Reassignment object is invalid or empty array, returning BAD_REQUEST");
       appendError("Request body must be a valid reassignment object.", "", 400);
       return;
     }

     writeToLog("ReassignTask: Reassignment object received");

     string projectNumber = u.OverrideBlank(reassignmentParms["projectNumber"]);
     string taskID = u.OverrideBlank(reassignmentParms["taskID"]);
     string oldPerson = u.OverrideBlank(reassignmentParms["oldPerson"]);
     string newPerson = u.OverrideBlank(reassignmentParms["newPerson"]);
     string comment = u.OverrideBlank(reassignmentParms["comment"]);
     double hours = u.OverrideBlank(reassignmentParms["hours"], 0.0, "", (short)2);

     writeToLog("ReassignTask: Parameters - projectNumber='" + projectNumber + "', taskID='" + taskID + "', oldPerson='" + oldPerson + "', newPerson='" + newPerson + "'");

     writeToLog(string.Format("ReassignTask: Building parameters for CompanyKey={0}, UserKey={1}",
      companyKey, userKey));

     d.RemoveParameters(false);
     d.AddParameter("@CompanyKey", companyKey);
     d.AddParameter("@UserKey", userKey);
     d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
     d.AddParameter("@TaskID", u.DBValue(taskID));
     d.AddParameter("@OldPerson", u.DBValue(oldPerson));
     d.AddParameter("@NewPerson", u.DBValue(newPerson));
     d.AddParameter("@Comment", u.DBValue(comment));
     // hours is sent only when positive, so 0, a negative value or a missing value all leave
     // @Hours out entirely.
     if (hours > 0)
     {
       d.AddParameter("@Hours", hours);
     }

     writeToLog("ReassignTask: Executing spApiAIReassignTask");
     var ds = d.ExecuteDataset("spApiAIReassignTask");

     if (ds == null || ds.Tables.Count == 0)
     {
       writeToLog("ReassignTask: No response from database, returning INTERNAL_SERVER_ERROR");
       appendError("No response from database.", "", 500);
       return;
     }

     writeToLog(string.Format("ReassignTask: ExecuteDataset returned {0} tables", ds.Tables.Count));
     var errorTable = ds.Tables[0];
     // On errors the method returns without appendError and without data.
     if (AItableErrorsExist(errorTable))
     {
       writeToLog(string.Format("ReassignTask: First table has errorType column with {0} rows", errorTable.Rows.Count));
       writeToLog("ReassignTask: Found errors in response, returning BAD_REQUEST");
       return;
     }

     // first table row contains info needed to log event and send email notification
     ASObject reassignment = null;
     // Follow-up work needs the first row of table 0, which supplies projectKey, taskKey,
     // oldUserName, newUserName, newUserKey, userEmail and culture. With no rows, none of it runs
     // and the response carries reassignment as null.
     if (errorTable.Rows.Count > 0)
     {
      writeToLog(string.Format("ReassignTask: Task reassigned - taskUserKey={0}, action={1}", errorTable.Rows[0]["taskUserKey"], errorTable.Rows[0]["action"]));

       // Log the reassignment event
       DataRow row = ds.Tables[0].Rows[0];
       long projectKey = u.OverrideBlank(row["projectKey"], (long)0);
       long taskKey = u.OverrideBlank(row["taskKey"], (long)0);
       // The event text is built from the task name and the two user names, for example "Design
       // review was reassigned To NewUser from OldUser".
       ag.LogEvent(companyKey, userKey, "Project", projectKey, "Task Reassigned", projectKey, u.OverrideBlank(ag.GetTaskName(taskKey)) + " was reassigned To " + u.OverrideBlank(row["newUserName"]) + " from " + u.OverrideBlank(row["oldUserName"]), projectNumber, "", 0);

       // Send assignment notification email
       ArrayList taskKeys = new ArrayList(){ taskKey };
       // ToArray(typeof(long)) gives a long[] holding only this task's key, which is passed to
       // sendAssignmentNotification. culture falls back to 1033 when blank.
       long[] taskAssignArray = (long[])taskKeys.ToArray(typeof(long));
       GALTEVIO.Framework.BusinessObjects.Notifications.sendAssignmentNotification(projectKey, u.OverrideBlank(row["newUserKey"], (long)0), userKey, u.OverrideBlank(row["userEmail"]), (int)u.OverrideBlank(row["culture"], (long)1033), companyKey, taskAssignArray, true, false);

       // Update the schedule for the project
       ag.scheduleUpdatedRTN(companyKey, userKey, projectKey, "");
       // The response object is converted only after logging and notification succeed, so an
       // exception in those steps yields a 500 with no reassignment entry.
       reassignment = (ASObject)getArrayListFromDataTable(errorTable, getKeyIgnoreList(errorTable), null)[0];
     }

     // Build response
     ((Hashtable)this.data).Add("reassignment", reassignment);
     writeToLog("ReassignTask: Method completed successfully");
   }
   catch (Exception err)
   {
     writeToLog("ReassignTask: Exception caught - " + err.GetType().Name + ": " + err.Message);
     writeToLog("ReassignTask: StackTrace - " + err.StackTrace);
     appendError("Unknown error: " + err.Message, "", 500);
   }
 }

      /// <summary>
      /// Executes spApiAIAddUpdateProject - adds a new project or updates an existing project's core fields.
      /// </summary>
      void addUpdateProject()
      {
       try
       {
        writeToLog("AddUpdateProject: Method started");

        if (parms == null || ((Hashtable)parms)["array"] == null)
        {
         writeToLog("AddUpdateProject: Request body is null, returning BAD_REQUEST");
         appendError("Request body is required.", "", 400);
         return;
        }

        Hashtable projectParms = null;
        object[] rawArray = ((Hashtable)parms)["array"] as object[];

        if (rawArray != null && rawArray.Length > 0)
        {
         projectParms = rawArray[0] as Hashtable;
        }
        else
        {
         ArrayList arrayList = ((Hashtable)parms)["array"] as ArrayList;
         if (arrayList != null && arrayList.Count > 0)
         {
          projectParms = arrayList[0] as Hashtable;
         }
        }

        if (projectParms == null)
        {
         writeToLog("AddUpdateProject: Project object is invalid or empty array, returning BAD_REQUEST");
         appendError("Request body must be a valid project object.", "", 400);
         return;
        }

        writeToLog("AddUpdateProject: Project object received");

        string projectName = u.OverrideBlank(projectParms["projectName"]);
        string client = u.OverrideBlank(projectParms["client"]);
        string projectNumber = u.OverrideBlank(projectParms["projectNumber"]);
        string projectStatusID = u.OverrideBlank(projectParms["projectStatusID"]);
        string projectTypeName = u.OverrideBlank(projectParms["projectTypeName"]);
        string clientDivisionID = u.OverrideBlank(projectParms["clientDivisionID"]);
        string clientProductID = u.OverrideBlank(projectParms["clientProductID"]);
        string officeID = u.OverrideBlank(projectParms["officeID"]);
        string glCompanyID = u.OverrideBlank(projectParms["glCompanyID"]);
        string classID = u.OverrideBlank(projectParms["classID"]);
        string copyProjectNumber = u.OverrideBlank(projectParms["copyProjectNumber"]);
        // These long values are cast to byte, so in the default unchecked context only the low 8
        // bits survive: 257 becomes 1. copyEstimate defaults to 1, while template and opportunity
        // default to 0.
        byte copyEstimate = (byte)u.OverrideBlank(projectParms["copyEstimate"], (long)1);
        string estimateInternalApproverUserID = u.OverrideBlank(projectParms["estimateInternalApproverUserID"]);
        string accountManager = u.OverrideBlank(projectParms["accountManager"]);
        string teamName = u.OverrideBlank(projectParms["teamName"]);
        string leadID = u.OverrideBlank(projectParms["leadID"]);
        string projectColor = u.OverrideBlank(projectParms["projectColor"]);
        string modelYear = u.OverrideBlank(projectParms["modelYear"]);
        string campaignID = u.OverrideBlank(projectParms["campaignID"]);
        byte template = (byte)u.OverrideBlank(projectParms["template"], (long)0);
        byte opportunity = (byte)u.OverrideBlank(projectParms["opportunity"], (long)0);
        string projectManager = u.OverrideBlank(projectParms["projectManager"]);
        int doNotCopyAssignments = (int)u.OverrideBlank(projectParms["doNotCopyAssignments"], (long)0);

        writeToLog("AddUpdateProject: Parameters - projectName='" + projectName + "', client='" + client + "', projectNumber='" + projectNumber + "'");

        // Every text field goes through u.DBValue, and the byte and int flags are widened back to
        // long before being sent.
        d.RemoveParameters(false);
        d.AddParameter("@CompanyKey", companyKey);
        d.AddParameter("@UserKey", userKey);
        d.AddParameter("@ProjectName", u.DBValue(projectName));
        d.AddParameter("@Client", u.DBValue(client));
        d.AddParameter("@ProjectNumber", u.DBValue(projectNumber));
        d.AddParameter("@ProjectStatusID", u.DBValue(projectStatusID));
        d.AddParameter("@ProjectTypeName", u.DBValue(projectTypeName));
        d.AddParameter("@ClientDivisionID", u.DBValue(clientDivisionID));
        d.AddParameter("@ClientProductID", u.DBValue(clientProductID));
        d.AddParameter("@OfficeID", u.DBValue(officeID));
        d.AddParameter("@GLCompanyID", u.DBValue(glCompanyID));
        d.AddParameter("@ClassID", u.DBValue(classID));
        d.AddParameter("@CopyProjectNumber", u.DBValue(copyProjectNumber));
        d.AddParameter("@CopyEstimate", (long)copyEstimate);
        d.AddParameter("@EstimateInternalApproverUserID", u.DBValue(estimateInternalApproverUserID));
        d.AddParameter("@AccountManager", u.DBValue(accountManager));
        d.AddParameter("@TeamName", u.DBValue(teamName));
        d.AddParameter("@LeadID", u.DBValue(leadID));
        d.AddParameter("@ProjectColor", u.DBValue(projectColor));
        d.AddParameter("@ModelYear", u.DBValue(modelYear));
        d.AddParameter("@CampaignID", u.DBValue(campaignID));
        d.AddParameter("@Template", (long)template);
        d.AddParameter("@Opportunity", (long)opportunity);
        d.AddParameter("@ProjectManager", u.DBValue(projectManager));
        d.AddParameter("@DoNotCopyAssignments", (long)doNotCopyAssignments);

        writeToLog("AddUpdateProject: Executing spApiAIAddUpdateProject");
        // Possible result layouts are [errors], [project, changes?] or [warnings, project,
        // changes?]. The code below tells them apart by their columns.
        var ds = d.ExecuteDataset("spApiAIAddUpdateProject");

        if (ds == null || ds.Tables.Count == 0)
        {
         writeToLog("AddUpdateProject: No response from database, returning INTERNAL_SERVER_ERROR");
         appendError("No response from database.", "", 500);
         return;
        }

        writeToLog(string.Format("AddUpdateProject: ExecuteDataset returned {0} tables", ds.Tables.Count));

        System.Data.DataTable firstTable = ds.Tables[0];

        // Table[0] holds errors when an error occurred
        if (AItableErrorsExist(firstTable))
        {
         writeToLog(string.Format("AddUpdateProject: Errors found in first table ({0} rows)", firstTable.Rows.Count));
         return;
        }

        // Determine which table holds the project result.
        // If Table[0] is a warning table (errorType present but no projectKey) and more tables follow,
        // skip to the next table as the project result.
        int projectTableIdx = 0;
        // Table 0 counts as a warning table only when it has errorType, lacks projectKey and is
        // followed by another table. Example: [warnings, project, changes] gives project index 1
        // and changes index 2, while [project, changes] gives 0 and 1.
        bool isWarningTable = firstTable.Columns.Contains("errorType") && !firstTable.Columns.Contains("projectKey") && ds.Tables.Count > 1;
        ArrayList warnings = null;
        if (isWarningTable)
        {
         projectTableIdx = 1;
         // An empty warning table still moves the project index to 1 but adds no warnings entry.
         if (firstTable.Rows.Count > 0)
         {
          // Warnings are converted with a null ignore list, unlike the project row below.
          warnings = getArrayListFromDataTable(firstTable, null, null);
          ((Hashtable)this.data).Add("warnings", warnings);
          writeToLog(string.Format("AddUpdateProject: Added {0} warnings to response", warnings.Count));
         }
        }

        if (ds.Tables.Count <= projectTableIdx)
        {
         writeToLog("AddUpdateProject: Project result table missing, returning INTERNAL_SERVER_ERROR");
         appendError("No response from database.", "", 500);
         return;
        }

        System.Data.DataTable projectTable = ds.Tables[projectTableIdx];
        // An empty project table after a clean error check is treated as a failed operation and
        // reported as a 500.
        if (projectTable == null || projectTable.Rows.Count == 0)
        {
         writeToLog("AddUpdateProject: No project returned, returning INTERNAL_SERVER_ERROR");
         appendError("Project operation failed — no result returned.", "", 500);
         return;
        }

        ASObject projectAsObj = (ASObject)getArrayListFromDataTable(projectTable, getKeyIgnoreList(projectTable), null)[0];
        // wasUpdated is true only when the column equals 1; any other value, including a blank
        // read as 0, leaves the changes table unread.
        bool wasUpdated = (u.OverrideBlank(projectAsObj["wasUpdated"], (long)0) == 1L);
        writeToLog(string.Format("AddUpdateProject: Project result - projectKey={0}, wasUpdated={1}",
         projectAsObj["projectKey"], wasUpdated));

        // Table[projectTableIdx+1] is the changes table — only used when wasUpdated = 1 and changes were found
        ArrayList changes = null;
        int changesTableIdx = projectTableIdx + 1;
        // Changes are read only for updates, and only if the next table exists and has rows.
        // Otherwise the response carries project, plus any warnings, without a changes entry.
        if (wasUpdated && ds.Tables.Count > changesTableIdx && ds.Tables[changesTableIdx].Rows.Count > 0)
        {
         changes = getArrayListFromDataTable(ds.Tables[changesTableIdx], getKeyIgnoreList(ds.Tables[changesTableIdx]), null);
        writeToLog(string.Format("AddUpdateProject: Found {0} changes in table {1}", changes.Count, changesTableIdx));
       }

       ((Hashtable)this.data).Add("project", projectAsObj);
       if (changes != null && changes.Count > 0) ((Hashtable)this.data).Add("changes", changes);
       writeToLog("AddUpdateProject: Method completed successfully");
      }
      catch (Exception err)
      {
       writeToLog("AddUpdateProject: Exception caught - " + err.GetType().Name + ": " + err.Message);
       writeToLog("AddUpdateProject: StackTrace - " + err.StackTrace);
       appendError("Unknown error: " + err.Message, "", 500);
      }
     }

  /// <summary>
  /// Put handler - not implemented by this module
  /// </summary>
  public override void putHandler()
  {
      // This API does not implement put tasks.
      responseInvalid();
  }

  /// <summary>
  /// Delete handler - not implemented by this module
  /// </summary>
  public override void deleteHandler()
  {
      // This API does not implement delete tasks.
      responseInvalid();
  }
 }
}
