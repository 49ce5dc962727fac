/*
 * Routes MCP tools/call requests by tool name to the per-tool handlers and builds the JSON-RPC 2.0
 * envelopes those handlers return. HandleToolsCall normalizes the arguments and picks a handler in
 * a switch. Any exception a handler throws becomes an isError tool result, while missing params or
 * an unknown name become JSON-RPC error objects. DataTable results pass through McpGetRows or
 * McpGetRowsPlainKeys, which drop columns matching sensitive patterns before the rows are
 * converted. The _display builders and MakeTool/Prop produce rendering hints and input schemas;
 * Prop tags each property with a temporary _name key that MakeTool or a parent Prop's items must
 * consume exactly once.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using System.Web;

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        #region Tool Execution

        /// <summary>
        /// Two failure channels exist: McpError puts a JSON-RPC "error" object in place of
        /// "result", while ToolErrorResult returns a normal "result" with isError true.
        /// Protocol-level problems (no params, unknown tool) use the first; argument and execution
        /// problems use the second.
        /// </summary>
        private string HandleToolsCall(object id, dynamic prms)
        {
            if (prms == null)
                return McpError(id, -32602, "Invalid params — missing params object");
            // The resulting string is matched exactly and case-sensitively by the switch below;
            // any value not listed, including a blank one, reaches the default branch.
            string toolName = u.OverrideBlank(prms["name"]);
            // NormalizeToolArgs never returns null, so every handler can index toolArgs without a
            // null check.
            ASObject toolArgs = NormalizeToolArgs(prms["arguments"]);
            writeToLog("MCPHandler.HandleToolsCall: tool=" + toolName);

            // The try covers every handler. An exception is logged with its stack trace and sent
            // back as a tool error carrying ex.Message, so the client sees a failed tool call
            // instead of a transport error.
            try
            {
                switch (toolName)
                {
                    // A null riskType makes ToolGetProjectSummary return the unfiltered summary;
                    // get_projects_at_risk below reuses the same handler with a validated filter.
                    case "get_project_summary": return ToolGetProjectSummary(id, toolArgs, null     );
                    case "get_project_margin":  return ToolGetProjectMargin(id,  toolArgs);
                    case "get_projects_at_risk":
                        // The value is lower-cased before the check, so "Over_Budget" is accepted
                        // and passed on as "over_budget". Anything outside the three listed values
                        // returns a tool error before the handler runs.
                        string riskType = u.OverrideBlank(((Hashtable)toolArgs)["riskType"]).ToLower();
                        if (riskType != "over_budget" && riskType != "behind_schedule" && riskType != "near_overbudget")
                            return ToolErrorResult(id, "riskType is required and must be one of: over_budget, behind_schedule, near_overbudget.");
                        return ToolGetProjectSummary(id, toolArgs, riskType);
                    case "get_assignments":          return ToolGetAssignments(id, toolArgs);
                    case "get_resource_availability":return ToolGetResourceAvailability(id, toolArgs);
                    case "get_schedule_details":     return ToolGetScheduleDetails(id, toolArgs);
                    case "get_project_files":        return ToolGetProjectFiles(id, toolArgs);
                    case "get_conversations":        return ToolGetConversations(id, toolArgs);
                    case "get_spec_sheets":          return ToolGetSpecSheets(id, toolArgs);
                    case "get_spec_sheet_templates": return ToolGetSpecSheetTemplates(id, toolArgs);
                    case "add_update_spec_sheet":    return ToolAddUpdateSpecSheet(id, toolArgs);
                    case "copy_spec_sheets":         return ToolCopySpecSheets(id, toolArgs);
                    case "add_task":             return ToolAddTask(id, toolArgs);
                    case "add_activity":         return ToolAddActivity(id, toolArgs);
                    case "add_update_todo":      return ToolAddUpdateToDo(id, toolArgs);
                    case "reassign_task":        return ToolReassignTask(id, toolArgs);
                    case "add_update_project":   return ToolAddUpdateProject(id, toolArgs);
                    case "add_update_campaign":  return ToolAddUpdateCampaign(id, toolArgs);
                    case "get_calendar_events":  return ToolGetCalendarEvents(id, toolArgs);
                    case "get_action_log":       return ToolGetActionLog(id, toolArgs);
                    case "search_everything":    return ToolSearchEverything(id, toolArgs);
                    case "get_items_to_approve": return ToolGetItemsToApprove(id, toolArgs);
                    case "approve_item":         return ToolApproveItem(id, toolArgs);
                    case "submit_expense_envelope": return ToolSubmitExpenseEnvelope(id, toolArgs);
                    case "add_expense_receipt":     return ToolAddExpenseReceipt(id, toolArgs);
                    case "get_billing_status":      return ToolGetBillingStatus(id, toolArgs);
                    case "get_ar_aging":            return ToolGetARAging(id, toolArgs);
                    case "get_client_health":       return ToolGetClientHealth(id, toolArgs);
                    case "get_dso":                 return ToolGetDSO(id, toolArgs);
                    case "get_financial_targets":   return ToolGetFinancialTargets(id, toolArgs);
                    case "get_overdue_invoices":    return ToolGetOverdueInvoices(id, toolArgs);
                    case "get_cash_position":       return ToolGetCashPosition(id, toolArgs);
                    case "get_cash_forecast":       return ToolGetCashForecast(id, toolArgs);
                    case "get_dashboard":           return ToolGetDashboard(id, toolArgs);
                    case "get_vendor_payments":     return ToolGetVendorPayments(id, toolArgs);
                    case "get_customer_concentration": return ToolGetCustomerConcentration(id, toolArgs);
                    case "get_revenue_by_item":     return ToolGetRevenueByItem(id, toolArgs);
                    case "get_transaction_register": return ToolGetTransactionRegister(id, toolArgs);
                    case "get_ap_aging":            return ToolGetAPAging(id, toolArgs);
                    case "get_corporate_pl":        return ToolGetCorporatePL(id, toolArgs);
                    case "get_expense_envelopes":   return ToolGetExpenseEnvelopes(id, toolArgs);
                    case "get_expense_envelope":    return ToolGetExpenseEnvelope(id, toolArgs);
                    case "add_journal_entry":       return ToolAddJournalEntry(id, toolArgs);
                    case "prepare_attachment":      return ToolPrepareAttachment(id, toolArgs);
                    case "get_client_pl_multi":     return ToolGetClientPLMulti(id, toolArgs);
                    case "get_project_pl_multi":    return ToolGetProjectPLMulti(id, toolArgs);
                    case "add_vendor_invoice":      return ToolAddVendorInvoice(id, toolArgs);
                    case "add_update_client_invoice": return ToolAddUpdateClientInvoice(id, toolArgs);
                    case "get_unapplied_advance_bills": return ToolGetUnappliedAdvanceBills(id, toolArgs);
                    case "get_lookup_list":         return ToolGetLookupList(id, toolArgs);
                    case "get_pipeline_leads":       return ToolGetPipelineLeads(id, toolArgs);
                    case "get_opportunities":        return ToolGetOpportunities(id, toolArgs);
                    case "search_contacts":          return ToolSearchContacts(id, toolArgs);
                    case "add_opportunity":          return ToolAddOpportunity(id, toolArgs);
                    case "add_lead":                 return ToolAddLead(id, toolArgs);
                    case "add_update_company":       return ToolAddUpdateCompany(id, toolArgs);
                    case "get_company_details":      return ToolGetCompanyDetails(id, toolArgs);
                    case "update_client":            return ToolUpdateClient(id, toolArgs);
                    case "update_vendor":            return ToolUpdateVendor(id, toolArgs);
                    case "convert_company_to_client": return ToolConvertCompanyToClient(id, toolArgs);
                    case "convert_company_to_vendor": return ToolConvertCompanyToVendor(id, toolArgs);
                    case "get_time_entries":         return ToolGetTimeEntries(id, toolArgs);
                    case "get_utilization":          return ToolGetUtilization(id, toolArgs);
                    case "add_time_entry":           return ToolAddTimeEntry(id, toolArgs);
                    case "start_timer":              return ToolStartTimer(id, toolArgs);
                    case "submit_timesheet":      return ToolSubmitTimesheet(id, toolArgs);
                    // -32601 is the JSON-RPC "method not found" code, reported here as a protocol
                    // error rather than as a tool result.
                    default:                      return McpError(id, -32601, "Unknown tool: " + toolName);
                }
            }
            catch (Exception ex)
            {
                writeToLog("MCPHandler.HandleToolsCall [" + toolName + "]: " + ex.GetType().Name + ": " + ex.Message + "\n" + ex.StackTrace);
                return ToolErrorResult(id, "Internal error executing tool: " + ex.Message);
            }
        }

        // Strip sensitive columns before passing DataTable to getArrayListFromDataTable
        private ArrayList McpGetRows(DataTable dt, ArrayList extraIgnore = null)
        {
            // A null table yields an empty list rather than an exception, so handlers may pass
            // query results straight in.
            if (dt == null) return new ArrayList();
            // The ignore list merges the caller's extra columns with every column found to match a
            // sensitive pattern. Extra columns are added exactly as given, so callers should pass
            // them in the same lower-case form used below.
            ArrayList ignore = new ArrayList();
            if (extraIgnore != null) foreach (string col in extraIgnore) ignore.Add(col);
            foreach (DataColumn dtCol in dt.Columns)
            {
                // Matching is an ordinal substring test on the lower-cased column name. A pattern
                // containing upper-case letters can therefore never match.
                string colName = dtCol.ColumnName.ToLower();
                foreach (string pattern in _mcpSensitivePatterns)
                {
                    if (colName.Contains(pattern))
                    {
                        // The Contains check prevents a duplicate entry when extraIgnore already
                        // listed the column. The break stops at the first matching pattern because
                        // one match is enough to exclude the column.
                        if (!ignore.Contains(colName)) ignore.Add(colName);
                        break;
                    }
                }
            }
            // null is passed when nothing is to be ignored, rather than an empty list.
            return getArrayListFromDataTable(dt, ignore.Count > 0 ? ignore : null, null);
        }

        // Like McpGetRows but re-adds key columns under their camelCase names
        // so the server can pass them directly to subsequent tool calls without guessing.
        private ArrayList McpGetRowsPlainKeys(DataTable dt)
        {
            if (dt == null) return new ArrayList();

            // Every column whose lower-cased name ends in "key" is first excluded from normal
            // conversion, then re-added below under its toCamelCase name. That name is what
            // callers pass back to later tool calls.
            ArrayList extraIgnore = new ArrayList();
            foreach (DataColumn col in dt.Columns)
                if (col.ColumnName.ToLower().EndsWith("key"))
                    extraIgnore.Add(col.ColumnName.ToLower());

            ArrayList rows = McpGetRows(dt, extraIgnore);

            // The loop is bounded by both counts and pairs rows[i] with dt.Rows[i], so it relies
            // on the conversion keeping row order and count.
            for (int i = 0; i < rows.Count && i < dt.Rows.Count; i++)
            {
                // Hashtable.Add throws ArgumentException if the row already holds the camelCase
                // name, for example from a non-key column with the same converted name.
                // HandleToolsCall's catch would turn that into a tool error.
                ASObject row = (ASObject)rows[i];
                foreach (DataColumn col in dt.Columns)
                {
                    if (!col.ColumnName.ToLower().EndsWith("key")) continue;
                    ((Hashtable)row).Add(toCamelCase(col.ColumnName), u.OverrideBlank(dt.Rows[i][col.ColumnName], 0L, ""));
                }
            }
            return rows;
        }

        private ASObject NormalizeToolArgs(object raw)
        {
            // Null arguments become an empty object, so tools with no required arguments work when
            // "arguments" is omitted.
            if (raw == null)
                return new ASObject();

            // An ASObject is returned as the same instance, not copied.
            ASObject obj = raw as ASObject;
            if (obj != null)
                return obj;

            // Strings are excluded because string itself implements IEnumerable; otherwise a bare
            // string argument would be wrapped under "array". Arrays and lists are wrapped under
            // the key "array", where a handler can look for them.
            if (raw is System.Collections.IEnumerable && !(raw is string))
            {
                // MCP clients sometimes send arguments as a bare array instead of an object
                writeToLog("MCPHandler.NormalizeToolArgs: arguments arrived as " + raw.GetType().FullName + "; wrapping under 'array' key");
                ASObject wrapped = new ASObject();
                ((Hashtable)wrapped).Add("array", raw);
                return wrapped;
            }

            // Scalars such as numbers, booleans and strings reach here and are dropped with a log
            // entry, so the tool then runs as if no arguments were given.
            writeToLog("MCPHandler.NormalizeToolArgs: unexpected arguments type " + raw.GetType().FullName + "; treating as empty");
            return new ASObject();
        }

        // Assembles a success tool result from a data ASObject.
        private string ToolSuccessResult(object id, ASObject toolData)
        {
            // The tool data is serialized to JSON text first, with dates as yyyy-MM-ddTHH:mm:ss
            // and no zone. McpResult then serializes the envelope again, so content[0].text is a
            // JSON document carried inside a JSON string.
            ASObject contentItem = new ASObject();
            ((Hashtable)contentItem).Add("type", "text");
            ((Hashtable)contentItem).Add("text", jsonSer.SerializeASObject(toolData, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));

            // content.ToArray() turns the one-element list into an object array for serialization.
            ArrayList content = new ArrayList() { contentItem };
            ASObject result = new ASObject();
            ((Hashtable)result).Add("content", content.ToArray());
            ((Hashtable)result).Add("isError", false);
            return McpResult(id, result);
        }

        // Assembles a success tool result with an LLM-priming description and an _display hint.
        // _display goes first, then the data fields.
        private string ToolSuccessResult(object id, ASObject toolData, string description, ASObject display = null)
        {
            // The data keys are copied into a new object, so the caller's toolData is not
            // modified. A toolData key named "_display" makes Add throw when a display object is
            // also supplied.
            ASObject response = new ASObject();
            if (display != null)
                ((Hashtable)response).Add("_display", display);
            foreach (string key in ((Hashtable)toolData).Keys)
                ((Hashtable)response).Add(key, ((Hashtable)toolData)[key]);

            ASObject contentItem = new ASObject();
            ((Hashtable)contentItem).Add("type", "text");
            ((Hashtable)contentItem).Add("text", jsonSer.SerializeASObject(response, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));

            ArrayList content = new ArrayList() { contentItem };
            ASObject result = new ASObject();
            ((Hashtable)result).Add("content", content.ToArray());
            // The description sits on the result beside content, not inside the serialized text,
            // and is omitted when null or empty.
            if (!string.IsNullOrEmpty(description))
                ((Hashtable)result).Add("description", description);
            ((Hashtable)result).Add("isError", false);
            return McpResult(id, result);
        }

        // Assembles a tool error result (isError: true). The error message goes in content[0].text.
        private string ToolErrorResult(object id, string message)
        {
            // Unlike the success builders, the message is placed as plain text without JSON
            // serialization.
            ASObject contentItem = new ASObject();
            ((Hashtable)contentItem).Add("type", "text");
            ((Hashtable)contentItem).Add("text", message);

            ArrayList content = new ArrayList() { contentItem };
            ASObject result = new ASObject();
            ((Hashtable)result).Add("content", content.ToArray());
            ((Hashtable)result).Add("isError", true);
            return McpResult(id, result);
        }

        // Returns a message with all accumulated errors and clears the errors list.
        // – 0 errors: returns defaultMessage
        // – 1 error:  returns that error's message directly (no wrapper)
        // – N errors: returns "Multiple errors:\n- msg1\n- msg2\n…" (the AI handles reporting)
        protected string getCombinedErrorMessage(string defaultMessage)
        {
            // errors is a list shared across the handler's calls. With no errors it is left alone
            // and defaultMessage is returned; in the other branches it is cleared, so a second
            // call returns defaultMessage unless new errors were added.
            if (errors == null || errors.Count == 0)
            {
                return defaultMessage;
            }
            else if (errors.Count == 1)
            {
                // Each entry is cast to ASObject and read by its "message" key. A blank message
                // falls back to defaultMessage, although the list is still cleared.
                string singleMsg = u.OverrideBlank(((Hashtable)(ASObject)errors[0])["message"]);
                errors.Clear();
                return singleMsg.Length > 0 ? singleMsg : defaultMessage;
            }
            else
            {
                // Blank messages are skipped. For example, errors with messages "A" and "" leave
                // messages as ["- A"], and the single-entry branch returns "A".
                ArrayList messages = new ArrayList();
                foreach (ASObject errItem in errors)
                {
                    string msg = u.OverrideBlank(((Hashtable)errItem)["message"]);
                    if (msg.Length > 0) messages.Add("- " + msg);
                }
                errors.Clear();
                if (messages.Count == 0) return defaultMessage;
                else if (messages.Count == 1) return ((string)messages[0]).Substring(2); // strip leading "- "
                else return "Multiple errors:\n" + string.Join("\n", (string[])messages.ToArray(typeof(string)));
            }
        }

        /// <summary>
        /// The id is echoed exactly as received, whether number, string or null, so the client can
        /// match the response to its request.
        /// </summary>
        private string McpResult(object id, ASObject result)
        {
            ASObject resp = new ASObject();
            ((Hashtable)resp).Add("jsonrpc", "2.0");
            ((Hashtable)resp).Add("id",      id);
            ((Hashtable)resp).Add("result",  result);
            return jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss");
        }

        /// <summary>
        /// code and message form the JSON-RPC error object, which replaces "result"; no result key
        /// is written.
        /// </summary>
        private string McpError(object id, int code, string message)
        {
            ASObject errObj = new ASObject();
            ((Hashtable)errObj).Add("code",    code);
            ((Hashtable)errObj).Add("message", message);

            ASObject resp = new ASObject();
            ((Hashtable)resp).Add("jsonrpc", "2.0");
            ((Hashtable)resp).Add("id",      id);
            ((Hashtable)resp).Add("error",   errObj);

            return jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss");
        }

        #endregion

        #region _display Builders

        // Builds a _display object for flat or grouped list tools (Option 1).
        // Pass null/empty for groupBy when the tool always returns a flat list.
        // extraFields: additional output fields to include 
        private ASObject makeListDisplay(string groupBy, string groupHeader, object[] columns, object[] extraFields = null, string instructions = null)
        {
            // Only non-empty arguments become keys, so an omitted groupBy, header, columns,
            // extraFields or instructions is absent from the hint instead of being sent as null.
            ASObject d = new ASObject();
            if (!string.IsNullOrEmpty(groupBy))    ((Hashtable)d).Add("groupBy",    groupBy);
            if (!string.IsNullOrEmpty(groupHeader)) ((Hashtable)d).Add("groupHeader", groupHeader);
            if (columns != null && columns.Length > 0)    ((Hashtable)d).Add("columns",     columns);
            if (extraFields != null && extraFields.Length > 0) ((Hashtable)d).Add("extraFields", extraFields);
            if (!string.IsNullOrEmpty(instructions)) ((Hashtable)d).Add("instructions", instructions);
            return d;
        }

        // Builds a _display object for detail/single-record tools (Option 2).
        // layout and instructions live as top-level props .
        private ASObject makeDetailDisplay(object[] sections, string instructions)
        {
            // layout is always "detail"; sections and instructions are added only when non-empty.
            ASObject d = new ASObject();
            ((Hashtable)d).Add("layout", "detail");
            if (sections != null && sections.Length > 0) ((Hashtable)d).Add("sections", sections);
            if (!string.IsNullOrEmpty(instructions)) ((Hashtable)d).Add("instructions", instructions);
            return d;
        }

        // Builds a _display object for hierarchical/nested-tree responses (Option 3).
        private ASObject makeHierarchicalDisplay(string instructions)
        {
            // Only layout and optional instructions are emitted; the hierarchical shape itself
            // comes from the data.
            ASObject d = new ASObject();
            ((Hashtable)d).Add("layout", "hierarchical");
            if (!string.IsNullOrEmpty(instructions)) ((Hashtable)d).Add("instructions", instructions);
            return d;
        }

        // ── Atom builders ────────────────────────────────────────────────────────

        // Single table column definition.
        // When format is set, emits {"format":"...", "label":"...", ...} — format replaces field.
        // When format is absent, emits {"field":"...", "label":"...", ...}.
        // link is for hrefs (url field)
        private ASObject makeColumn(string field, string label, string format = null, string formatValue = null, string link = null)
        {
            // format takes precedence over field, so a call with both set emits only "format" and
            // drops the field name. With both empty, only the label and optional extras are
            // written.
            ASObject c = new ASObject();
            if (!string.IsNullOrEmpty(format))
                ((Hashtable)c).Add("format", format);
            else if (!string.IsNullOrEmpty(field))
                ((Hashtable)c).Add("field", field);
            ((Hashtable)c).Add("label", label);
            if (!string.IsNullOrEmpty(formatValue))
                ((Hashtable)c).Add("format_value", formatValue);
            if (!string.IsNullOrEmpty(link))
                ((Hashtable)c).Add("link", link);
            return c;
        }

        // Single detail-layout field/property row.
        private ASObject makeField(string field, string label, string formatValue = null)
        {
            // Unlike makeColumn, field is always written, even when null or empty.
            ASObject f = new ASObject();
            ((Hashtable)f).Add("field", field);
            ((Hashtable)f).Add("label", label);
            if (!string.IsNullOrEmpty(formatValue))
                ((Hashtable)f).Add("format_value", formatValue);
            return f;
        }

        // Detail-layout section grouping related fields.
        private ASObject makeSection(string heading, params object[] fields)
        {
            // Fields arrive through params, so makeSection("Totals", a, b) yields fields [a, b].
            // With no fields, the key is omitted.
            ASObject s = new ASObject();
            ((Hashtable)s).Add("heading", heading);
            if (fields != null && fields.Length > 0)
                ((Hashtable)s).Add("fields", fields);
            return s;
        }

        /// <summary>
        /// Each property is keyed by its _name. Hashtable.Add throws on a duplicate name, and on a
        /// null name as well, which is the case if a Prop object passes through MakeTool a second
        /// time after its _name was stripped.
        /// </summary>
        private ASObject MakeTool(string name, string description, object[] properties, string[] required)
        {
            ASObject propsObj = new ASObject();
            foreach (ASObject p in properties)
                ((Hashtable)propsObj).Add((string)((Hashtable)p)["_name"], p);
            // Strip the temporary _name key from each schema entry
            foreach (ASObject p in properties)
                ((Hashtable)p).Remove("_name");

            ASObject inputSchema = new ASObject();
            ((Hashtable)inputSchema).Add("type", "object");
            ((Hashtable)inputSchema).Add("properties", propsObj);
            // required must not be null. An empty array leaves the "required" key out of the
            // schema altogether.
            if (required.Length > 0)
                ((Hashtable)inputSchema).Add("required", required);

            ASObject tool = new ASObject();
            ((Hashtable)tool).Add("name", name);
            ((Hashtable)tool).Add("description", description);
            ((Hashtable)tool).Add("inputSchema", inputSchema);
            return tool;
        }

        // No properties overload
        private ASObject MakeTool(string name, string description, string[][] emptyProps, string[] required)
        {
            // The emptyProps argument only selects this overload and its contents are ignored; the
            // tool gets an object schema with an empty properties map.
            return MakeTool(name, description, new object[0], required);
        }

        // Helper: builds one property ASObject.
        // name is attached as _name temporarily; MakeTool strips it.
        private ASObject Prop(string name, string type, string description, bool required = false, object[] items = null, string[] enumValues = null)
        {
            // _name is stored on the object temporarily so a caller can list Prop results in an
            // array; MakeTool, or the items handling below, turns it into the key.
            ASObject p = new ASObject();
            ((Hashtable)p).Add("_name", name);
            ((Hashtable)p).Add("type", type);
            ((Hashtable)p).Add("description", description);
            if (enumValues != null && enumValues.Length > 0)
                ((Hashtable)p).Add("enum", enumValues);
            // items is honored only when type is exactly "array", and every item schema is typed
            // "object". Each item must be a Prop result, because its _name is read and removed
            // here, and repeated item names make Add throw.
            if (items != null && type == "array")
            {
                ASObject itemSchema = new ASObject();
                ((Hashtable)itemSchema).Add("type", "object");
                ASObject itemProps = new ASObject();
                foreach (ASObject ip in items)
                {
                    string itemName = (string)((Hashtable)ip)["_name"];
                    ((Hashtable)ip).Remove("_name");
                    ((Hashtable)itemProps).Add(itemName, ip);
                }
                ((Hashtable)itemSchema).Add("properties", itemProps);
                ((Hashtable)p).Add("items", itemSchema);
            }
            return p;
        }

        #endregion
    }
}
