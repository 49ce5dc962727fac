/*
 * Implements two MCP tool calls for client invoices, plus the argument helpers they share. Each
 * tool first rejects unknown argument names, then parses and checks its inputs. It then clears the
 * parameters, adds a fresh set and runs one stored procedure that returns several result sets.
 * Table 0 holds errors or warnings, and any error ends the call with an error result. Otherwise
 * the later tables become a response object, sent with a one-line summary and a display hint for
 * the client. Key arguments, and every field ending in "Key" inside JSON arrays, may arrive as
 * encrypted tokens and are decoded to numbers before reaching the database.
 */
#region Using directives 

using GALTEVIO.Framework;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Web;
using com.TheSilentGroup.Fluorine;


#endregion

namespace WJAPI.API
{
    /// <summary>
    /// MCP (Model Context Protocol) TOOL HANDLER
    /// Implements MCP tools/call methods with authentication for AI integrations
    /// NAMESPACE: WJAPI.API
    /// 
    /// SECURITY: All operations enforce bearer token authentication and
    /// CompanyKey/UserKey isolation to ensure data security across tenants.
    /// </summary>
    public partial class MCPHandler : APIBase
    {
        #region Client Invoices (api_get_unapplied_advance_bills / api_add_update_client_invoice)

        /// <summary>Create or update a client invoice (header + lines + advance-bill applications), optionally approve / post</summary>
        private string ToolAddUpdateClientInvoice(object id, ASObject args)
        {
            // Any exception below is turned into a tool error result, so the caller always gets a
            // response for this id.
            try
            {
                writeToLog("ToolAddUpdateClientInvoice: Method started");

                // Argument names are checked before anything is parsed, so a misspelled name such
                // as "line" is reported with the hint "lines" instead of being ignored.
                string unknownError = mcpUnknownArgs(args, _clientInvoiceArgs);
                if (unknownError != null) return ToolErrorResult(id, unknownError);

                // Yields 0 when the argument is absent or cannot be read as a number; with 0 no
                // @InvoiceKey is sent, so the procedure receives no key for the invoice.
                long invoiceKey = mcpKeyArg(args["invoiceKey"]);
                string invoiceNumber = u.OverrideBlank(args["invoiceNumber"]);
                string invoiceDateText = u.OverrideBlank(args["invoiceDate"]);
                string postingDateText = u.OverrideBlank(args["postingDate"]);
                string dueDateText = u.OverrideBlank(args["dueDate"]);
                string exchangeRateText = u.OverrideBlank(args["exchangeRate"]);
                string advanceBillText = u.OverrideBlank(args["advanceBill"]);
                writeToLog($"ToolAddUpdateClientInvoice: invoiceKey={invoiceKey}, invoiceNumber='{invoiceNumber}', clientID='{u.OverrideBlank(args["clientID"])}'");

                // The text and the parsed date are kept apart so that "not given" (empty text) can
                // be told from "given but unparseable" (text present, no date); only the second
                // case is rejected.
                DateTime? invoiceDate = parseDate(invoiceDateText);
                DateTime? postingDate = parseDate(postingDateText);
                DateTime? dueDate = parseDate(dueDateText);
                if (invoiceDateText.Length > 0 && !invoiceDate.HasValue) return ToolErrorResult(id, "invoiceDate is not a valid date. Use YYYY-MM-DD format.");
                if (postingDateText.Length > 0 && !postingDate.HasValue) return ToolErrorResult(id, "postingDate is not a valid date. Use YYYY-MM-DD format.");
                if (dueDateText.Length > 0 && !dueDate.HasValue) return ToolErrorResult(id, "dueDate is not a valid date. Use YYYY-MM-DD format.");

                // Stays 0 when no rate is given; only a rate above 0 is sent (see @ExchangeRate
                // below), so 0 or a negative rate is accepted here but never passed on.
                decimal exchangeRate = 0;
                if (exchangeRateText.Length > 0 && !decimal.TryParse(exchangeRateText, out exchangeRate)) return ToolErrorResult(id, "exchangeRate must be a number.");

                // unknownError is reused as the out variable; null means the array was absent,
                // empty or valid, and a non-null value stops the call before the database is
                // touched.
                string linesJson = mcpJsonArrayArg(args["lines"], "lines", out unknownError);
                if (unknownError != null) return ToolErrorResult(id, unknownError);
                string advanceBillsJson = mcpJsonArrayArg(args["advanceBills"], "advanceBills", out unknownError);
                if (unknownError != null) return ToolErrorResult(id, unknownError);

                // CompanyKey and UserKey come from the handler's own fields rather than from the
                // tool arguments.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", this.companyKey);
                d.AddParameter("@UserKey", this.userKey);
                // The key is sent only when positive, and it is narrowed to int for the procedure.
                if (invoiceKey > 0) d.AddParameter("@InvoiceKey", (int)invoiceKey);
                d.AddParameter("@InvoiceNumber", u.DBValue(invoiceNumber));
                d.AddParameter("@ClientID", u.DBValue(u.OverrideBlank(args["clientID"])));
                d.AddParameter("@ClientName", u.DBValue(u.OverrideBlank(args["clientName"])));
                // mcpOptStr sends DBNull only when the argument is missing; a present but blank
                // value goes through as an empty string.
                d.AddParameter("@ProjectNumber", mcpOptStr(args, "projectNumber"));
                d.AddParameter("@InvoiceDate", u.DBDateValue(invoiceDate));
                d.AddParameter("@PostingDate", u.DBDateValue(postingDate));
                d.AddParameter("@DueDate", u.DBDateValue(dueDate));
                d.AddParameter("@GLCompanyID", u.DBValue(u.OverrideBlank(args["glCompanyID"])));
                d.AddParameter("@OfficeID", mcpOptStr(args, "officeID"));
                d.AddParameter("@ClassID", mcpOptStr(args, "classID"));
                d.AddParameter("@ARAccountNumber", u.DBValue(u.OverrideBlank(args["arAccountNumber"])));
                d.AddParameter("@TermsDescription", u.DBValue(u.OverrideBlank(args["termsDescription"])));
                d.AddParameter("@SalesTaxID", mcpOptStr(args, "salesTaxID"));
                d.AddParameter("@SalesTax2ID", mcpOptStr(args, "salesTax2ID"));
                d.AddParameter("@ContactName", u.DBValue(u.OverrideBlank(args["contactName"])));
                d.AddParameter("@HeaderComment", mcpOptStr(args, "headerComment"));
                d.AddParameter("@CurrencyID", u.DBValue(u.OverrideBlank(args["currencyID"])));
                if (exchangeRate > 0) d.AddParameter("@ExchangeRate", exchangeRate);
                // "TRUE" lowers to "true" and gives 1; a positive value from parseTinyInt also
                // gives 1; anything else gives 0; when advanceBill is omitted the parameter is not
                // sent at all.
                if (advanceBillText.Length > 0) d.AddParameter("@AdvanceBill", (parseTinyInt(advanceBillText) > 0L || advanceBillText.ToLower() == "true") ? 1 : 0);
                d.AddParameter("@LinesJson", u.DBValue(linesJson));
                d.AddParameter("@AdvanceBillsJson", u.DBValue(advanceBillsJson));
                // A missing approve or post argument counts as 0.
                d.AddParameter("@Approve", mcpFlag(args["approve"]) ? 1 : 0);
                d.AddParameter("@Post", mcpFlag(args["post"]) ? 1 : 0);

                writeToLog("ToolAddUpdateClientInvoice: Executing spApiAIInvoiceUpdate");
                // result sets: [0] errors / warnings, [1] the invoice, [2] invoice lines, [3] advance bills applied
                DataSet _dsCI = d.ExecuteDataset("spApiAIInvoiceUpdate");
                // A null dataset and a dataset with no tables are both treated as no response.
                if (_dsCI == null || _dsCI.Tables.Count == 0)
                {
                    writeToLog("ToolAddUpdateClientInvoice: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }
                DataTable _dtCIErr = _dsCI.Tables[0];
                // AItableErrorsExist decides whether table 0 holds real errors; rows that are not
                // errors survive and are returned as warnings further down.
                if (AItableErrorsExist(_dtCIErr))
                {
                    string _msgCIErr = getCombinedErrorMessage("Client invoice error.") + "\nNothing was saved - the whole call was rolled back.";
                    writeToLog("ToolAddUpdateClientInvoice: Error - " + _msgCIErr);
                    return ToolErrorResult(id, _msgCIErr);
                }
                errors.Clear();

                // Even with no errors, the call fails unless table 1 returns the saved invoice
                // row.
                if (_dsCI.Tables.Count < 2 || _dsCI.Tables[1].Rows.Count == 0)
                {
                    writeToLog("ToolAddUpdateClientInvoice: No success row returned");
                    return ToolErrorResult(id, "Client invoice operation failed — no result returned.");
                }

                // Only the first invoice row is used; the same row drives the summary below.
                ASObject _ciInv = (ASObject)McpGetRowsPlainKeys(_dsCI.Tables[1])[0];
                // Missing line or advance-bill tables become empty arrays, so the response always
                // carries both keys.
                ArrayList _ciLines = _dsCI.Tables.Count > 2 ? McpGetRowsPlainKeys(_dsCI.Tables[2]) : new ArrayList();
                ArrayList _ciAB = _dsCI.Tables.Count > 3 ? McpGetRowsPlainKeys(_dsCI.Tables[3]) : new ArrayList();
                ASObject _ciResp = new ASObject();
                _ciResp.Add("invoice", _ciInv);
                _ciResp.Add("lines", _ciLines);
                _ciResp.Add("advanceBills", _ciAB);
                if (_dtCIErr.Rows.Count > 0)
                {
                    _ciResp.Add("warnings", McpGetRows(_dtCIErr, null));
                }

                // Human-readable summary
                DataRow _ciRow = _dsCI.Tables[1].Rows[0];
                // statusLabel supplies the verb of the summary and is lowercased there.
                string _ciVerb = u.OverrideBlank(_ciRow["statusLabel"]);
                string _ciNumText = u.OverrideBlank(_ciRow["invoiceNumber"]);
                string _ciNumDisplay = (_ciNumText.Length > 0) ? _ciNumText : "(number assigned on approval)";
                decimal _ciTotal = mcpMoney(_ciRow["invoiceTotal"]);
                decimal _ciAppliedAmt = mcpMoney(_ciRow["advanceBillApplied"]);
                decimal _ciBalance = mcpMoney(_ciRow["balanceDue"]);
                bool _ciPostFailed = false;
                string _ciPostError = "";
                // Every warning row is scanned; if several carry POST_FAILED, the last message
                // wins. A post failure is a warning, so the saved invoice is still returned.
                foreach (DataRow _ciW in _dtCIErr.Rows)
                {
                    if (u.OverrideBlank(_ciW["errorCode"]) == "POST_FAILED")
                    {
                        _ciPostFailed = true;
                        _ciPostError = u.OverrideBlank(_ciW["errorMessage"]);
                    }
                }
                // Example: number "" gives "(number assigned on approval)", so the summary reads
                // "Client invoice (number assigned on approval) created — Not Sent, total $500.00,
                // balance due $500.00." The ", posted" part appears only when posted reads as 1,
                // and the advance-bill part only when a nonzero amount was applied. The money
                // format follows the current culture.
                string _ciSummary = "Client invoice " + _ciNumDisplay + " " + _ciVerb.ToLower()
                    + " — " + u.OverrideBlank(_ciRow["invoiceStatus"])
                    + ((u.OverrideBlank(_ciRow["posted"], 0L, "") == 1L) ? ", posted" : "")
                    + String.Format(", total {0:C}", _ciTotal)
                    + ((_ciAppliedAmt != 0) ? String.Format(", advance bills applied {0:C}", _ciAppliedAmt) : "")
                    + String.Format(", balance due {0:C}.", _ciBalance)
                    + ((_ciPostFailed) ? " " + _ciPostError : "");

                // The field names must match the column names returned in table 1, and the lines
                // and advanceBills keys named in the instruction text must match the keys added to
                // the response above.
                ASObject _ciDisplay = makeDetailDisplay(new object[] {
                    makeSection("Client Invoice",
                        makeField("invoiceNumber", "Invoice #"), makeField("clientName", "Client"), makeField("contactName", "Contact"),
                        makeField("projectNumber", "Project"), makeField("invoiceDate", "Invoice Date", "date"),
                        makeField("dueDate", "Due Date", "date"), makeField("invoiceStatus", "Status"), makeField("approverName", "Approver")),
                    makeSection("Accounting",
                        makeField("glCompanyID", "GL Company"), makeField("arAccountNumber", "AR Account"), makeField("termsDescription", "Terms"),
                        makeField("postingDate", "Posting Date", "date"), makeField("salesTaxID", "Sales Tax"), makeField("salesTax2ID", "Sales Tax 2"),
                        makeField("officeID", "Office"), makeField("classID", "Class"), makeField("currencyID", "Currency")),
                    makeSection("Totals",
                        makeField("subtotal", "Subtotal", "currency"), makeField("salesTaxAmount", "Sales Tax", "currency"),
                        makeField("invoiceTotal", "Invoice Total", "currency"), makeField("advanceBillApplied", "Advance Bills Applied", "currency"),
                        makeField("balanceDue", "Balance Due", "currency")) },
                    "Show the invoice as a confirmation card: header fields, the Accounting section, then Totals. "
                    + "Values the user did not give were filled in from the project / client / company defaults - point those out "
                    + "(e.g. 'GL company, terms and AR account came from the client's defaults') and omit empty fields. "
                    + "If invoiceNumber is null say the number is assigned when the invoice is approved. "
                    + "Render 'lines' as a table below with columns: # (lineOrder) | Subject | Project | Qty | Unit | Total | Tax | lineStatus. "
                    + "Mark lines with lineKind 'transactions' or 'summary' as read-only. "
                    + "If 'advanceBills' is non-empty, render it as a second table: Advance Bill # | Applied | Tax Portion | Remaining on Advance Bill. "
                    + "Format money as $#,##0.00. Show each 'warnings' entry below the card with a ⚠️ prefix. "
                    + "Mention the invoiceStatus and whether it is posted: 'Not Sent' means it still has to be approved. "
                    + "If a warning has code POST_FAILED, say clearly that the invoice was saved but NOT posted, and why. "
                    + "Keep invoiceKey and each invoiceLineKey — use them to update this invoice later.");

                // Logs the verb, key and row counts on success.
                writeToLog($"ToolAddUpdateClientInvoice: Completed — {_ciVerb}, invoiceKey={u.OverrideBlank(_ciRow["invoiceKey"])}, lines={_ciLines.Count}, advanceBills={_ciAB.Count}");
                return ToolSuccessResult(id, _ciResp, _ciSummary, _ciDisplay);
            }
            catch (Exception ex)
            {
                // The log gets the exception type and stack trace; the caller gets only the
                // message.
                writeToLog($"ToolAddUpdateClientInvoice: Exception - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"ToolAddUpdateClientInvoice: StackTrace - {ex.StackTrace}");
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>List advance bills (unpaid-balance client invoices) still available to apply to an invoice</summary>
        private string ToolGetUnappliedAdvanceBills(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetUnappliedAdvanceBills: Method started");

                string unknownError = mcpUnknownArgs(args, _unappliedAdvanceBillArgs);
                if (unknownError != null) return ToolErrorResult(id, unknownError);

                // The key is optional and is sent only when it decodes to a positive number.
                long advanceBillInvoiceKey = mcpKeyArg(args["invoiceKey"]);
                long maxRows = u.OverrideBlank(args["maxRows"], 100L, "");

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", this.companyKey);
                d.AddParameter("@UserKey", this.userKey);
                d.AddParameter("@ClientID", u.DBValue(u.OverrideBlank(args["clientID"])));
                d.AddParameter("@ClientName", u.DBValue(u.OverrideBlank(args["clientName"])));
                if (advanceBillInvoiceKey > 0) d.AddParameter("@InvoiceKey", (int)advanceBillInvoiceKey);
                d.AddParameter("@InvoiceNumber", u.DBValue(u.OverrideBlank(args["invoiceNumber"])));
                d.AddParameter("@GLCompanyID", u.DBValue(u.OverrideBlank(args["glCompanyID"])));
                d.AddParameter("@CurrencyID", u.DBValue(u.OverrideBlank(args["currencyID"])));
                // maxRows is narrowed to int for the procedure.
                d.AddParameter("@MaxRows", (int)maxRows);

                writeToLog("ToolGetUnappliedAdvanceBills: Executing spApiAIGetUnappliedAdvanceBills");
                // result sets: [0] errors / warnings, [1] scalar meta, [2] advance bill rows
                DataSet _dsUAB = d.ExecuteDataset("spApiAIGetUnappliedAdvanceBills");
                // As in the invoice tool, a null or empty dataset means no response.
                if (_dsUAB == null || _dsUAB.Tables.Count == 0)
                {
                    return ToolErrorResult(id, "No response from database.");
                }
                DataTable _dtUABErr = _dsUAB.Tables[0];
                if (AItableErrorsExist(_dtUABErr))
                {
                    string _msgUABErr = getCombinedErrorMessage("Could not load advance bills.");
                    writeToLog("ToolGetUnappliedAdvanceBills: Error - " + _msgUABErr);
                    return ToolErrorResult(id, _msgUABErr);
                }
                errors.Clear();

                // The meta and row tables are optional; a missing meta table or an empty one
                // yields an empty meta object.
                DataTable _dtUABMeta = _dsUAB.Tables.Count > 1 ? _dsUAB.Tables[1] : null;
                DataTable _dtUABRows = _dsUAB.Tables.Count > 2 ? _dsUAB.Tables[2] : null;
                // The count is 0 when the rows table is missing.
                int rows = _dtUABRows?.Rows.Count ?? 0;

                ASObject _uabResp = new ASObject();
                _uabResp.Add("meta", (_dtUABMeta != null && _dtUABMeta.Rows.Count > 0) ? (ASObject)McpGetRowsPlainKeys(_dtUABMeta)[0] : new ASObject());
                _uabResp.Add("advanceBills", McpGetRowsPlainKeys(_dtUABRows));
                if (_dtUABErr.Rows.Count > 0)
                {
                    _uabResp.Add("warnings", McpGetRows(_dtUABErr, null));
                }

                // The column names must match those in table 2, and the instruction text points
                // the model at add_update_client_invoice's advanceBills argument.
                ASObject _uabDisplay = makeListDisplay(null, null, new object[] {
                    makeColumn("advanceBillInvoiceNumber", "Advance Bill #"), makeColumn("invoiceDate", "Date"),
                    makeColumn("clientName", "Client"), makeColumn("projectNumber", "Project"),
                    makeColumn("invoiceTotal", "Total", "currency"), makeColumn("unappliedAmount", "Available", "currency"),
                    makeColumn("appliedToThisInvoice", "On This Invoice", "currency") },
                    new object[0],
                    "List the advance bills oldest first with the amount still available to apply. "
                    + "An advance bill can only be applied to an invoice in the same GL company and currency (glCompanyID / currencyID). "
                    + "Show meta.totalUnapplied as a total line. Amounts include tax. "
                    + "To apply one, call add_update_client_invoice with advanceBills: [{ advanceBillInvoiceNumber, amount }] (omit amount to apply the most allowed).");

                // Example: 1 row gives "1 advance bill available."; 0 rows give "0 advance bills
                // available."
                string _uabSummary = $"{rows} advance bill{((rows == 1) ? "" : "s")} available.";
                writeToLog($"ToolGetUnappliedAdvanceBills: Returning {rows} advance bills");

                return ToolSuccessResult(id, _uabResp, _uabSummary, _uabDisplay);
            }
            catch (Exception ex)
            {
                // Unlike the invoice tool, only the type and message are logged here.
                writeToLog($"ToolGetUnappliedAdvanceBills: Exception - {ex.GetType().Name}: {ex.Message}");
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        #endregion

        /// <summary>
        /// Booleans are returned as they are; anything else is compared as trimmed lowercase text.
        /// Example: " True " gives true, while "yes" and 2 give false.
        /// </summary>
        private bool mcpFlag(object val)
        {
            if (val == null) return false;
            if (val is bool) return (bool)val;
            string s = Convert.ToString(val).Trim().ToLower();
            return s == "1" || s == "true";
        }

        /// <summary>Nullable numeric column value as a decimal (0 when DBNull)</summary>
        private decimal mcpMoney(object val)
        {
            // Null and DBNull both read as 0; a value that is not numeric makes Convert.ToDecimal
            // throw, and the calling tool's catch turns that into an error result.
            if (val == null || val == DBNull.Value) return 0;
            return Convert.ToDecimal(val);
        }

        /// <summary>Optional string argument: the trimmed text, or DBNull when not supplied</summary>
        private object mcpOptStr(ASObject args, string key)
        {
            // Only a missing key becomes DBNull; "  " becomes "" and is sent as a value.
            object val = args[key];
            if (val == null) return DBNull.Value;
            return Convert.ToString(val).Trim();
        }

        /// <summary>
        /// Up-front check that a tool call names no arguments other than the ones the tool takes.
        /// Names starting with "_" are skipped.
        /// </summary>
        /// <param name="args">The tool call's argument object</param>
        /// <param name="known">Valid argument names (after camelCase normalization)</param>
        /// <returns>An error message listing the unsupported argument(s), else null</returns>
        private string mcpUnknownArgs(ASObject args, string[] known)
        {
            // A call with no argument object has nothing to reject.
            if (args == null) return null;
            List<string> _unknown = new List<string>();
            foreach (object _key in args.Keys)
            {
                string _name = Convert.ToString(_key);
                if (_name.StartsWith("_") || Array.IndexOf(known, _name) >= 0) continue; // _meta and the like are not tool arguments
                // A hint is a known name that matches ignoring case, or differs from it only by
                // one trailing "s". Example: "InvoiceKey" suggests "invoiceKey", and "line"
                // suggests "lines".
                string _hint = Array.Find(known, delegate (string x) {
                    return string.Equals(x, _name, StringComparison.OrdinalIgnoreCase)
                        || string.Equals(x, _name + "s", StringComparison.OrdinalIgnoreCase)
                        || string.Equals(x + "s", _name, StringComparison.OrdinalIgnoreCase);
                });
                _unknown.Add((_hint != null) ? "\"" + _name + "\" (did you mean \"" + _hint + "\"?)" : "\"" + _name + "\"");
            }
            if (_unknown.Count == 0) return null;
            // Example: Unknown argument: "line" (did you mean "lines"?). Valid arguments: …
            // Nothing was saved.
            return "Unknown argument" + ((_unknown.Count == 1) ? "" : "s") + ": " + string.Join(", ", _unknown)
                + ". Valid arguments: " + string.Join(", ", known) + ". Nothing was saved.";
        }
        /// Decode an encrypted _key argument to its number. The model may lack
        /// Decrypt and pass the _key it got back verbatim - decoding it here
        /// keeps the call from silently becoming an insert.
        private long mcpKeyArg(object val)
        {
            // Whatever mcpDecodeKey returns is parsed as a long; anything that does not parse
            // gives 0.
            object dec = mcpDecodeKey(val);
            long l;
            return long.TryParse(Convert.ToString(dec), out l) ? l : 0L;
        }

        private object mcpDecodeKey(object val)
        {
            // Values that are not strings, such as numbers from JSON, are passed back unchanged.
            string s = val as string;
            if (s == null) return val;
            s = s.Trim();
            long l;
            // Blank or numeric strings are returned as the original, untrimmed value.
            if (s.Length == 0 || long.TryParse(s, out l)) return val; // already a plain key
            try
            {
                // Decrypted text is kept only if it parses as a long; otherwise, or if Decrypt
                // throws, the original value is returned.
                string dec = Decrypt(s);
                long d;
                return long.TryParse(dec, out d) ? (object)d : val;
            }
            catch (Exception) { return val; } // not an encrypted _key - leave as-is
        }

        /// Normalize a JSON-array argument (a raw array, which the MCP JSON layer
        /// delivers as an ArrayList, or a pre-encoded JSON string) into JSON text
        /// for the *Json procedure params. Keys ending in "Key" are
        /// unwrapped with mcpDecodeKey: AI-supplied lineKey / timeKey / etc.
        /// arrive as encrypted tokens, and leaving one still-encrypted would make
        /// the upsert miss the row and insert a duplicate.
        private string mcpJsonArrayArg(object raw, string argName, out string error)
        {
            // An absent or blank argument gives null with no error, so the procedure receives no
            // value.
            error = null;
            if (raw == null) return null;
            string rawText = raw as string;
            if (rawText != null)
            {
                rawText = rawText.Trim();
                if (rawText.Length == 0) return null;
                // A string must start with "["; a JSON object written as text is rejected, even
                // though an object passed directly is accepted further down.
                if (!rawText.StartsWith("["))
                {
                    error = argName + " must be an array of objects.";
                    return null;
                }
                try
                {
                    // The parsed array is read from the "array" entry of the deserialized object;
                    // if that entry is missing, the argument is treated as absent.
                    ASObject _jsonArrObj = jsonSer.DeserializeObject(rawText);
                    raw = (_jsonArrObj != null && _jsonArrObj.ContainsKey("array")) ? _jsonArrObj["array"] : null;
                }
                catch (Exception)
                {
                    error = argName + " is not valid JSON.";
                    return null;
                }
                if (raw == null) return null;
            }
            ArrayList items = new ArrayList();
            // A single object, not wrapped in an array, is accepted as a one-item array.
            if (raw is ASObject || raw is IDictionary)
                items.Add(raw);
            else if (raw is IEnumerable)
            {
                foreach (object item in (IEnumerable)raw)
                    items.Add(item);
            }
            else
            {
                error = argName + " must be an array of objects.";
                return null;
            }
            List<ASObject> clean = new List<ASObject>();
            // Error positions are one-based. Example: a bad third item gives "lines[3] must be an
            // object."
            for (int i = 0; i < items.Count; i++)
            {
                IDictionary src = items[i] as IDictionary;
                if (src == null)
                {
                    error = string.Format("{0}[{1}] must be an object.", argName, i + 1);
                    return null;
                }
                ASObject ob = new ASObject();
                foreach (object k in src.Keys)
                {
                    // Null values are dropped, so the procedure sees those fields as missing
                    // rather than null.
                    if (src[k] == null) continue;
                    string key = Convert.ToString(k);
                    object val = src[k];
                    // The suffix match ignores case, so both "invoiceLineKey" and "advanceBillKEY"
                    // are decoded.
                    if (key.EndsWith("Key", StringComparison.OrdinalIgnoreCase))
                        val = mcpDecodeKey(val);
                    ob.Add(key, val); // ASObject preserves key case for outbound JSON
                }
                clean.Add(ob);
            }
            // An empty array is returned as null, the same as an omitted argument.
            if (clean.Count == 0) return null;
            return jsonSer.SerializeArray(clean.ToArray());
        }

        /// <summary>
        /// Constructor for MCPHandler class
        /// </summary>
        /// <param name="path">Request path</param>
        public MCPHandler(string path)
        {
            // Stores the request path.
            this.path = path;
        }

        /// <summary>
        /// GET, PUT and DELETE are not served by this handler; each answers with responseInvalid.
        /// </summary>
        public override void getHandler()
        {
            responseInvalid();
        }

        public override void putHandler()
        {
            responseInvalid();
        }

        public override void deleteHandler()
        {
            responseInvalid();
        }
    }
}
