/*
 * Decides which project automation rules apply to an event on a project and runs each matching
 * rule's actions against the database. handleEvent gets rules and their actions from one stored
 * procedure. It screens each rule through ruleConditionsMet, which checks trigger options first
 * and then every condition. It then sends each of that rule's actions through performAction to a
 * method for that action type. Those methods write through d and report to the shared response via
 * addActionItem and addError, and the start and end of each rule and action are logged. Project
 * rows are cached in projectData and day managers in blockoutDaysByOfficeKey for the life of the
 * instance, so later lookups reuse the first row read even after an action has changed the
 * project.
 */
using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;
using System.Data;
using System.Collections;
using System;
using System.Data.SqlClient;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web;
using System.Linq;
using System.Diagnostics;



namespace MELVOTRO.framework.commonObjects {
    /// <summary>
    /// Runs project-scoped rules on top of AutomationBase, which supplies d, f, u, ser, csu,
    /// response and the company, user and culture values used throughout.
    /// </summary>
    public class ProjectAutomation : AutomationBase {
        /// <summary>
        /// Cache of project DataRows keyed by project key, filled lazily by getProjectRow and never
        /// cleared.
        /// </summary>
        private ASObject projectData = new ASObject();
        /// <summary>
        /// Cache of DayMgr objects keyed by the office key as a string, filled by validProjectDate
        /// so idle days are loaded once per office.
        /// </summary>
        private ASObject blockoutDaysByOfficeKey = new ASObject();

        public ProjectAutomation(long companyKey, long userKey, string userEmail, int culture) : base(companyKey, userKey, userEmail, culture) {

        }

        /// <summary>
        /// Returns the cached row, fetching it on first use; when the fetch yields null the entry
        /// stays null, so a missing project is fetched again on every call.
        /// </summary>
        private DataRow getProjectRow(long projectKey)
        {
            if (projectData[projectKey] == null)
            {
                // The fetched value is stored before the null check, so a found row is reused by
                // every later helper in this instance.
                projectData[projectKey] = f.GetProjectRow(projectKey);
                if (projectData[projectKey] == null) { return null; }
            }
            return (DataRow)projectData[projectKey];
        }

        /// <summary>
        /// Empty string when the project row can't be found, so log text still builds without a
        /// null check.
        /// </summary>
        private string getProjectNumber(long projectKey)
        {
            DataRow dr = getProjectRow(projectKey);
            if (dr == null) { return ""; }
            return u.OverrideBlank(dr["ProjectNumber"]);
        }

        /// <summary>
        /// Same fallback as getProjectNumber: an empty string when no row exists.
        /// </summary>
        private string getProjectName(long projectKey)
        {
            DataRow dr = getProjectRow(projectKey);
            if (dr == null) { return ""; }
            return u.OverrideBlank(dr["ProjectName"]);
        }
        //----------- EXTERNAL FUNCTIONS -------------
        public override EventResponse handleEvent(string trigger, long projectKey, ASObject data)
        {
            // The base handler runs before response is touched here, and response is then tagged
            // with project scope and the raw event data.
            base.handleEvent(trigger, projectKey, data);
            response.scope = "project";
            response.setEventData("project", trigger, projectKey, data);

            // Wraps the raw event payload so the condition checks and actions can read newData,
            // originalData and otherData.
            EventData eventData = new EventData(data);

            //get the rules that match this event
            d.RemoveParameters(false);
            d.AddParameter("@ProjectKey", projectKey);
            d.AddParameter("@Event", trigger);
            // Expected result: table 0 holds the rules that match this project and event, and
            // table 1 holds the actions of those rules.
            DataSet ruleSet = d.ExecuteDataset("sptAutoRuleTargetGetProjectRules");
            // With fewer than two tables nothing can be matched, so one error is reported and no
            // rule runs.
            if (ruleSet.Tables.Count < 2)
            {
                addError("Error retrieving rule targets");
                return response;
            }

            DataTable ruleTable1 = ruleSet.Tables[0];
            // A DataView over the actions lets the RowFilter below narrow them to one rule at a
            // time without querying again.
            DataView ruleTable2 = new DataView(ruleSet.Tables[1]);

            if (ruleTable1.Rows.Count > 0)
            {
                //check to see if each rule is eligible to be run
                foreach (DataRow ruleRow in ruleTable1.Rows)
                {
                    // A RuleKey that is blank or 0 falls back to 0, and such rows are skipped
                    // without being reported to the response.
                    long ruleKey = u.OverrideBlank(ruleRow["RuleKey"], 0, "");
                    if (ruleKey > 0)
                    {
                        // Rules whose options or conditions fail are reported as not run (the else
                        // branch); passing ones are logged as one auto event holding all their
                        // actions.
                        if (ruleConditionsMet(projectKey, trigger, ruleRow, eventData))
                        {
                            response.addRuleItem(ruleKey);
                            // The auto event key is passed to every action so each action log
                            // entry nests under this rule's run.
                            long autoEventKey = logAutoEventStart(ruleKey);

                            // The filter is rebuilt for each rule; for rule 12 it reads "RuleKey =
                            // 12", so only that rule's actions are enumerated.
                            ruleTable2.RowFilter = "RuleKey = " + ruleKey.ToString();
                            foreach (DataRowView actionRow in ruleTable2)
                            {
                                //call the sub to run the actions
                                performAction(projectKey, actionRow, eventData, autoEventKey);
                            }
                            // Errors gathered while this rule's actions ran are written with the
                            // closing log entry.
                            logAutoEventEnd(autoEventKey, response.getErrorMessages(false));
                        }
                        else
                        {
                            response.addRuleItem(ruleKey, false);
                        }
                    }
                }
            }
            else
            {
                // Reached only when the procedure returned no rule rows at all, as opposed to
                // rules that ran and failed their conditions.
                response.noMatchingRules();
            }
            return response;
        }

        /// <summary>
        /// Two stages: the rule's Options must match the trigger's value, and then every entry in
        /// Conditions must hold; either stage is skipped when its column is empty.
        /// </summary>
        bool ruleConditionsMet(long projectKey, string trigger, DataRow rule, EventData eventData)
        {
            string opts = u.OverrideNull(rule["Options"]);
           
            // Options is a serialized array of objects with a "k" member; it is only deserialized
            // when present.
            if (opts.Length > 0)
            {
                List<ASObject> objectArray = ser.DeserializeArrayOfASObjects(opts);
                bool pass = false;
                long checkNum;
                switch (trigger)
                {
                    // Status triggers pass when any option's k equals the new value; options
                    // [{k:5},{k:7}] with newData 7 pass, with newData 3 fail.
                    case "status":
                    case "billingStatus":
                        checkNum = u.OverrideBlank(eventData.newData, 0, "");
                        foreach (ASObject inx in objectArray)
                        {
                            if (u.OverrideBlank(inx["k"], 0, "") == checkNum)
                            {
                                pass = true;
                            }
                        }
                        break;
                    // These triggers compare only the first option with the original value, so any
                    // further options are ignored and an empty array never passes.
                    case "cf":
                    case "specSheetAdded":
                        checkNum = u.OverrideBlank(eventData.originalData, 0, "");
                        if (objectArray.Count > 0)
                        {
                            if (u.OverrideBlank(objectArray[0]["k"], 0, "") == checkNum)
                            {
                                pass = true;
                            }
                        }
                        break;
                    // Any other trigger passes this stage whatever the options contain.
                    default:
                        pass = true;
                        break;
                }
                if (!pass) { return false; } //if the pass is false, no conditions need to be checked because it doesn't apply to the current trigger
            }

            // Conditions is one serialized object whose keys name condition types; unknown keys
            // have no case and never fail the rule.
            string conditions = u.OverrideNull(rule["Conditions"]);
            if (conditions.Length > 0)
            {
                // Entries are checked in turn and the loop stops at the first failing one, so
                // later conditions are not evaluated.
                ASObject condObject = ser.DeserializeObject(conditions);
                bool passConditions = true;
                foreach (DictionaryEntry key in condObject)
                {
                    string conditionKey = u.OverrideBlank(key.Key);
                    switch (conditionKey)
                    {
                        // Every listed user must be assigned to the project; a single missing user
                        // fails the rule.
                        case "assignedTo":
                            if (key.Value != null)
                            {
                                ASObject[] kValue;
                                // The list can arrive either as a typed ASObject array or as a
                                // plain object array, and the latter is converted before use.
                                if(key.Value.GetType() == typeof(ASObject[])) {
                                    kValue = (ASObject[]) key.Value;
                                } else {
                                    List<ASObject> kValue2 = csu.convertObjectArrayToASObjectArray((object[])key.Value);
                                    kValue = kValue2.ToArray();
                                }

                                if (kValue.Length > 0)
                                {
                                    d.RemoveParameters(false);
                                    d.AddParameter("@ProjectKey", projectKey);
                                    // Assignments are loaded once per assignedTo condition and
                                    // then searched in memory for each listed user.
                                    DataTable projectAssignments = d.ExecuteDataTable("sptTaskUserGetUsersForProject");

                                    foreach (ASObject obj in kValue)
                                    {
                                        // Entries whose value is blank or 0 fall back to 0 and are
                                        // skipped, so they never cause a failure.
                                        long checkAssignedUser = u.OverrideBlank(obj["value"], 0, "");
                                        if (checkAssignedUser > 0)
                                        {
                                            // DataTable.Select with a filter such as "UserKey = 9"
                                            // returns the matching rows; an empty result means
                                            // that user is not assigned.
                                            if (projectAssignments.Select("UserKey = " + checkAssignedUser.ToString()).Length == 0)
                                            {
                                                passConditions = false;
                                                break;
                                            }
                                        }
                                    }
                                }

                            }

                            break;
                        // Each entry pairs a key ("field") with a flag ("value"); only entries
                        // flagged 1 are tried, and the condition passes when any of them matches
                        // the project's own column.
                        case "projectStatus":
                        case "projectType":
                        case "billingStatus":
                        case "team":
                        case "office":
                            if (key.Value != null)
                            {
                                // The value is cast straight to an object array here, unlike
                                // assignedTo, which also accepts an ASObject array.
                                List<ASObject> kValue = csu.convertObjectArrayToASObjectArray((object[])key.Value);

                                bool anyValid = false;
                                foreach (ASObject atry in kValue)
                                {
                                    // Example: entries [{field:3,value:1},{field:4,value:0}] with
                                    // project TeamKey 4 fail, because the entry for 4 is not
                                    // flagged 1.
                                    if (u.OverrideBlank(atry["value"], 0, "") == 1)
                                    {
                                        if (validateProjectValue(projectKey, conditionKey, u.OverrideBlank(atry["field"], 0, "")))
                                        {
                                            anyValid = true;
                                            break;
                                        }
                                    }
                                }
                                // An empty list, or one with no entry flagged 1, also fails, since
                                // anyValid stays false.
                                if (!anyValid)
                                {
                                    passConditions = false;
                                }
                            }

                            break;
                        // Only the first entry is used: the project's custom field whose
                        // definition key is encoded in "field" must equal "value" as a string.
                        case "cf":
                            if (key.Value != null)
                            {
                                List<ASObject> cfkeys = csu.convertObjectArrayToASObjectArray((object[])key.Value);
                                if (cfkeys != null)
                                {
                                    DataRow projectRow = getProjectRow(projectKey);
                                    // A missing project row fails the condition, and the break
                                    // leaves the switch so the outer check ends the loop.
                                    if (projectRow == null) { passConditions = false; break; }


                                    GALTEVIO.Framework.CFManager cfm = new GALTEVIO.Framework.CFManager();
                                    // The project field set for this company is looked up, then
                                    // the project's stored values are loaded through its
                                    // CustomFieldKey.
                                    long fieldSetKey = cfm.getFieldSetKey("Project", companyKey);

                                    ASObject cfData = cfm.loadCF(fieldSetKey, u.OverrideNull(projectRow["CustomFieldKey"], 0), false, (int)userKey, "", false, 0);
                                    bool pass = false;
                                    if (cfData != null)
                                    {
                                        if (cfkeys.Count > 0)
                                        {
                                            ASObject option = cfkeys[0];
                                            if (option != null) { 
                                                string valueToCheck = u.OverrideBlank(option["value"]);
                                                string field = u.OverrideBlank(option["field"]);
                                                long fieldKey = 0;
                                                if (field.Length > 0)
                                                {
                                                    // The definition key is the second part after
                                                    // splitting on underscores; for example "cf_42"
                                                    // gives 42.
                                                    string[] splits = field.Split('_');
                                                    if (splits.Length >= 2)
                                                    {
                                                        fieldKey = u.OverrideBlank(splits[1], 0, "");
                                                    }
                                                }

                                                // With no usable key (no underscore, or a 0 or blank
                                                // second part) the condition is left passing, as it
                                                // is when cfData is null.
                                                if (fieldKey > 0)
                                                {

                                                    List<ASObject> fields = csu.convertObjectArrayToASObjectArray((object[])cfData["fields"]);
                                                    if (fields != null)
                                                    {
                                                        foreach (ASObject fld in fields)
                                                        {
                                                            if (u.OverrideBlank(fld["FieldDefKey"], 0, "") == fieldKey)
                                                            {
                                                                // The comparison is an exact string match of the
                                                                // stored FieldValue against the configured value.
                                                                if (u.OverrideBlank(fld["FieldValue"]) == valueToCheck)
                                                                {
                                                                    pass = true;
                                                                    break;
                                                                }
                                                            }
                                                        }
                                                    }
                                                    if (!pass)
                                                    {
                                                        passConditions = false;
                                                    }
                                                }

                                            }

                                        }
                                    }
                                }
                            }

                            break;
                    }
                    // Leaves the foreach once a condition has failed, so no further database or
                    // custom field lookups run.
                    if (!passConditions)
                    {
                        break;
                    }
                }
                if (!passConditions) { return false; }
            }
            return true;
        }

        /// <summary>
        /// Maps a condition name to a project column and checks that column against the given key;
        /// a missing project row gives false.
        /// </summary>
        bool validateProjectValue(long projectKey, string checkField, long key)
        {
            DataRow projectRow = getProjectRow(projectKey);
            if (projectRow == null) { return false; }
            string checkColumn = "";

            // An unrecognised name leaves checkColumn empty, so the method returns true without
            // checking anything.
            switch (checkField)
            {
                case "projectStatus":
                    checkColumn = "ProjectStatusKey";
                    break;

                case "projectType":
                    checkColumn = "ProjectTypeKey";
                    break;
                case "billingStatus":
                    checkColumn = "ProjectBillingStatusKey";
                    break;
                case "team":
                    checkColumn = "TeamKey";
                    break;
                case "office":
                    checkColumn = "OfficeKey";
                    break;
            }

            if (checkColumn.Length > 0)
            {
                // A null column value is read as 0, so it matches only a key of 0.
                if (u.OverrideNull(projectRow[checkColumn], 0) != key)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Entry point for outside callers: it swaps in the caller's response so that results and
        /// errors go there, then runs the action on the key taken from projectRow.
        /// </summary>
        public void performAction(EventResponse response, DataRow projectRow, DataRowView action, EventData eventData, long autoEventKey)
        {
            // A null response or a null projectRow makes the call do nothing; the response is
            // replaced before projectRow is checked.
            if (response == null) { return; }
            this.response = response;

            if (projectRow != null)
            {
                performAction(u.OverrideNull(projectRow["ProjectKey"], 0), action, eventData, autoEventKey);
            }
        }


        void performAction(long projectKey, DataRowView action, EventData eventData, long autoEventKey)
        {
            try
            {
                // Action-level errors are cleared so that the error messages logged at the end
                // belong to this action.
                response.resetActionErrors();
                string actionType = u.OverrideNull(action["ActionType"]);
                string opts = u.OverrideNull(action["options"]);
                ASObject options;

                // An empty options column gives an empty ASObject, so handlers can index it
                // without null checks.
                if (opts.Length > 0)
                {
                    options = ser.DeserializeObject(opts);
                }
                else
                {
                    options = new ASObject();
                }

                // The action log entry is opened before dispatch so its key can be closed with the
                // handler's result string.
                long eventActionKey = logEventActionStart(autoEventKey, u.OverrideNull(action["ActionKey"], 0), "tProject", projectKey);
                string responseString = "";

                long ruleKey = u.OverrideNull(action["RuleKey"], 0);
                long actionKey = u.OverrideNull(action["ActionKey"], 0);

                // An unknown ActionType matches no case, so the log entry is closed with an empty
                // result and no error.
                switch (actionType)
                {
                    case "status":
                        responseString = changeStatus(ruleKey, actionKey, projectKey, options);
                        break;
                    case "billingStatus":
                        responseString = changeBillingStatus(ruleKey, actionKey, projectKey, options);
                        break;
                    case "assignUser":
                        responseString = assignUserToProject(ruleKey, actionKey, projectKey, options);
                        break;
                    case "cf":
                        responseString = updateCF(ruleKey, actionKey, projectKey, options);
                        break;
                    case "startDate":
                    case "dueDate":
                        responseString = updateProjectDate(ruleKey, actionKey, actionType, projectKey, options);
                        break;
                    case "addConversation":
                        responseString = addConversation(ruleKey, actionKey, projectKey, options, eventData);
                        break;
                    case "webhook":
                        responseString = callWebHook(ruleKey, actionKey, projectKey, action, options);
                        break;
                    case "closeTasks":
                        responseString = closeTasks(ruleKey, actionKey, actionType, projectKey, options);
                        break;
                }
                // Written only when the handler returns normally; an exception skips this and goes
                // to the catch.
                logEventActionEnd(eventActionKey, response.getErrorMessages(true), responseString);
            }
            catch (Exception err)
            {
                // Any exception from the handler or the logging becomes an error on the response
                // instead of stopping the rule's other actions.
                addError("Error performing action: " + err.Message);
            }
            
        }

        /// <summary>
        /// Sets the project status to the key in options.k through a stored procedure, then
        /// notifies users and records the change.
        /// </summary>
        string changeStatus(long ruleKey, long actionKey, long projectKey, ASObject options)
        {
            long nextStatusKey = u.OverrideBlank(options["k"], 0, "");
            // A missing or 0 target status means nothing is done and an empty result string is
            // returned.
            if (nextStatusKey == 0) { return ""; }

            DataRow projectRow = getProjectRow(projectKey);
            if (projectRow == null) { return ""; }

            // The current status is read from the cached row before the update so the notification
            // can show the old and new values.
            long currentStatusKey = u.OverrideNull(projectRow["ProjectStatusKey"], 0);
            string oldStatusName = f.GetProjectStatus(currentStatusKey);

            d.RemoveParameters(false);
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@ProjectKey", projectKey);
            d.AddParameter("@ProjectStatusKey", nextStatusKey);
            d.ExecNonQuery("sptProjectUpdateStatus");

            // Negative return codes mean the procedure refused the change; -3, -2 and -1 have
            // messages, and any other negative code returns with no error added.
            if (d.ReturnValue < 0)
            {
                long dr = d.ReturnValue;
                switch (dr)
                {
                    case -3:
                        addError("The Project is in a locked Status", true);
                        break;

                    case -2:
                        addError("You can not set a closed project to an Active Production Status", true);
                        break;

                    case -1:
                        addError("The status you have selected has been removed from the system", true);
                        break;
                }
                return "";
            }
            else
            {
                //send notification when status changes
                f.notifyProjectStatusUsers(projectKey, currentStatusKey, nextStatusKey, companyKey, userKey, userEmail, false);

                string newStatusName = f.GetProjectStatus(nextStatusKey);
                // The payload is a hand-built object literal holding the new key and name.
                addActionItem(ruleKey, actionKey, "status", projectKey, "Project Status Updated", "{newStatusKey: " + nextStatusKey.ToString() + ", newStatusName: '" + newStatusName + "'}");
                return "newStatusKey: " + nextStatusKey.ToString();
            }
        }

        /// <summary>
        /// Same flow as changeStatus but for the billing status column, and any negative return
        /// code gives a single generic error.
        /// </summary>
        string changeBillingStatus(long ruleKey, long actionKey, long projectKey, ASObject options)
        {
            
            // options.k holds the target billing status key; 0 or blank stops the action.
            long nextStatusKey = u.OverrideBlank(options["k"], 0, "");
            if (nextStatusKey == 0) { return ""; }

            DataRow projectRow = getProjectRow(projectKey);
            if (projectRow == null) { return ""; }

            long currentStatusKey = u.OverrideNull(projectRow["ProjectBillingStatusKey"], 0);
            string oldStatusName = f.GetBillingStatusName(currentStatusKey);

            d.RemoveParameters(false);
            d.AddParameter("@ProjectKey", projectKey);
            d.AddParameter("@ProjectBillingStatusKey", nextStatusKey);
            d.ExecNonQuery("sptProjectUpdateBillingStatus");
            if (d.ReturnValue < 0)
            {
                addError("Error updating project billing status", true);
                return "";
            }
            else
            {
                //send notification when status changes
                f.notifyProjectStatusUsers(projectKey, currentStatusKey, nextStatusKey, companyKey, userKey, userEmail, true);

                string newStatusName = f.GetBillingStatusName(nextStatusKey);
                addActionItem(ruleKey, actionKey, "billingStatus", projectKey, "Project Billing Status Updated", "{newStatusKey: " + nextStatusKey.ToString() + ", newStatusName: '" + newStatusName + "'}");
                return "newBillingStatusKey: " + nextStatusKey.ToString();
            }
        }

        /// <summary>
        /// Assigns users named in options.k, a comma-separated string such as "4,9", to the project
        /// one at a time.
        /// </summary>
        string assignUserToProject(long ruleKey, long actionKey, long projectKey, ASObject options)
        {
            
            string keys = u.OverrideBlank(options["k"]);

            if (keys.Length == 0) { return ""; }

            string[] splits = keys.Split(',');

            foreach (string key in splits)
            {
                // A piece that is blank or not numeric becomes 0 and is still sent to the
                // procedure.
                long userKeyToAdd = u.OverrideBlank(key, 0, "");
                //call the sproc here to add the user to the project

                d.RemoveParameters(false);
                d.AddParameter("@ProjectKey", projectKey);
                d.AddParameter("@UserKey", userKeyToAdd);
                d.ExecNonQuery("sptAssignmentInsertFromTask");

                // Only a positive return value writes the "added" log line for that user.
                if (d.ReturnValue > 0)
                {
                    logEvent("Project", projectKey, "Users Added to Project", projectKey, f.GetUserName(userKeyToAdd) + " has been added to the project.", getProjectNumber(projectKey), "");
                }
            }

            // The action item lists the whole input string whatever the outcome for each user.
            addActionItem(ruleKey, actionKey, "assignUser", projectKey, "Users Added to Project", "{userKeys: " + keys + "}");
            return "UserKeys added to project: " + keys;
        }

        /// <summary>
        /// Writes options.value into the project custom field whose definition key is options.k,
        /// then logs and notifies for each value the save reports as changed.
        /// </summary>
        string updateCF(long ruleKey, long actionKey, long projectKey, ASObject options)
        {
            
            long fieldDefKey = u.OverrideBlank(options["k"], 0, "");
            string fieldValue = u.OverrideBlank(options["value"]);

            DataRow projectRow = getProjectRow(projectKey);
            if (projectRow == null) { return ""; }

            GALTEVIO.Framework.CFManager dcf = new GALTEVIO.Framework.CFManager();
            long fieldSetKey = dcf.getFieldSetKey("Project", companyKey);
            // Loads the project's current custom field data so that one value can be changed and
            // the whole set saved back.
            ASObject cfData = dcf.loadCF(fieldSetKey, u.OverrideNull(projectRow["CustomFieldKey"], 0), false, (int)userKey, "", false, 0);

            ASObject values = (ASObject)cfData["values"];

            if (values != null)
            {
                // Values are keyed "f" plus the definition key, such as "f42"; if the project has
                // no such entry nothing is saved, though the return string below still reports an
                // update.
                if (values["f" + fieldDefKey.ToString()] != null)
                {
                    values["f" + fieldDefKey.ToString()] = fieldValue;
                    dcf.save(cfData, "Project", projectKey, userKey);

                    string logString = "";
                    ArrayList changes = new ArrayList();
                    string userName = f.GetUserName(userKey);

                    // ChangedValues is read after save; each entry gets its own log line and
                    // change record.
                    foreach (string key in dcf.ChangedValues)
                    {
                        logString = "Custom Field " + key;
                        logEvent("Project", projectKey, "CF_Field Updated", projectKey, logString, getProjectNumber(projectKey), "");
                        f.addChangeValue(changes, "Project", userName, logString);
                    }

                    // All collected changes go out in one notification call.
                    f.notifyUsersOfChanges(companyKey, userKey, userEmail, projectKey, changes);

                    addActionItem(ruleKey, actionKey, "cf", projectKey, "Custom Field Updated", "{fieldDefKey: " + fieldDefKey.ToString() + ", fieldValue: '" + fieldValue + "'}");
                }
            }
            return "Custom Field Updated. FieldDefKey: " + fieldDefKey.ToString() + ", fieldValue: " + fieldValue;
        }

        /// <summary>
        /// Moves the start date (startDate) or the complete date (dueDate) by options.value days,
        /// then shifts the result onto a working day for the project's office.
        /// </summary>
        string updateProjectDate(long ruleKey, long actionKey, string actionType, long projectKey, ASObject options)
        {
            bool startDate = actionType == "startDate";
            // options.k defaults to "add", and any other value makes the day count negative.
            string addOrSubtract = u.OverrideBlank(options["k"], "add");
            long days = u.OverrideBlank(options["value"], 0, "");
            // The step used when the target day is not a workday: start dates move later and
            // complete dates move earlier.
            int dayCount = startDate ? 1 : -1;
            string dateField = startDate ? "StartDate" : "CompleteDate";
            string dateFieldLabel = startDate ? "Start Date" : "Complete Date";


            if (addOrSubtract != "add")
            {
                days *= -1;
            }

            string returnString = "";
            string logString;

            DataRow projectRow = getProjectRow(projectKey);
            if (projectRow != null)
            {
                // The row is copied into an ASObject so validProjectDate can read the office key
                // and workday flags.
                ASObject oldProjectValues = u.getASObjectFromDataRow(projectRow);
                // A project without a value in this date column is left unchanged and an empty
                // string is returned.
                if (projectRow[dateField] != null && projectRow[dateField] != DBNull.Value)
                {
                    DateTime oldDate = (DateTime)projectRow[dateField];
                    DateTime newDate = oldDate.AddDays(days);

                    
                    int count = 0;
                    // Example: a complete date on Thursday plus 2 days lands on Saturday; if
                    // Saturday is not a workday the loop steps back one day to Friday.
                    bool validDay = validProjectDate(oldProjectValues, newDate);
                    //we need to loop until it lands on a valid day, ie a workday for the office of the project
                    while (!validDay && count < 200)
                    {
                        newDate = newDate.AddDays(dayCount);
                        validDay = validProjectDate(oldProjectValues, newDate);
                        count++;
                    }
                    // After 200 or more steps the method returns this text without saving a new
                    // date.
                    if (count >= 200) { return "Exceeded Safety Count"; }

                    d.RemoveParameters(false);
                    d.AddParameter("@ProjectKey", projectKey);
                    // The parameter name comes from the column, giving @StartDate or
                    // @CompleteDate.
                    d.AddParameter("@" + dateField, newDate);
                    d.ExecNonQuery("sptProjectUpdateProjectDates");

                    // The log text uses the culture's date format, while the return string below
                    // uses a fixed month/day/year format.
                    logString = dateFieldLabel + " was changed from " + u.FormatDate(oldDate, culture) + " to " + u.FormatDate(newDate, culture);
                    logEvent("Project", projectKey, "Project " + dateFieldLabel + " Changed", projectKey, logString, getProjectNumber(projectKey), "");
                    ASObject responseObject = new ASObject();
                    responseObject["newDate"] = newDate;
                    addActionItem(ruleKey, actionKey, actionType, projectKey, dateFieldLabel + " Updated", responseObject);
                    returnString = "Project " + dateFieldLabel + " Updated to: " + u.ShortDate(newDate, "MM/dd/yyyy");

                    //recalculate the dependencies, even though some may not be connected
                    d.RemoveParameters(false);
                    d.AddParameter("@ProjectKey", projectKey);
                    d.AddParameter("@ScheduleLock", default(ParameterDirection));
                    d.ExecNonQuery("sptCrossProjectPredsQueueUpdate");
                }
            }
            return returnString;
        }


        /// <summary>
        /// Marks every open scheduled task on the project complete, handling tasks with and without
        /// user assignments differently, then reschedules the project once.
        /// </summary>
        string closeTasks(long ruleKey, long actionKey, string actionType, long projectKey, ASObject options)
        {
            //no notification is sent, and PercComp is set to 100 directly for SUm Tasks

            d.RemoveParameters(false);
            d.AddParameter("@ProjectKey", projectKey);
            // Loads the project's schedule tasks; the view below keeps only rows that match the
            // filter and are under 100 percent complete.
            DataTable pageData = d.ExecuteDataTable("spScheduleGetTasks");

            DataView dv = new DataView(pageData);
            //get all tasks for the project that aren't SUm tasks and aren't completed
            dv.RowFilter = "TaskType = 2 AND ScheduleTask = 1 AND PercComp < 100";
            string projectNumber = getProjectNumber(projectKey);

            foreach (DataRowView kvp in dv)
            {
                DataRow row = kvp.Row;
                long taskKey = u.OverrideBlank(row["TaskKey"], 0, "");
                d.RemoveParameters(false);
                // Fetches the task's user assignments; d.Populated reports whether that query
                // returned rows.
                DataTable dr2 = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM tTaskUser (nolock) WHERE TaskKey = " + taskKey.ToString());
                if (!d.Populated) {
                    //there are no assignments on this task, so complete the task directly
                    d.RemoveParameters(false);
                    d.AddParameter("@TaskKey", taskKey);
                    d.AddParameter("@PercComp", 100);
                    d.AddParameter("@UserKey", userKey);
                    // Without assignments the task's percent complete is set directly, and
                    // recurring to-dos are copied afterwards.
                    d.ExecNonQuery("sptTaskUpdatePercComp2");

                    GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey);
                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Completed", projectKey, "Task " + row["TaskID"]?.ToString() + "-" + row["TaskName"]?.ToString() + " was marked completed", projectNumber, "");
                    // Skips the assignment handling below, which needs at least one assignment
                    // row.
                    continue;
                }

                // PercCompSeparate decides how the assignment updates reach the task: 0 runs
                // rolldown, 1 runs rollup, and any other value runs neither.
                long percCompSeparate = u.OverrideBlank(row["PercCompSeparate"], 0, "");
               

                // Each assignment is saved at 100 percent with its other values kept; a missing
                // actual start or complete date becomes today.
                foreach (DataRow dr2b in dr2.Rows)
                {
                    d.RemoveParameters(false);
                    d.AddParameter("TaskUserKey", dr2b["TaskUserKey"]);
                    d.AddParameter("UserKey", u.DBValue(dr2b["UserKey"], 0));
                    d.AddParameter("TaskKey", dr2b["TaskKey"]);
                    d.AddParameter("ServiceKey", u.DBValue(dr2b["ServiceKey"]));
                    d.AddParameter("Hours", u.OverrideBlank(dr2b["Hours"], 0.00, "", 2));
                    d.AddParameter("PercComp", 100);
                    d.AddParameter("ActStart", u.OverrideNull(dr2b["ActStart"], DateTime.Today));
                    d.AddParameter("ActComplete", u.OverrideNull(dr2b["ActComplete"], DateTime.Today));
                    d.AddParameter("ReviewedByTraffic", u.OverrideBlank(dr2b["ReviewedByTraffic"], 0, ""));
                    d.AddParameter("LoggedUserKey", userKey);
                    d.ExecNonQuery("sptTaskUserUpdate");
                }


                if (percCompSeparate == 0)
                {
                    d.RemoveParameters(false);
                    d.AddParameter("TaskKey", taskKey);
                    d.ExecNonQuery("sptTaskUserRolldown");
                }
                else if (percCompSeparate == 1)
                {
                    d.RemoveParameters(false);
                    d.AddParameter("TaskKey", taskKey);
                    d.ExecNonQuery("sptTaskUserRollup");
                }

                f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Completed", projectKey, "Task " + row["TaskID"]?.ToString() + "-" + row["TaskName"]?.ToString() + " was marked completed", projectNumber, "");

            }
            ArrayList affectedUsers = new ArrayList();
            // Runs once after every task is handled, even when no task matched the filter.
            f.RescheduleProject(projectKey, userKey, affectedUsers, false);
            f.scheduleUpdatedRTN(companyKey, userKey, projectKey, "");

            return "All tasks closed on project " + projectNumber;
        }

        /// <summary>
        /// Creates a conversation (diary entry) on the project from options, fills in placeholders,
        /// gathers recipients in a temporary table and queues the email notification.
        /// </summary>
        string addConversation(long ruleKey, long actionKey, long projectKey, ASObject options, EventData eventData)
        {
            // options.value is the subject and options.l the notes; sendTo holds role entries,
            // sendToUsers user entries, and notifyServiceKeys a comma-separated list of service
            // keys.
            string subject = u.OverrideBlank(options["value"]);
            string notes = u.OverrideBlank(options["l"]);
            object[] notifyRoles = (object[])options["sendTo"];
            object[] notifyUsers = (object[])options["sendToUsers"];
            string notifyServices = u.OverrideBlank(options["notifyServiceKeys"]);
            long taskKey = 0;

            // A task key is taken only when the event supplied otherData; otherwise it stays 0 and
            // task placeholders are not replaced.
            if(eventData.otherData != null) {
                taskKey = u.OverrideBlank(eventData.otherData["taskKey"], 0, "");
            }

            DataRow projectRow = getProjectRow(projectKey);
            if (projectRow == null) { return ""; }

            // Placeholders are replaced before saving so the stored subject and notes hold the
            // project's values.
            subject = processEmailCodes(subject, projectRow, taskKey, eventData);
            notes = processEmailCodes(notes, projectRow, taskKey, eventData);

            // The connection must stay open because #links and #UserKeys are session temporary
            // tables in SQL Server and would be dropped if the connection closed between commands.
            d.AutoCloseConnection = false;
            d.RemoveParameters(false);

            // #links is created on the open connection before the diary procedure runs.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #links (Entity varchar(50) NULL, EntityKey int NULL, UpdateFlag int NULL, WebDavPath varchar(2000) NULL, WebDavFileName varchar(500) NULL)", true);
            d.RemoveParameters(false);

            d.AddParameterInt("@ActivityKey", 0);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@ProjectKey", projectKey);
            d.AddParameter("@TaskKey", u.DBValue(taskKey, 0));
            d.AddParameter("@ActivityTypeKey", DBNull.Value);
            d.AddParameterInt("@VisibleToClient", 0);
            d.AddParameter("@Subject", u.DBValue(subject));
            d.AddParameter("@Notes", u.DBValue(notes));
            d.AddParameterInt("@RootActivityKey", 0);
            d.AddParameterInt("@CreatedFromSlack", 0);
            d.AddParameter("@SentToSlack", default(ParameterDirection));

            d.ExecNonQuery("sptActivityUpdateDiary");
            // The procedure's return value is used as the new activity key for the logging, the
            // notification and the results below.
            long result = d.ReturnValue;

            GALTEVIO.Framework.ActivityBase.diaryUpdatedRTN(companyKey, userKey, result, "tProject", projectKey, false);

            string projectName = getProjectNumber(projectKey) + " - " + getProjectName(projectKey) + " - " + subject;
            logEvent("Activity", result, "Conversation Added", projectKey, "Conversation " + subject + " was added", getProjectNumber(projectKey), "");

            f.logAppHistory(companyKey, userKey, "Activities", "projects.diary.thread", result, projectName, "", "i-activities", false, "");


            // #UserKeys collects every recipient; the inserts below do not remove duplicates.
            string sql = "CREATE TABLE #UserKeys (UserKey int NULL, IsClient int NULL)";

            d.RemoveParameters(false);
            d.ExecNonQuery(CommandType.Text, sql, true);

            //the following was added to add notify users by role.  if notifyRoles is null, this is automatically skipped (from below)
            if (notifyRoles != null)
            {
                // pm, am and bm add the user in the matching project column when that column is
                // set; team adds every assigned user who has an email address; any other key adds
                // nothing.
                foreach (ASObject ao in notifyRoles)
                {
                    string key = u.OverrideBlank(ao["k"]);
                    long userKeyToAdd = 0;
                    switch (key)
                    {
                        case "pm":
                            userKeyToAdd = u.OverrideNull(projectRow["ProjectManager"], 0);
                            break;

                        case "am":
                            userKeyToAdd = u.OverrideNull(projectRow["AccountManager"], 0);
                            break;

                        case "bm":
                            userKeyToAdd = u.OverrideNull(projectRow["BillingManagerKey"], 0);
                            break;
                    }
                    if (userKeyToAdd > 0)
                    {
                        sql = "INSERT #UserKeys (UserKey) VALUES (" + userKeyToAdd.ToString() + ")";
                        d.ExecNonQuery(CommandType.Text, sql, true);
                    }
                    else if (key == "team")
                    {
                        sql = "INSERT #UserKeys (UserKey) SELECT a.UserKey FROM tAssignment a (nolock) INNER JOIN tUser u (nolock) ON a.UserKey = u.UserKey WHERE a.ProjectKey = " + projectKey.ToString() + " AND u.Email IS NOT NULL";
                        d.ExecNonQuery(CommandType.Text, sql, true);
                    }
                }
            }


            //the following was added to add notify users by single selected user.  if notifyUsers is null, this is automatically skipped (from above)
            if (notifyUsers != null)
            {
                // Entries whose k is blank or 0 are skipped.
                foreach (ASObject ao in notifyUsers)
                {
                    long userKeyToAdd = u.OverrideBlank(ao["k"], 0, "");
                    if (userKeyToAdd > 0)
                    {
                        sql = "INSERT #UserKeys (UserKey) VALUES (" + userKeyToAdd.ToString() + ")";
                        d.ExecNonQuery(CommandType.Text, sql, true);
                    }
                }
            }


            if (notifyServices.Length > 0)
            {
                // Each service key loads the project users linked to that service, and each such
                // user is added as a recipient.
                string[] splits = notifyServices.Split(',');
                foreach (string st in splits)
                {
                    long serviceKey = u.OverrideBlank(st, 0, "");
                    if (serviceKey > 0)
                    {
                        d.RemoveParameters(false);
                        d.AddParameter("@ProjectKey", projectKey);
                        d.AddParameter("@ServiceKey", u.OverrideBlank(serviceKey, 0, ""));
                        DataTable dr = d.ExecuteDataTable("spProjectLoadUserServices");
                        if (dr != null)
                        {
                            foreach (DataRow row in dr.Rows)
                            {
                                long userKeyToAdd = u.OverrideNull(row["UserKey"], 0);
                                if (userKeyToAdd > 0)
                                {
                                    sql = "INSERT #UserKeys (UserKey) VALUES (" + userKeyToAdd.ToString() + ")";
                                    d.ExecNonQuery(CommandType.Text, sql, true);
                                }
                            }
                        }
                    }
                }
            }

            d.RemoveParameters(false);
            d.AddParameter("@ActivityKey", result);
            // Runs after every recipient has been inserted, while #UserKeys still exists on the
            // open connection.
            d.ExecNonQuery("sptActivityEmailUpdateFromDiary");

            

            // Auto-close is turned back on for the next call, so the connection can close after it
            // and take the temporary tables with it.
            d.AutoCloseConnection = true;

            //queue the email to be sent
            d.RemoveParameters(false);
            d.AddParameter("@ActivityKey", result);
            d.AddParameter("@SendNotification", 1);
            d.ExecNonQuery("sptActivityUpdateSendNotification");

            // Turned off again before the email is sent, leaving auto-close off after this method
            // returns.
            d.AutoCloseConnection = false;
            // Any exception from sending the email is caught and ignored, so the action item below
            // is still added.
            try
            {
                GALTEVIO.Framework.ActivityBase ab = new GALTEVIO.Framework.ActivityBase();
                ab.sendEmailNotification(userKey, companyKey, result, "added", "", null);
            }
            catch
            {
            }

            addActionItem(ruleKey, actionKey, "addConversation", projectKey, "Conversation Added", "{newActivityKey: " + result.ToString() + "}");

            return "Conversation Added. New ActivityKey: " + result.ToString();
        }

        /// <summary>
        /// Replaces fixed {{...}} placeholders with values from the project row and, when a task
        /// key is given, from the task row in eventData.otherData; text that is empty comes back
        /// unchanged.
        /// </summary>
        string processEmailCodes(string textToReplace, DataRow projectRow, long taskKey, EventData eventData)
        {
            if (textToReplace.Length > 0)
            {
                // Each Replace swaps every occurrence, and placeholders not listed here stay in
                // the text as written.
                textToReplace = textToReplace.Replace("{{Project Number Name}}", u.OverrideBlank(projectRow["ProjectNumber"]) + " - " + u.OverrideBlank(projectRow["ProjectName"]));
                textToReplace = textToReplace.Replace("{{Client Name}}", u.OverrideBlank(projectRow["CompanyName"]));
                textToReplace = textToReplace.Replace("{{Project Status}}", u.OverrideBlank(projectRow["ProjectStatus"]));
                textToReplace = textToReplace.Replace("{{Project Description}}", u.OverrideBlank(projectRow["Description"]));
                textToReplace = textToReplace.Replace("{{PM First Name}}", u.OverrideBlank(projectRow["PMFirstName"]));
                textToReplace = textToReplace.Replace("{{AM First Name}}", u.OverrideBlank(projectRow["AMFirstName"]));
                textToReplace = textToReplace.Replace("{{BM First Name}}", u.OverrideBlank(projectRow["BMFirstName"]));

                if (taskKey > 0)
                {
                    // This cast needs otherData to hold "taskRow", and otherData is only read when
                    // taskKey > 0, which the caller derived from otherData.
                    DataRow taskRow = (DataRow)eventData.otherData["taskRow"];
                    if (taskRow != null)
                    {
                        textToReplace = textToReplace.Replace("{{Task ID}}", u.OverrideBlank(taskRow["TaskID"]));
                        textToReplace = textToReplace.Replace("{{Task Name}}", u.OverrideBlank(taskRow["TaskName"]));
                        textToReplace = textToReplace.Replace("{{Summary Task Name}}", u.OverrideBlank(taskRow["SummaryTaskName"]));
                        textToReplace = textToReplace.Replace("{{Assigned Names}}", u.OverrideBlank(taskRow["AssignedNames"]));
                    }
                }

            }
            return textToReplace;
        }


        //call the webhook
        string callWebHook(long ruleKey, long actionKey, long projectKey, DataRowView action, ASObject options)
        {
            // options.l is the target URL and options.value the token, which is stored in the
            // hook's UserToken column.
            string url = u.OverrideBlank(options["l"]);
            string apiToken = u.OverrideBlank(options["value"]);
            long apiHookKey = u.OverrideNull(action["ApiHookKey"], 0);

            //create a new api hook if needed
            if (apiHookKey == 0)
            {
                // When the action has no hook yet, one is created and linked to the action so
                // later runs reuse its key.
                d.RemoveParameters(false);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@Url", url);
                d.AddParameter("@Entity", "ProjectAutomationRule");
                d.AddParameter("@Action", "U");
                d.AddParameter("@APIAccessToken", DBNull.Value);
                //add the api token in the UserToken column
                d.AddParameter("@UserToken", apiToken);
                d.AddParameter("@ApiHookKey", SqlDbType.Int, ParameterDirection.Output);
                d.ExecNonQuery("sptApiHookInsert");
                // The new hook key comes back through the output parameter declared above.
                apiHookKey = u.OverrideNull(d.GetParameterValue("@ApiHookKey"), 0);

                //create relationtip to the action
                d.RemoveParameters(false);
                // Stores the hook key on the action record; the in-memory action row still holds 0
                // for the rest of this run.
                d.AddParameter("@ActionKey", u.OverrideNull(action["ActionKey"], 0));
                d.AddParameter("@ApiHookKey", apiHookKey);
                d.ExecNonQuery("sptAutoActionUpdateApiHook");
            }

            

            //add a queue event that the delivery system will use to call the webhook URL.
            d.RemoveParameters(false);
            // Only a queue entry is written here; the URL is called later by the delivery process
            // that reads the queue.
            d.AddParameter("CompanyKey", companyKey);
            d.AddParameter("Entity", "tProject");
            d.AddParameter("EntityKey", projectKey);
            d.AddParameter("Action", "U");
            d.AddParameter("ApiHookKey", apiHookKey);
            d.ExecNonQuery("sptApiQueueInsert");

            addActionItem(ruleKey, actionKey, "webhook", projectKey, "Webhook added to queue");

            return "Webhook Added to Queue. ApiHookKey: " + apiHookKey.ToString();
        }




        /// <summary>
        /// True when checkDate is a working day for the project's office, using idle days and the
        /// project's weekday flags, which are cached per office.
        /// </summary>
        bool validProjectDate(ASObject project, DateTime checkDate)
        {
            // The cache is keyed only by office key, so the weekday flags of the first project
            // checked for an office are reused for later projects with the same office.
            long officeKey = u.OverrideBlank(project["OfficeKey"], 0, "");
            if (blockoutDaysByOfficeKey[officeKey.ToString()] == null)
            {

                // Index 0 is set true, and indexes 1 to 7 hold Sunday through Saturday in the
                // order passed to LoadProjectWorkDays.
                bool[] workDays = new bool[8];
                workDays[0] = true;
                workDays[1] = u.DBBool(project["WorkSun"]);
                workDays[2] = u.DBBool(project["WorkMon"]);
                workDays[3] = u.DBBool(project["WorkTue"]);
                workDays[4] = u.DBBool(project["WorkWed"]);
                workDays[5] = u.DBBool(project["WorkThur"]);
                workDays[6] = u.DBBool(project["WorkFri"]);
                workDays[7] = u.DBBool(project["WorkSat"]);


                // If none of the seven flags is set, the week falls back to Monday through Friday
                // as working days.
                if (u.OverrideBlank(project["WorkSun"], 0, "") + u.OverrideBlank(project["WorkMon"], 0, "") + u.OverrideBlank(project["WorkTue"], 0, "") + u.OverrideBlank(project["WorkWed"], 0, "") + u.OverrideBlank(project["WorkThur"], 0, "") + u.OverrideBlank(project["WorkFri"], 0, "") + u.OverrideBlank(project["WorkSat"], 0, "") == 0)
                {
                    workDays[2] = true;
                    workDays[3] = true;
                    workDays[4] = true;
                    workDays[5] = true;
                    workDays[6] = true;
                }


                GALTEVIO.Framework.DayMgr dm = new GALTEVIO.Framework.DayMgr();
                // Loads the company's idle days for this office before the weekday pattern is
                // applied.
                dm.LoadIdleDays(companyKey, true, officeKey);
                dm.LoadProjectWorkDays(workDays);
                blockoutDaysByOfficeKey[officeKey.ToString()] = dm;
            }
            GALTEVIO.Framework.DayMgr workDayMgr = (GALTEVIO.Framework.DayMgr)blockoutDaysByOfficeKey[officeKey.ToString()];
            // Without a day manager every date counts as valid.
            if (workDayMgr == null) { return true; }
            return workDayMgr.IsWorkDay(checkDate, true, true, false);
        }

    }



}
