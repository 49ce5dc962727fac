/*
 * Creates or updates a project for an MCP tool call. It does this by running the stored procedure
 * spApiAIAddUpdateProject, and it can also apply custom field values and copy spec sheets. When
 * the caller holds the custom field right, the method first finds a CustomFieldKey (from the
 * project itself, or else from the project being copied). It then loads custom field data either
 * from that record or from the company default field set, maps the inbound name/value pairs onto
 * it by caption and validates it, and a validation failure stops the call before the procedure
 * runs. Next it reads the procedure's tables (an optional warnings table, the project row, then an
 * optional change table), copies specs for new copies, and creates or links a custom field record
 * before saving the values. The shared data helper d, the rights field r, and the
 * cfManager/customFieldData pair carry state across these steps.
 */
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        // =============================================================
        // Tool Implementations — New Tools
        // =============================================================

        private string ToolAddUpdateProject(object id, ASObject args)
        {
            // Every failure inside this block, including database errors, is caught below, logged
            // with its type and stack trace, and returned as a tool error whose text is the
            // exception message.
            try
            {
                writeToLog("ToolAddUpdateProject: Method started");
                // The string inputs are kept as read and only turned into procedure parameters
                // through u.DBValue when the parameter list is built further down.
                string inProjectName = u.OverrideBlank(args["projectName"]);
                string inClient = u.OverrideBlank(args["clientID"]);
                string inProjectNumber = u.OverrideBlank(args["projectNumber"]);
                string inProjectStatusID = u.OverrideBlank(args["projectStatusID"]);
                string inProjectTypeName = u.OverrideBlank(args["projectTypeName"]);
                string inClientDivisionID = u.OverrideBlank(args["clientDivisionID"]);
                string inClientProductID = u.OverrideBlank(args["clientProductID"]);
                string inOfficeID = u.OverrideBlank(args["officeID"]);
                string inGLCompanyID = u.OverrideBlank(args["glCompanyID"]);
                string inClassID = u.OverrideBlank(args["classID"]);
                string inCopyProjectNumber = u.OverrideBlank(args["copyProjectNumber"]);
                // Flags are read through the long overload of OverrideBlank, with 1 passed for
                // copyEstimate, then cast to byte and widened back to long when added as
                // parameters.
                byte inCopyEstimate = (byte)u.OverrideBlank(args["copyEstimate"], (long)1, "");
                string inEstimateInternalApproverUserID = u.OverrideBlank(args["estimateInternalApproverUserID"]);
                string inAccountManagerUserID = u.OverrideBlank(args["accountManagerUserID"]);
                string inTeamName = u.OverrideBlank(args["teamName"]);
                string inLeadID = u.OverrideBlank(args["leadID"]);
                string inProjectColor = u.OverrideBlank(args["projectColor"]);
                string inModelYear = u.OverrideBlank(args["modelYear"]);
                string inCampaignID = u.OverrideBlank(args["campaignID"]);
                string inCampaignSegment = u.OverrideBlank(args["campaignSegment"]);
                byte inTemplate = (byte)u.OverrideBlank(args["template"], (long)0, "");
                byte inOpportunity = (byte)u.OverrideBlank(args["opportunity"], (long)0, "");
                string inProjectManagerUserID = u.OverrideBlank(args["projectManagerUserID"]);
                // This is the only flag cast to int rather than byte, and it is sent to the
                // procedure as @DoNotCopyAssignments.
                int inDoNotCopyAssignments = (int)u.OverrideBlank(args["doNotCopyAssignments"], (long)0, "");
                string inStatusNotes = u.OverrideBlank(args["statusNotes"]);
                // Any nonzero value makes this true. It is never passed to the procedure; it only
                // gates the CopySpecSheets call after a new project is created from a copy.
                bool inCopySpecs = u.OverrideBlank(args["copySpecs"], (long)1, "") != 0;
                writeToLog("ToolAddUpdateProject: Parameters - projectName='" + inProjectName + "', clientID='" + inClient + "', projectNumber='" + inProjectNumber + "', copyProjectNumber='" + inCopyProjectNumber + "'");

                // -- optional custom fields --
                System.Array customFieldsInput = args["customFields"] as System.Array;

                // The rights object is built only when the field r is still null; the same check
                // is repeated before the save step.
                if (r == null) r = new GALTEVIO.Framework.Rights(userKey, true);

                // -- load custom field definition + current values --
                long customFieldKey = 0;       // tProject.CustomFieldKey of the record being updated (0 = none yet)
                // This receives the FieldSetKey either from tObjectFieldSet or from the company
                // default, and the default is what loadCF is given when no record exists.
                long objectFieldSetKey = 0;
                GALTEVIO.Framework.CFManager cfManager = null;
                ASObject customFieldData = null;   // {fields:[defs], values:{f<key>:..}} from the CF manager

                // cfWarnings holds non-fatal notes about skipped custom fields, and cfSaved echoes
                // each name/value actually applied; each is added to the response only when it has
                // entries.
                System.Collections.ArrayList cfWarnings = new System.Collections.ArrayList();
                System.Collections.ArrayList cfSaved = new System.Collections.ArrayList();

                // The whole load-and-validate phase needs Admin or prjDashCustomFields. Without
                // either, supplied custom fields only produce the warning in the else branch, and
                // the save step checks the same condition again.
                if (r.Admin || r.hasRight("prjDashCustomFields"))
                {
                    // look up the project record (if updating) to get its existing CustomFieldKey
                    if (inProjectNumber.Length > 0)
                    {
                        // Each command on d starts with RemoveParameters(false) followed by only
                        // the parameters that command uses, since d is reused for every query in
                        // this method.
                        d.RemoveParameters(false);
                        d.AddParameter("@CompanyKey", companyKey);
                        d.AddParameter("@ProjectNumber", inProjectNumber);

                        // This lookup matches ProjectNumber exactly, while the copy-source lookup
                        // below compares both sides with UPPER.
                        System.Data.DataTable dtProj = d.ExecuteDataTable(System.Data.CommandType.Text,
                            @"SELECT CustomFieldKey FROM tProject
                              WHERE CompanyKey = @CompanyKey AND ProjectNumber = @ProjectNumber");

                        // Only the first row is read. If the project is not found, customFieldKey
                        // stays 0 and the copy-source lookup gets its turn.
                        if (dtProj != null && dtProj.Rows.Count > 0)
                            customFieldKey = u.OverrideBlank(dtProj.Rows[0]["CustomFieldKey"], (long)0, "");
                    }

                    // if no existing record, try to pull the project to copy from
                    if (customFieldKey == 0 && inCopyProjectNumber.Length > 0)
                    {
                        // This runs only when no key came from the target project and a copy
                        // source was named, so a new copy starts from the copy source's custom
                        // field values.
                        d.RemoveParameters(false);
                        d.AddParameter("@CompanyKey", companyKey);
                        d.AddParameter("@CopyProjectNumber", inCopyProjectNumber);

                        System.Data.DataTable dtCopy = d.ExecuteDataTable(System.Data.CommandType.Text,
                            @"SELECT CustomFieldKey FROM tProject
                              WHERE CompanyKey = @CompanyKey AND UPPER(ProjectNumber) = UPPER(@CopyProjectNumber)");

                        if (dtCopy != null && dtCopy.Rows.Count > 0)
                            customFieldKey = u.OverrideBlank(dtCopy.Rows[0]["CustomFieldKey"], (long)0, "");
                    }

                    // load the CF manager either from the existing record or the company default
                    cfManager = new GALTEVIO.Framework.CFManager();

                    // There are two load paths: by existing record (field set argument 0, record
                    // key given) or by field set (record key 0) when no record key was found.
                    if (customFieldKey > 0)
                    {
                        customFieldData = cfManager.loadCF((long)0, customFieldKey, false, (int)userKey, "");

                        // find the field set key for this custom fields record
                        d.RemoveParameters(false);
                        // The project's CustomFieldKey is the ObjectFieldSetKey of a
                        // tObjectFieldSet row, whose FieldSetKey is read here.
                        d.AddParameter("@ObjectFieldSetKey", customFieldKey);
                        System.Data.DataTable dtFSet = d.ExecuteDataTable(System.Data.CommandType.Text,
                            @"SELECT FieldSetKey FROM tObjectFieldSet WHERE ObjectFieldSetKey = @ObjectFieldSetKey");

                        if (dtFSet != null && dtFSet.Rows.Count > 0)
                            objectFieldSetKey = u.OverrideBlank(dtFSet.Rows[0]["FieldSetKey"], (long)0, "");
                    }
                    else
                    {
                        // new project — use the company-level default field set
                        objectFieldSetKey = cfManager.getFieldSetKey("Project", companyKey);
                        // A result of 0 means the company has no project field set;
                        // customFieldData then stays null and supplied fields get the "not
                        // configured" warning.
                        if (objectFieldSetKey > 0)
                            customFieldData = cfManager.loadCF(objectFieldSetKey, 0, false, (int)userKey, "");
                    }

                    // apply inbound custom fields to the loaded CF data
                    if (customFieldData != null)
                    {
                        // The loaded data holds the definitions under "fields" and the current
                        // values under "values", the latter keyed as described below.
                        System.Array fieldDefs = customFieldData["fields"] as System.Array;
                        ASObject cfValues = customFieldData["values"] as ASObject;

                        // When either part is missing or the definition list is empty, inbound
                        // fields are neither applied nor warned about, and validation is not run.
                        if (fieldDefs != null && fieldDefs.Length > 0 && cfValues != null)
                        {
                            // build a caption (lower-case) -> FieldDefKey lookup
                            System.Collections.Hashtable fieldKeyByCaption = new System.Collections.Hashtable();
                            // Captions are lower-cased as keys, so two captions differing only in
                            // case collapse to one entry, and the later definition's key wins
                            // through the Hashtable indexer.
                            foreach (ASObject fieldDef in fieldDefs)
                                fieldKeyByCaption[u.OverrideBlank(fieldDef["Caption"]).ToLower()] = fieldDef["FieldDefKey"];

                            if (customFieldsInput != null)
                            {
                                foreach (ASObject fieldInput in customFieldsInput)
                                {
                                    // Because both sides are lower-cased, an input named "Budget
                                    // Code" matches a caption "budget code".
                                    string inputName = u.OverrideBlank(fieldInput["name"]).ToLower();
                                    string inputValue = u.OverrideBlank(fieldInput["value"]);

                                    // An unknown name adds a warning and moves on to the next
                                    // input; it never aborts the call.
                                    if (!fieldKeyByCaption.ContainsKey(inputName))
                                    {
                                        ASObject skipWarning = new ASObject();
                                        skipWarning.Add("field", fieldInput["name"]);
                                        skipWarning.Add("message", "Custom field '" + fieldInput["name"] + "' not found — skipped.");
                                        cfWarnings.Add(skipWarning);
                                        continue;
                                    }

                                    // CF value keys are prefixed "f" + FieldDefKey
                                    cfValues["f" + fieldKeyByCaption[inputName]] = inputValue;

                                    ASObject savedField = new ASObject();
                                    savedField.Add("field", fieldInput["name"]);
                                    savedField.Add("value", inputValue);
                                    cfSaved.Add(savedField);
                                }
                            }

                            // validate the custom field values
                            if (!cfManager.validate(customFieldData))
                            {
                                System.Text.StringBuilder cfErrorBuilder = new System.Text.StringBuilder();
                                foreach (ASObject cfError in cfManager.errors)
                                {
                                    // All validator messages are joined with "; " into one error
                                    // string, for example "A is required; B is too long".
                                    if (cfErrorBuilder.Length > 0) cfErrorBuilder.Append("; ");
                                    cfErrorBuilder.Append(u.OverrideBlank(cfError["message"]));
                                }

                                writeToLog("ToolAddUpdateProject: Custom field validation failed - " + cfErrorBuilder.ToString());
                                return ToolErrorResult(id, "Custom field validation failed: " + cfErrorBuilder.ToString());
                            }
                        }
                    }
                    else if (customFieldsInput != null && customFieldsInput.Length > 0)
                    {
                        ASObject noCfWarning = new ASObject();
                        noCfWarning.Add("field", "customFields");
                        noCfWarning.Add("message", "No custom fields are configured for projects in this company — customFields were skipped.");
                        cfWarnings.Add(noCfWarning);
                    }
                }
                else if (customFieldsInput != null && customFieldsInput.Length > 0)
                {
                    ASObject noCfRight = new ASObject();
                    noCfRight.Add("field", "customFields");
                    noCfRight.Add("message", "You do not have the prjDashCustomFields right — customFields were skipped.");
                    cfWarnings.Add(noCfRight);
                }

                // Every string input goes through u.DBValue, and flags go as long values;
                // @AccountManager and @ProjectManager carry user IDs despite their names.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@ProjectName", u.DBValue(inProjectName));
                d.AddParameter("@Client", u.DBValue(inClient));
                d.AddParameter("@ProjectNumber", u.DBValue(inProjectNumber));
                d.AddParameter("@ProjectStatusID", u.DBValue(inProjectStatusID));
                d.AddParameter("@ProjectTypeName", u.DBValue(inProjectTypeName));
                d.AddParameter("@ClientDivisionID", u.DBValue(inClientDivisionID));
                d.AddParameter("@ClientProductID", u.DBValue(inClientProductID));
                d.AddParameter("@OfficeID", u.DBValue(inOfficeID));
                d.AddParameter("@GLCompanyID", u.DBValue(inGLCompanyID));
                d.AddParameter("@ClassID", u.DBValue(inClassID));
                d.AddParameter("@CopyProjectNumber", u.DBValue(inCopyProjectNumber));
                d.AddParameter("@CopyEstimate", (long)inCopyEstimate);
                d.AddParameter("@EstimateInternalApproverUserID", u.DBValue(inEstimateInternalApproverUserID));
                d.AddParameter("@AccountManager", u.DBValue(inAccountManagerUserID));
                d.AddParameter("@TeamName", u.DBValue(inTeamName));
                d.AddParameter("@LeadID", u.DBValue(inLeadID));
                d.AddParameter("@ProjectColor", u.DBValue(inProjectColor));
                d.AddParameter("@ModelYear", u.DBValue(inModelYear));
                d.AddParameter("@CampaignID", u.DBValue(inCampaignID));
                d.AddParameter("@CampaignSegmentName", u.DBValue(inCampaignSegment));
                d.AddParameter("@Template", (long)inTemplate);
                d.AddParameter("@Opportunity", (long)inOpportunity);
                d.AddParameter("@ProjectManager", u.DBValue(inProjectManagerUserID));
                d.AddParameter("@DoNotCopyAssignments", (long)inDoNotCopyAssignments);
                d.AddParameter("@StatusNotes", u.DBValue(inStatusNotes));

                writeToLog("ToolAddUpdateProject: Executing spApiAIAddUpdateProject");
                // The procedure both creates and updates: the wasUpdated column of its project row
                // tells which happened.
                System.Data.DataSet ds = d.ExecuteDataset("spApiAIAddUpdateProject");
                writeToLog(string.Format("ToolAddUpdateProject: ExecuteDataset returned {0} tables", ds?.Tables.Count ?? 0));
                // A null dataset or one with no tables is reported as no response and ends the
                // call.
                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("ToolAddUpdateProject: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }
                System.Data.DataTable errorTable = ds.Tables[0];
                // The first table is checked for errors before it is interpreted any further. When
                // errors exist, the combined message becomes the tool error.
                if (AItableErrorsExist(errorTable))
                {
                    string errorMessage = getCombinedErrorMessage("An error occurred updating project.");
                    writeToLog("ToolAddUpdateProject: Error - " + errorMessage);
                    return ToolErrorResult(id, errorMessage);
                }

                // if this SP version returns a warnings table first, skip past it to result/project tables
                int projectTableIndex = 0;
                // The first table is taken to be warnings when it has errorType but not projectKey
                // and more tables follow. For example, tables [warnings, project, changes] give
                // project index 1 and changes index 2, while [project, changes] give 0 and 1.
                bool hasWarningsTable = errorTable.Columns.Contains("errorType")
                                        && !errorTable.Columns.Contains("projectKey")
                                        && ds.Tables.Count > 1;
                System.Collections.ArrayList spWarnings = null;
                if (hasWarningsTable)
                {
                    projectTableIndex = 1;
                    // Warning rows are returned only when the warnings table actually has rows.
                    if (errorTable.Rows.Count > 0)
                        spWarnings = McpGetRows(errorTable, null);
                }

                // This guards against a warnings table with nothing after it.
                if (ds.Tables.Count <= projectTableIndex)
                {
                    writeToLog("ToolAddUpdateProject: Project result table missing");
                    return ToolErrorResult(id, "Project operation failed — no result returned.");
                }
                System.Data.DataTable projectTable = ds.Tables[projectTableIndex];
                if (projectTable == null || projectTable.Rows.Count == 0)
                {
                    writeToLog("ToolAddUpdateProject: Project operation failed - no result returned");
                    return ToolErrorResult(id, "Project operation failed — no result returned.");
                }
                System.Data.DataRow projectRow = projectTable.Rows[0];
                // Only a value of exactly 1 counts as an update; anything else, including an
                // absent value, is handled as a create.
                bool wasUpdated = u.OverrideBlank(projectRow["wasUpdated"], (long)0, "") == 1;
                long returnedProjectKey = u.OverrideBlank(projectRow["projectKey"], (long)0, "");
                long returnedCustomFieldKey = u.OverrideBlank(projectRow["customFieldKey"], (long)0, "");
                long returnedCopyProjectKey = u.OverrideBlank(projectRow["copyProjectKey"], (long)0, "");
                // The returned project object is the first row converted with the table's ignore
                // list applied.
                ASObject projectOut = (ASObject)McpGetRows(projectTable, getKeyIgnoreList(projectTable))[0];

                // if new project required copying specifications, process it now
                if (!wasUpdated && returnedCopyProjectKey > 0 && inCopySpecs)
                {
                    if (u.OverrideBlank((object)dw.GetPreference(companyKey, "DoNotCopySpecs"), (long)0, "") != 1)
                    {
                        CopySpecSheets(returnedCopyProjectKey, returnedProjectKey);
                        writeToLog(string.Format("ToolAddUpdateProject: Copied spec sheets from projectKey={0} to projectKey={1}", returnedCopyProjectKey, returnedProjectKey));
                    }
                }

                // Rights are checked again here so that r is set before the save condition reads
                // it.
                if (r == null) r = new GALTEVIO.Framework.Rights(userKey, true);

                // save the CF values to tObjectFieldSet if we have custom fields to write
                if (customFieldsInput != null && customFieldsInput.Length > 0
                    && (r.Admin || r.hasRight("prjDashCustomFields")))
                {
                    if (cfManager == null)
                        cfManager = new GALTEVIO.Framework.CFManager();

                    // If the procedure returned no custom field key, a new record is created from
                    // the company default field set before anything is saved.
                    if (returnedCustomFieldKey == 0)
                    {
                        // new project with no CF record yet — create one and link it
                        long newObjFSKey = cfManager.getFieldSetKey("Project", companyKey);
                        if (newObjFSKey == 0)
                        {
                            ASObject cfSkipWarning = new ASObject();
                            cfSkipWarning.Add("field", "customFields");
                            cfSkipWarning.Add("message", "No custom fields are configured for projects in this company — customFields were skipped.");
                            cfWarnings.Add(cfSkipWarning);
                        }
                        else
                        {
                            // CreateNew returns the new record key; only a positive key is linked
                            // to the project through the UPDATE below.
                            returnedCustomFieldKey = cfManager.CreateNew(newObjFSKey);

                            if (returnedCustomFieldKey > 0)
                            {
                                // link the new CF record to the project
                                d.RemoveParameters(false);
                                d.AddParameter("@ProjectKey", returnedProjectKey);
                                d.AddParameter("@CustomFieldKey", returnedCustomFieldKey);
                                d.ExecNonQuery(System.Data.CommandType.Text,
                                    @"UPDATE tProject SET CustomFieldKey = @CustomFieldKey WHERE ProjectKey = @ProjectKey", true);
                                writeToLog(string.Format("ToolAddUpdateProject: Created new customFieldKey={0} for projectKey={1}", returnedCustomFieldKey, returnedProjectKey));
                            }
                            else
                            {
                                ASObject cfCreateErr = new ASObject();
                                cfCreateErr.Add("field", "customFields");
                                cfCreateErr.Add("message", "Failed to create custom field record — customFields were skipped.");
                                cfWarnings.Add(cfCreateErr);
                                // Resetting to 0 makes the save step below skip, leaving only the
                                // warning.
                                returnedCustomFieldKey = 0;
                            }
                        }
                    }

                    // This writes the merged values under the key returned by the procedure or the
                    // one just created.
                    if (returnedCustomFieldKey > 0)
                    {
                        cfManager.UpdateDatabase(customFieldData, returnedCustomFieldKey, (int)userKey);
                        writeToLog(string.Format("ToolAddUpdateProject: Saved custom fields for customFieldKey={0}", returnedCustomFieldKey));
                    }
                }

                // for updates: optional data-change table follows the project table
                System.Collections.ArrayList changesList = null;
                // For updates, the procedure may return a table of changed data directly after the
                // project table.
                int dataChangesTableIdx = projectTableIndex + 1;
                // The change list is built only for updates and only when that table exists and
                // has rows.
                if (wasUpdated
                    && ds.Tables.Count > dataChangesTableIdx
                    && ds.Tables[dataChangesTableIdx].Rows.Count > 0)
                {
                    changesList = McpGetRows(ds.Tables[dataChangesTableIdx], getKeyIgnoreList(ds.Tables[dataChangesTableIdx]));
                }

                // build and return the response object
                ASObject resultObj = new ASObject();
                resultObj.Add("project", projectOut);
                if (changesList != null && changesList.Count > 0)
                    resultObj.Add("changes", changesList);
                if (spWarnings != null && spWarnings.Count > 0)
                    resultObj.Add("warnings", spWarnings);
                if (cfSaved.Count > 0)
                    resultObj.Add("customFieldsSaved", cfSaved);
                if (cfWarnings.Count > 0)
                    resultObj.Add("customFieldWarnings", cfWarnings);

                // The same word, "updated" or "created", is used in both the event log entry and
                // the trace log.
                string logMsg = wasUpdated ? "updated" : "created";
                // The event is recorded against the project key the procedure returned, with the
                // inbound project number in its description.
                dw.LogEvent(companyKey, userKey, "Project", returnedProjectKey,
                    "Project " + logMsg, returnedProjectKey, "Project " + inProjectNumber + " " + logMsg + " via MCP", inProjectNumber, "", 0);
                writeToLog(string.Format("ToolAddUpdateProject: Project {0} successfully - projectKey={1}, projectNumber='{2}'", logMsg, returnedProjectKey, inProjectNumber));
                return ToolSuccessResult(id, resultObj);
            }
            catch (System.Exception e)
            {
                writeToLog("ToolAddUpdateProject: Exception - " + e.GetType().Name + ": " + e.Message);
                writeToLog("ToolAddUpdateProject: StackTrace - " + e.StackTrace);
                return ToolErrorResult(id, "Internal error: " + e.Message);
            }
        }
    }
}
