/*
 * Implements four MCP tool handlers on the partial MCPHandler class: one reassigns a task between
 * users, and three list, describe or save spec sheets attached to an entity. Handlers that take
 * inputs read them from the args hashtable and return an error result for a blank required value
 * before any database call. Each handler then runs one stored procedure, passing companyKey and
 * userKey first. The procedure's first table is checked for errors, and a data table is picked
 * from the result set. Rows are shaped into ASObject and ArrayList results and wrapped with
 * ToolSuccessResult or ToolErrorResult. An exception inside a handler's try block is logged with
 * its stack trace and returned as an internal-error result.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Framework.BusinessObjects;

namespace WJAPI.API {
    public partial class MCPHandler : APIBase {
        // ════════════════════════════════════════════════════════════════════
        // TOOL IMPLEMENTATIONS — TASK LIST
        // ════════════════════════════════════════════════════════════════════

        // ── Write tools ────────────────────────────────────────────────────

        private string ToolReassignTask( object id, ASObject args ) {
            // Reassigns one task in projectNumber from fromUser to toUser through
            // spApiAIReassignTask. It then logs a 'Task Reassigned' event, notifies the new
            // assignee when one is returned, and responds with the task row plus any warnings.
            try {
                writeToLog( "ToolReassignTask: Method started" );

                string projectNumber = u.OverrideBlank( ((Hashtable)args)["projectNumber"] );
                string taskID        = u.OverrideBlank( ((Hashtable)args)["taskID"] );
                string fromUser      = u.OverrideBlank( ((Hashtable)args)["fromUser"] );
                string toUser        = u.OverrideBlank( ((Hashtable)args)["toUser"] );

                writeToLog( $"ToolReassignTask: Parameters - projectNumber='{projectNumber}', taskID='{taskID}', fromUser='{fromUser}', toUser='{toUser}'" );
                // The checks run in this order and stop at the first blank value. For example,
                // with both projectNumber and taskID blank, only the projectNumber message is
                // returned.
                if (projectNumber.Length == 0) { writeToLog("ToolReassignTask: projectNumber is required");   return ToolErrorResult(id, "projectNumber is required."); }
                if (taskID.Length == 0)        { writeToLog("ToolReassignTask: taskID is required");          return ToolErrorResult(id, "taskID is required."); }
                if (fromUser.Length == 0)       { writeToLog("ToolReassignTask: fromUser is required");        return ToolErrorResult(id, "fromUser is required."); }
                if (toUser.Length == 0)         { writeToLog("ToolReassignTask: toUser is required");          return ToolErrorResult(id, "toUser is required."); }

                // companyKey and userKey come from the handler's fields rather than from args; the
                // four caller values follow them.
                d.RemoveParameters( false );
                d.AddParameter( "@CompanyKey",    companyKey,     0, 0 );
                d.AddParameter( "@UserKey",       userKey,        0, 0 );
                d.AddParameter( "@ProjectNumber", projectNumber,  0, 0 );
                d.AddParameter( "@TaskID",        taskID,         0, 0 );
                d.AddParameter( "@FromUser",      fromUser,       0, 0 );
                d.AddParameter( "@ToUser",        toUser,         0, 0 );

                writeToLog( "ToolReassignTask: Executing spApiAIReassignTask" );
                DataSet ds = d.ExecuteDataset( "spApiAIReassignTask" );
                // The ?. and ?? operators keep this log line from throwing when ds is null; that
                // case is rejected just below.
                writeToLog( $"ToolReassignTask: ExecuteDataset returned {ds?.Tables.Count ?? 0} tables" );

                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolReassignTask: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }
                DataTable dt = ds.Tables[0];
                DataTable resultDT;
                // The first table is tested for errors before any result is read, so a failed
                // reassignment returns early with no event logged and no notification sent.
                if (AItableErrorsExist(dt)) {
                    string msg = getCombinedErrorMessage("Reassign task failed.");
                    writeToLog($"ToolReassignTask: Error in result table - {msg}");
                    return ToolErrorResult(id, msg);
                }

                // The procedure may put a status table with an errorType column ahead of the data.
                // For example, two tables with errorType in the first gives resultDT = Tables[1].
                // A single table without errorType gives resultDT = Tables[0].
                bool hasErrorType = dt.Columns.Contains("errorType");
                resultDT = hasErrorType && ds.Tables.Count > 1 ? ds.Tables[1] : dt;

                // An empty result table is reported as a failure even when no error rows came
                // back, because there is no task row to return or notify about.
                if (resultDT.Rows.Count == 0) {
                    writeToLog("ToolReassignTask: Reassign task failed - no result returned");
                    return ToolErrorResult(id, "Reassign task failed — no result returned.");
                }
                DataRow resultRow = resultDT.Rows[0];

                // These keys are read as longs for the event log and the notification. A toUserKey
                // that comes back as 0 skips the notification below.
                long   outProjectKey = u.OverrideBlank( resultRow["projectKey"],  0L, "" );
                long   taskKey       = u.OverrideBlank( resultRow["taskKey"],       0L, "" );
                long   toUserKey     = u.OverrideBlank( resultRow["toUserKey"],     0L, "" );
                // Key columns named by getKeyIgnoreList are passed to the conversion, and only the
                // first converted row is kept as the task object. Its userEmail and culture values
                // feed the notification.
                object rows          = McpGetRows( resultDT, getKeyIgnoreList( resultDT ) );
                ASObject taskObject  = (ASObject)((ArrayList)rows)[0];

                // The event is logged against the project key returned by the procedure, not the
                // input projectNumber. Because it is written before the notification, the event
                // stays recorded if the notification then throws into the catch below.
                dw.LogEvent( companyKey, userKey, "Project", outProjectKey, "Task Reassigned", taskKey,
                    $"Task {taskID} reassigned from {fromUser} to {toUser} via MCP", projectNumber, "", 0 );

                // A notification is sent only for a positive assignee key. The single task key is
                // passed as a one-element object array built from arr.
                if (toUserKey > 0) {
                    ArrayList arr = new ArrayList{ taskKey };
                    Notifications.sendAssignmentNotification( outProjectKey, toUserKey, userKey,
                        u.OverrideBlank( ((Hashtable)taskObject)["userEmail"] ),
                        (int)u.OverrideBlank( ((Hashtable)taskObject)["culture"], 0L, "" ), companyKey, arr.ToArray(), true, false );
                }

                var resultObj = new ASObject();
                // Warnings are attached only when the first table has an errorType column and at
                // least one row. Passing null as the ignore list passes all of that table's
                // columns through.
                if (hasErrorType && dt.Rows.Count > 0) resultObj.Add("warnings", McpGetRows(dt, null));
                resultObj.Add("task", taskObject);

                writeToLog( $"ToolReassignTask: Task reassigned successfully - taskKey={taskKey}, toUserKey={toUserKey}" );
                return ToolSuccessResult(id, resultObj);
            } catch (Exception ex) {
                writeToLog( $"ToolReassignTask: Exception - {ex.GetType().Name}: {ex.Message}" );
                writeToLog( $"ToolReassignTask: StackTrace - {ex.StackTrace}" );
                return ToolErrorResult(id, $"Internal error: {ex.Message}");
            }
        }

        // ════════════════════════════════════════════════════════════════════
        // TOOL IMPLEMENTATIONS — SPEC SHEETS
        // ════════════════════════════════════════════════════════════════════

        private string ToolGetSpecSheets( object id, ASObject args ) {
            // Lists the spec sheets attached to the entity given by entity and entityNumber
            // through spApiAISpecSheetGetList. The rows are returned with a table display hint and
            // a summary message.
            try {
                writeToLog("ToolGetSpecSheets: Method started");
                string entity      = u.OverrideBlank( ((Hashtable)args)["entity"] );
                string entityNumber = u.OverrideBlank( ((Hashtable)args)["entityNumber"] );
                writeToLog( $"ToolGetSpecSheets: Parameters - entity='{entity}', entityNumber='{entityNumber}'" );

                if (entity.Length == 0) { writeToLog("ToolGetSpecSheets: entity is required");       return ToolErrorResult(id, "entity is required."); }
                if (entityNumber.Length == 0) { writeToLog("ToolGetSpecSheets: entityNumber is required"); return ToolErrorResult(id, "entityNumber is required."); }

                d.RemoveParameters( false );
                d.AddParameter( "@CompanyKey",   companyKey, 0, 0 );
                d.AddParameter( "@UserKey",      userKey,    0, 0 );
                d.AddParameter( "@Entity",       entity,     0, 0 );
                d.AddParameter( "@EntityNumber", entityNumber, 0, 0 );
                writeToLog("ToolGetSpecSheets: Executing spApiAISpecSheetGetList");
                DataSet ds = d.ExecuteDataset( "spApiAISpecSheetGetList" );
                // dt is null when no table came back. That null goes to AItableErrorsExist instead
                // of being rejected up front, and the later steps treat a null data table as zero
                // rows.
                DataTable dt = ds != null && ds.Tables.Count > 0 ? ds.Tables[0] : null;

                if (AItableErrorsExist(dt)) {
                    string msg = getCombinedErrorMessage("Error retrieving spec sheets.");
                    writeToLog($"ToolGetSpecSheets: Error in result table - {msg}");
                    return ToolErrorResult(id, msg);
                }
                // Here the data table is chosen by table count alone: table 1 when present,
                // otherwise table 0. No errorType column is checked, unlike in ToolReassignTask.
                DataTable data = ds != null && ds.Tables.Count > 1 ? ds.Tables[1] : dt;
                int rowCount = data?.Rows.Count ?? 0;
                writeToLog($"ToolGetSpecSheets: ExecuteDataset returned {rowCount} rows");
                var resultObj = new ASObject();
                // An empty or missing data table yields an empty ArrayList rather than null, so
                // specSheets is present in every success result of this method.
                resultObj.Add("specSheets", data != null && data.Rows.Count > 0 ? McpGetRows(data, getKeyIgnoreList(data)) : new ArrayList());
                // The column and field keys name fields of the specSheets rows. If the procedure
                // renames a column, the matching key here must change too.
                var dispSpec = makeListDisplay(null, null,
                    new[] {
                        makeColumn("specID",      "ID"),
                        makeColumn("subject",     "Subject"),
                        makeColumn("version",     "Version"),
                        makeColumn("status",      "Status"),
                        makeColumn("draftMode",   "Draft"),
                        makeColumn("createdByDate","Created"),
                        makeColumn("dateUpdated", "Updated")
                    },
                    new[] { makeField("description", "Description") },
                    "Render spec sheets as a table sorted by displayOrder then subject. Show columns: ID, Subject, Version, Status, Draft, Created, Updated. If description is non-empty, show it as an indented line below the row. If no spec sheets are found, say 'No spec sheets found for this entity.'" );
                // For example, 3 rows for entity 'Item' and number 'A-1' gives "Retrieved 3 spec
                // sheet(s) for Item 'A-1'."
                string specMsg = rowCount > 0
                    ? $"Retrieved {rowCount} spec sheet(s) for {entity} '{entityNumber}'."
                    : $"No spec sheets found for {entity} '{entityNumber}'.";
                writeToLog($"ToolGetSpecSheets: Returning {rowCount} spec sheets");
                return ToolSuccessResult(id, resultObj, specMsg, dispSpec);
            } catch (Exception ex) {
                writeToLog( $"ToolGetSpecSheets: Exception - {ex.GetType().Name}: {ex.Message}" );
                writeToLog( $"ToolGetSpecSheets: StackTrace - {ex.StackTrace}" );
                return ToolErrorResult(id, $"Internal error: {ex.Message}");
            }
        }

        /// <summary>
        /// Lists the company's spec sheet templates and their field definitions through
        /// spApiAISpecSheetTemplateGetList; args is not read. Table 0 carries errors, table 1 the
        /// field sets and table 2 their fields. Fields are grouped by fieldSetKey first, then
        /// attached to the sets in table 1's row order.
        /// </summary>
        private string ToolGetSpecSheetTemplates( object id, ASObject args ) {
            try {
                writeToLog("ToolGetSpecSheetTemplates: Method started");
                d.RemoveParameters( false );
                d.AddParameter( "@CompanyKey", companyKey, 0, 0 );
                d.AddParameter( "@UserKey",    userKey,    0, 0 );
                writeToLog("ToolGetSpecSheetTemplates: Executing spApiAISpecSheetTemplateGetList");
                DataSet ds = d.ExecuteDataset( "spApiAISpecSheetTemplateGetList" );

                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolGetSpecSheetTemplates: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }
                DataTable dt = ds.Tables[0];
                if (AItableErrorsExist(dt)) {
                    string msg = getCombinedErrorMessage("An error occurred retrieving spec sheet templates.");
                    writeToLog($"ToolGetSpecSheetTemplates: Error - {msg}");
                    return ToolErrorResult(id, msg);
                }

                var result = new ArrayList();
                // With fewer than three tables the template list stays empty, and the success
                // message says no templates are configured.
                if (ds.Tables.Count >= 3) {
                    DataTable fieldSetDT = ds.Tables[1];
                    DataTable fieldsDT   = ds.Tables[2];
                    // fieldsMap is keyed by the plain long fieldSetKey so that lookups from the
                    // field-set loop match. Keys are encrypted only when written into the output
                    // objects.
                    var fieldsMap = new Hashtable();
                    foreach (DataRow row in fieldsDT.Rows) {
                        long keyFieldSet = u.OverrideBlank( row["fieldSetKey"], 0L, "" );
                        // A list is created the first time a field set key is seen. Within each
                        // set, fields therefore keep the row order of table 2.
                        if (!fieldsMap.ContainsKey( keyFieldSet )) fieldsMap[keyFieldSet] = new ArrayList();
                        long displayType = u.OverrideBlank( row["displayType"], 0L, "" );
                        var fieldObj = new ASObject();
                        // Database keys leave this method only as encrypted strings, both here and
                        // for fieldSetKey below; displayType stays a plain number.
                        fieldObj.Add("fieldDefKey",      Encrypt( u.OverrideBlank( row["fieldDefKey"], 0L, "" ).ToString() ));
                        fieldObj.Add("fieldName",        u.OverrideBlank( row["fieldName"] ));
                        fieldObj.Add("caption",          u.OverrideBlank( row["caption"] ));
                        fieldObj.Add("hint",             u.OverrideBlank( row["hint"] ));
                        fieldObj.Add("displayType",      displayType);
                        fieldObj.Add("displayTypeName",  u.OverrideBlank( row["displayTypeName"] ));
                        // required is true only when the stored value is exactly 1; any other
                        // value gives false.
                        fieldObj.Add("required",         u.OverrideBlank( row["required"], 0L, "" ) == 1L);
                        fieldObj.Add("defaultValue",     u.OverrideBlank( row["defaultValue"] ));
                        fieldObj.Add("displayOrder",     u.OverrideBlank( row["displayOrder"], 0L, "" ));
                        // Pipe-separated options for choice-type fields
                        if (displayType == 6 || displayType == 7 || displayType == 10 || displayType == 13) {
                            // For the listed displayType values, valueList is split on '|', each
                            // piece is trimmed and empty pieces are dropped. For example, 'Red|
                            // Blue||Green ' gives [Red, Blue, Green]. Other display types get no
                            // options key at all.
                            string rawList = u.OverrideBlank( row["valueList"] );
                            var opts = new ArrayList();
                            foreach (string o in rawList.Split( '|' )) {
                                string trimmed = o.Trim();
                                if (trimmed.Length > 0) opts.Add( trimmed );
                            }
                            fieldObj.Add("options", opts);
                        }
                        ((ArrayList)fieldsMap[keyFieldSet]).Add( fieldObj );
                    }
                    // Field sets with no rows in table 2 still appear with an empty fields list.
                    // Fields whose fieldSetKey matches no row in table 1 are left out of the
                    // output.
                    foreach (DataRow row in fieldSetDT.Rows) {
                        long keyFieldSet = u.OverrideBlank( row["fieldSetKey"], 0L, "" );
                        var o = new ASObject();
                        o.Add("fieldSetKey",   Encrypt( keyFieldSet.ToString() ));
                        o.Add("fieldSetName",  u.OverrideBlank( row["fieldSetName"] ));
                        o.Add("fsid",          u.OverrideBlank( row["fsid"] ));
                        o.Add("fields",        fieldsMap.ContainsKey( keyFieldSet ) ? (ArrayList)fieldsMap[keyFieldSet] : new ArrayList());
                        result.Add( o );
                    }
                }

                var obj = new ASObject();
                obj.Add("templates", result);
                // The columns and the nested fields entry name keys of the template objects built
                // above.
                var dispTemplates = makeListDisplay(null, null,
                    new[] { makeColumn("fieldSetName", "Template"), makeColumn("fsid", "ID Prefix") },
                    new[] { makeField("fields", "Fields") },
                    "Render each spec sheet template as a card or section titled by fieldSetName. Under each, list its fields (caption, displayTypeName, required) in displayOrder. For fields that have a non-empty 'options' array, show the available choices. If there are no templates, say 'No spec sheet templates are configured for this company.'" );
                // The count is the number of field sets. For example, two sets give "Retrieved 2
                // spec sheet template(s)."
                string templateMsg = result.Count > 0
                    ? $"Retrieved {result.Count} spec sheet template(s)."
                    : "No spec sheet templates are configured for this company.";
                writeToLog($"ToolGetSpecSheetTemplates: Returning {result.Count} templates");
                return ToolSuccessResult(id, obj, templateMsg, dispTemplates);
            } catch (Exception ex) {
                writeToLog( $"ToolGetSpecSheetTemplates: Exception - {ex.GetType().Name}: {ex.Message}" );
                writeToLog( $"ToolGetSpecSheetTemplates: StackTrace - {ex.StackTrace}" );
                return ToolErrorResult(id, $"Internal error: {ex.Message}");
            }
        }

        /// <summary>
        /// Adds or updates a spec sheet on an entity through spApiAIAddUpdateSpecSheet. If fields
        /// were supplied, it then writes their values into the sheet's custom field record through
        /// CFManager. specSheetType selects an add and specSheetID selects an update; exactly one
        /// of them must be given.
        /// </summary>
        private string ToolAddUpdateSpecSheet( object id, ASObject args ) {
            try {
                writeToLog("ToolAddUpdateSpecSheet: Method started");
                string entity       = u.OverrideBlank( ((Hashtable)args)["entity"] );
                string entityNumber = u.OverrideBlank( ((Hashtable)args)["entityNumber"] );
                string specSheetType = u.OverrideBlank( ((Hashtable)args)["specSheetType"] );
                string specSheetID  = u.OverrideBlank( ((Hashtable)args)["specSheetID"] );
                string subject      = u.OverrideBlank( ((Hashtable)args)["subject"] );
                string description  = u.OverrideBlank( ((Hashtable)args)["description"] );
                // -1 is used both as the fallback here and as the second DBValue argument for
                // @DraftMode, so the two calls rely on the same value.
                int    draftMode    = (int)u.OverrideBlank( ((Hashtable)args)["draftMode"], -1L, "" );
                writeToLog($"ToolAddUpdateSpecSheet: Parameters - entity='{entity}', entityNumber='{entityNumber}', specSheetType='{specSheetType}', specSheetID='{specSheetID}'");

                // These checks return without logging, unlike the other handlers. For example,
                // specSheetType alone with no subject fails at the subject check, while an update
                // with only specSheetID passes without a subject.
                if (entity.Length == 0) return ToolErrorResult(id, "entity is required.");
                if (entityNumber.Length == 0) return ToolErrorResult(id, "entityNumber is required.");
                if (specSheetType.Length == 0 && specSheetID.Length == 0) return ToolErrorResult(id, "Either specSheetType (to add a new spec sheet) or specSheetID (to update an existing one) is required.");
                if (specSheetType.Length > 0 && specSheetID.Length > 0) return ToolErrorResult(id, "Provide only one of specSheetType or specSheetID, not both — specSheetType adds a new spec sheet, specSheetID updates an existing one.");
                if (specSheetID.Length == 0 && subject.Length == 0) return ToolErrorResult(id, "subject is required when adding a new spec sheet (specSheetType was provided without a subject).");

                // Build the semicolon-separated list of field names for @FieldNames
                var fields = ((Hashtable)args)["fields"] as Array;
                // fieldNamesList stays null when no fields, or only nameless ones, are given.
                // Otherwise the names are joined with ';', so fields named Color and Size give
                // 'Color;Size'. Names are sent with their case unchanged; the caption match below
                // lower-cases them.
                string fieldNamesList = null;
                if (fields != null && fields.Length > 0) {
                    var names = new ArrayList();
                    foreach (Hashtable f in fields) {
                        string fName = u.OverrideBlank( f["name"] );
                        if (fName.Length > 0) names.Add( fName );
                    }
                    if (names.Count > 0) fieldNamesList = string.Join( ";", (string[])names.ToArray( typeof( string ) ) );
                }

                // The optional values go through DBValue, while the keys, entity and entityNumber
                // are passed directly.
                d.RemoveParameters( false );
                d.AddParameter( "@CompanyKey",   companyKey,                      0, 0 );
                d.AddParameter( "@UserKey",      userKey,                         0, 0 );
                d.AddParameter( "@Entity",       entity,                          0, 0 );
                d.AddParameter( "@EntityNumber", entityNumber,                    0, 0 );
                d.AddParameter( "@SpecSheetType", u.DBValue( specSheetType ),     0, 0 );
                d.AddParameter( "@SpecSheetID",  u.DBValue( specSheetID ),        0, 0 );
                d.AddParameter( "@Subject",      u.DBValue( subject ),            0, 0 );
                d.AddParameter( "@Description",  u.DBValue( description ),        0, 0 );
                d.AddParameter( "@DraftMode",    u.DBValue( (long)draftMode, -1L), 0, 0 );
                d.AddParameter( "@FieldNames",   u.DBValue( fieldNamesList ),     0, 0 );
                writeToLog("ToolAddUpdateSpecSheet: Executing spApiAIAddUpdateSpecSheet");
                DataSet ds = d.ExecuteDataset( "spApiAIAddUpdateSpecSheet" );

                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolAddUpdateSpecSheet: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }
                DataTable dt = ds.Tables[0];
                if (AItableErrorsExist(dt)) {
                    string msg = getCombinedErrorMessage("An error occurred saving the spec sheet.");
                    writeToLog($"ToolAddUpdateSpecSheet: Error - {msg}");
                    return ToolErrorResult(id, msg);
                }
                // A lone table is not used as the result here. Without a second table that has a
                // row, the save is reported as failed even if table 0 raised no errors.
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0) {
                    writeToLog("ToolAddUpdateSpecSheet: Spec sheet result table missing");
                    return ToolErrorResult(id, "Spec sheet operation failed — no result returned.");
                }

                // Rows left in table 0 after the error check are returned as warnings.
                var warnings = dt.Rows.Count > 0 ? McpGetRows(dt, null) : null;
                DataRow specRow = ds.Tables[1].Rows[0];
                long outSpecSheetKey  = u.OverrideBlank( specRow["specSheetKey"], 0L, "" );
                long outFieldSetKey   = u.OverrideBlank( specRow["fieldSetKey"],  0L, "" );
                long outCustomFieldKey = u.OverrideBlank( specRow["customFieldKey"], 0L, "" );
                // wasUpdated comes from the procedure, not from which argument was given. It
                // drives both the 'updated'/'added' wording and the display section title.
                bool wasUpdated       = u.OverrideBlank( specRow["wasUpdated"], 0L, "" ) == 1L;

                var fieldWarnings = new ArrayList();
                var fieldsSaved   = new ArrayList();
                // Custom field values are written only after the procedure has returned the
                // sheet's fieldSetKey, customFieldKey and specSheetKey, since CFManager's load and
                // save calls take those keys.
                if (fields != null && fields.Length > 0) {
                    // Map lower-case field captions to their field def keys (case-insensitive lookup).
                    CFManager cfManager = new CFManager();
                    // loadResult is read as a hashtable with a fields array of definitions and a
                    // values object. If either is missing, the supplied fields are neither saved
                    // nor reported in fieldWarnings.
                    ASObject loadResult = cfManager.loadCF( outFieldSetKey, outCustomFieldKey, false, (int)userKey, "", false, 0 );
                    Array fieldDefs  = ((Hashtable)loadResult)["fields"] as Array;
                    ASObject cfValues = ((Hashtable)loadResult)["values"] as ASObject;
                    if (fieldDefs != null && cfValues != null) {
                        // keyMap maps lower-cased Caption to FieldDefKey, so input names match
                        // captions regardless of case. For example, 'Finish Color' and 'finish
                        // color' hit the same definition. When two captions differ only by case,
                        // the later one wins.
                        var keyMap = new Hashtable();
                        foreach (ASObject fd in fieldDefs) {
                            keyMap[ u.OverrideBlank( ((Hashtable)fd)["Caption"] ).ToLower() ] = ((Hashtable)fd)["FieldDefKey"];
                        }
                        foreach (Hashtable f in fields) {
                            string fName  = u.OverrideBlank( f["name"] ).ToLower();
                            string fValue = u.OverrideBlank( f["value"] );
                            // An unknown name adds a fieldWarnings entry that echoes the name as
                            // given, and processing moves on to the next field.
                            if (!keyMap.ContainsKey( fName )) {
                                ASObject fw = new ASObject();
                                fw.Add("field",   f["name"]);
                                fw.Add("message", $"Custom field '{f["name"]}' not found — skipped.");
                                fieldWarnings.Add( fw );
                                continue;
                            }
                            ((Hashtable)cfValues)["f" + keyMap[ fName ]?.ToString()] = fValue;
                            ASObject fs = new ASObject();
                            fs.Add("field", f["name"]);
                            fs.Add("value", fValue);
                            fieldsSaved.Add( fs );
                        }
                        // save runs once after all matched values are set, even when every name
                        // was unknown. Its returned key replaces outCustomFieldKey but is only
                        // logged, not returned to the caller.
                        outCustomFieldKey = cfManager.save( loadResult, "Spec", outSpecSheetKey, userKey );
                        writeToLog( $"ToolAddUpdateSpecSheet: Saved custom fields for specSheetKey={outSpecSheetKey}, customFieldKey={outCustomFieldKey}" );
                        // Append any CFManager warnings
                        if (cfManager.errors != null && cfManager.errors.Count > 0) {
                            // CFManager errors join fieldWarnings, with their entity used as the
                            // field label. They reach the caller alongside the skipped names
                            // instead of failing the call.
                            foreach (ASObject cfErr in cfManager.errors) {
                                ASObject fw = new ASObject();
                                fw.Add("field",   ((Hashtable)cfErr)["entity"]);
                                fw.Add("message", ((Hashtable)cfErr)["message"]);
                                fieldWarnings.Add( fw );
                            }
                        }
                    }
                }

                var resultObj = new ASObject();
                // Identifying values are copied from the procedure's row rather than from the
                // arguments. The optional lists below are added only when they are non-empty.
                resultObj.Add("specSheetID",     specRow["specSheetID"]);
                resultObj.Add("specSheetType",   specRow["specSheetType"]);
                resultObj.Add("entity",          specRow["entity"]);
                resultObj.Add("entityNumber",    specRow["entityNumber"]);
                resultObj.Add("subject",         specRow["subject"]);
                resultObj.Add("description",     u.OverrideBlank( specRow["description"] ));
                resultObj.Add("draftMode",       u.OverrideBlank( specRow["draftMode"], 0L, "" ));
                resultObj.Add("version",         u.OverrideBlank( specRow["version"], 0L, "" ));
                resultObj.Add("wasUpdated",      wasUpdated);
                if (fieldsSaved.Count > 0)   resultObj.Add("fieldsSaved",   fieldsSaved);
                if (fieldWarnings.Count > 0)  resultObj.Add("fieldWarnings", fieldWarnings);
                if (warnings != null && warnings.Count > 0) resultObj.Add("warnings", warnings);

                string saveLabel = wasUpdated ? "updated" : "added";
                // For example, an added sheet of type 'Finish' with ID 'SP-7' on entity 'Item'
                // number 'A-1' reads "Spec sheet added: Finish (SP-7) on Item 'A-1'."
                string saveMsg   = $"Spec sheet {saveLabel}: {u.OverrideBlank(specRow["specSheetType"])} ({u.OverrideBlank(specRow["specSheetID"])}) on {u.OverrideBlank(specRow["entity"])} '{u.OverrideBlank(specRow["entityNumber"])}'.";
                var saveDisplay = makeDetailDisplay(
                    new[] { makeSection("Spec Sheet " + (wasUpdated ? "Updated" : "Added"), new object[] {
                        makeField("specSheetID", "ID"),
                        makeField("specSheetType", "Type"),
                        makeField("subject", "Subject"),
                        makeField("description", "Description"),
                        makeField("entityNumber", "Attached To"),
                        makeField("version", "Version") }) },
                    "Render as a confirmation card. If fieldWarnings is present, list the skipped field names below it." );
                writeToLog($"ToolAddUpdateSpecSheet: {saveLabel} specSheetKey={outSpecSheetKey}");
                return ToolSuccessResult(id, resultObj, saveMsg, saveDisplay);
            } catch (Exception ex) {
                writeToLog( $"ToolAddUpdateSpecSheet: Exception - {ex.GetType().Name}: {ex.Message}" );
                writeToLog( $"ToolAddUpdateSpecSheet: StackTrace - {ex.StackTrace}" );
                return ToolErrorResult(id, $"Internal error: {ex.Message}");
            }
        }
    }
}
