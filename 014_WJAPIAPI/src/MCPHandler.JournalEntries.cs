/*
 * Handles the add-journal-entry tool call. It reads header fields and a lines array from AMF
 * arguments, validates the posting date and each line, and rebuilds every line as a new ASObject
 * that holds only the keys it recognises, with amounts parsed. The cleaned lines are serialised to
 * JSON and passed with the header values to the spApiAIJournalEntryAdd stored procedure. Its
 * result set is read by position: table 0 carries errors or warnings, table 1 the created entry's
 * header row, and an optional table 2 its lines. The method returns either ToolErrorResult or
 * ToolSuccessResult with a display layout, and any exception is logged and turned into an error
 * result.
 */
using com.TheSilentGroup.Fluorine;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        /// <summary>
        /// Returns the tool result as a string and passes id into every result. Each failure path
        /// returns through ToolErrorResult instead of throwing, including validation, database and
        /// exception cases.
        /// </summary>
        private string ToolAddJournalEntry(Object id, ASObject args)
        {
            try
            {
                writeToLog("ToolAddJournalEntry: Method started");

                // Required
                string postingDate    = u.OverrideBlank(args["postingDate"]);

                // Optional header fields
                string journalNumber  = u.OverrideBlank(args["journalNumber"]);
                string description    = u.OverrideBlank(args["description"]);
                string glCompanyID    = u.OverrideBlank(args["glCompanyID"]);     // GLCompanyID
                string classID        = u.OverrideBlank(args["classID"]);
                string currencyID     = u.OverrideBlank(args["currencyID"]);
                string exchangeRate   = u.OverrideBlank(args["exchangeRate"]);
                string glcExchangeRate= u.OverrideBlank(args["glcExchangeRate"]);
                // The three flags are read with 0L passed as the fallback and narrowed to int.
                // They are widened back to Int64 when they are added as procedure parameters.
                int    autoReverse         = (int)u.OverrideBlank(args["autoReverse"], 0L, "");
                int    excludeCashBasis   = (int)u.OverrideBlank(args["excludeCashBasis"], 0L, "");
                int    excludeAccrualBasis= (int)u.OverrideBlank(args["excludeAccrualBasis"], 0L, "");

                writeToLog("ToolAddJournalEntry: journalNumber='" + journalNumber + "', postingDate='" + postingDate + "', glCompanyID='" + glCompanyID + "'");

                // --- Validation ---
                DateTime? postingDt = parseDate(postingDate);
                // A blank postingDate is not rejected here. Only a non-blank value for which
                // parseDate returns null stops the call, so a blank date reaches @PostingDate as
                // postingDt.
                if (postingDate.Length > 0 && postingDt == null) return ToolErrorResult(id, "postingDate is not a valid date. Use YYYY-MM-DD format.");

                // --- Parse the lines array from AMF args ---
                // Fluorine deserializes an AMF array as an IEnumerable containing ASObjects
                object linesRaw = args["lines"];
                System.Collections.ArrayList lineItems = new System.Collections.ArrayList();
                // Strings are excluded because string implements IEnumerable, so "abc" would
                // otherwise become three char items. A single ASObject is taken as one line
                // because, as a Hashtable, enumerating it would yield its key/value entries
                // instead.
                if (linesRaw != null && !(linesRaw is string))
                {
                    if (linesRaw is ASObject)
                        lineItems.Add(linesRaw);
                    else
                    {
                        System.Collections.IEnumerable rawArr = linesRaw as System.Collections.IEnumerable;
                        if (rawArr != null)
                        {
                            foreach (object item in rawArr)
                                lineItems.Add(item);
                        }
                    }
                }

                // The list is empty when lines is missing, a string, not enumerable, or an empty
                // array, and each of those cases ends here.
                if (lineItems.Count == 0) return ToolErrorResult(id, "At least one line is required — each line needs glAccountNumber and either debitAmount or creditAmount.");

                // ASObject inherits from Hashtable so we build the list directly
                List<ASObject> cleanLines = new List<ASObject>();
                for (int i = 0; i < lineItems.Count; i++)
                {
                    object item    = lineItems[i];
                    // lineNum is 1-based for messages, so the element at i = 0 is reported as
                    // lines[1].
                    int    lineNum = i + 1;

                    // Each element is indexed through dynamic. An element that is null or has no
                    // matching indexer fails at run time, and the outer catch turns that into an
                    // "Internal error" result.
                    string acctNum = u.OverrideBlank(((dynamic)item)["glAccountNumber"]);
                    if (acctNum.Length == 0) return ToolErrorResult(id, "lines[" + lineNum + "].glAccountNumber is required.");

                    // Only the keys added below reach the JSON, so any other key on the incoming
                    // line is dropped. Blank optional values are left out rather than sent as
                    // empty strings.
                    ASObject lineOut = new ASObject();
                    lineOut.Add("glAccountNumber", acctNum);

                    string debitStr = u.OverrideBlank(((dynamic)item)["debitAmount"]);
                    if (debitStr.Length > 0)
                    {
                        decimal debitDec;
                        // decimal.TryParse uses the current culture, so the separators it accepts
                        // follow the server's settings. A value such as "12.5x" ends the whole
                        // call with this error, and no line is saved.
                        if (!decimal.TryParse(debitStr, out debitDec)) return ToolErrorResult(id, "lines[" + lineNum + "].debitAmount must be a numeric value.");
                        lineOut.Add("debitAmount", debitDec);
                    }

                    string creditStr = u.OverrideBlank(((dynamic)item)["creditAmount"]);
                    if (creditStr.Length > 0)
                    {
                        decimal creditDec;
                        if (!decimal.TryParse(creditStr, out creditDec)) return ToolErrorResult(id, "lines[" + lineNum + "].creditAmount must be a numeric value.");
                        lineOut.Add("creditAmount", creditDec);
                    }

                    string memoStr = u.OverrideBlank(((dynamic)item)["memo"]);
                    if (memoStr.Length > 0) lineOut.Add("memo", memoStr);

                    string projNum = u.OverrideBlank(((dynamic)item)["projectNumber"]);
                    if (projNum.Length > 0) lineOut.Add("projectNumber", projNum);

                    string classIDStr = u.OverrideBlank(((dynamic)item)["classID"]);
                    if (classIDStr.Length > 0) lineOut.Add("classID", classIDStr);

                    string officeIDStr = u.OverrideBlank(((dynamic)item)["officeID"]);
                    if (officeIDStr.Length > 0) lineOut.Add("officeID", officeIDStr);

                    string deptName = u.OverrideBlank(((dynamic)item)["departmentName"]);
                    if (deptName.Length > 0) lineOut.Add("departmentName", deptName);

                    string targetGLC = u.OverrideBlank(((dynamic)item)["targetGLCompanyID"]);
                    if (targetGLC.Length > 0) lineOut.Add("targetGLCompanyID", targetGLC);

                    // Unlike the debit and credit amounts, a line exchange rate that fails to
                    // parse is left off the line without an error. The glcExchangeRate below is
                    // handled the same way.
                    string lineExRateStr = u.OverrideBlank(((dynamic)item)["exchangeRate"]);
                    if (lineExRateStr.Length > 0)
                    {
                        decimal lineExRate;
                        if (decimal.TryParse(lineExRateStr, out lineExRate)) lineOut.Add("exchangeRate", lineExRate);
                    }

                    string lineGlcExRateStr = u.OverrideBlank(((dynamic)item)["glcExchangeRate"]);
                    if (lineGlcExRateStr.Length > 0)
                    {
                        decimal lineGlcExRate;
                        if (decimal.TryParse(lineGlcExRateStr, out lineGlcExRate)) lineOut.Add("glcExchangeRate", lineGlcExRate);
                    }

                    cleanLines.Add(lineOut);
                }

                // The cleaned lines go to the procedure as one JSON text in @LinesJson. For
                // example, a line with account "4000" and debit "100" becomes an object with
                // glAccountNumber "4000" and debitAmount 100.
                string linesJson = jsonSer.SerializeArray(cleanLines.ToArray());

                // --- Stored procedure call ---
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey",           companyKey, (short)0, (short)0);
                d.AddParameter("@UserKey",              userKey, (short)0, (short)0);
                d.AddParameter("@PostingDate",          u.DBDateValue(postingDt, false), (short)0, (short)0);
                d.AddParameter("@JournalNumber",        u.DBValue(journalNumber), (short)0, (short)0);
                d.AddParameter("@Description",          u.DBValue(description), (short)0, (short)0);
                d.AddParameter("@AutoReverse",          (Int64)autoReverse, (short)0, (short)0);
                d.AddParameter("@GLCompanyID",          u.DBValue(glCompanyID), (short)0, (short)0);
                d.AddParameter("@ExcludeCashBasis",     (Int64)excludeCashBasis, (short)0, (short)0);
                d.AddParameter("@ExcludeAccrualBasis",  (Int64)excludeAccrualBasis, (short)0, (short)0);
                d.AddParameter("@ClassID",              u.DBValue(classID), (short)0, (short)0);
                d.AddParameter("@CurrencyID",           u.DBValue(currencyID), (short)0, (short)0);
                // The two header exchange rates are added only when they parse as decimals.
                // Otherwise @ExchangeRate and @GLCExchangeRate are absent from the call, while
                // every other parameter is always added.
                if (exchangeRate.Length > 0 && decimal.TryParse(exchangeRate, out decimal exRate)) d.AddParameter("@ExchangeRate", exRate, (short)0, (short)0);
                if (glcExchangeRate.Length > 0 && decimal.TryParse(glcExchangeRate, out decimal glcExRate)) d.AddParameter("@GLCExchangeRate", glcExRate, (short)0, (short)0);
                d.AddParameter("@LinesJson",            linesJson, (short)0, (short)0);

                writeToLog("ToolAddJournalEntry: Executing spApiAIJournalEntryAdd");
                DataSet dsAPI = d.ExecuteDataset("spApiAIJournalEntryAdd");

                // A null or table-less result means the procedure returned nothing readable, so no
                // later table index is attempted.
                if (dsAPI == null || dsAPI.Tables.Count == 0)
                {
                    writeToLog("ToolAddJournalEntry: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable dtAPI = dsAPI.Tables[0];
                // When AItableErrorsExist reports errors in table 0, getCombinedErrorMessage
                // builds the returned text, with "Journal entry error." passed in.
                if (AItableErrorsExist(dtAPI))
                {
                    string errMsg = getCombinedErrorMessage("Journal entry error.");
                    writeToLog("ToolAddJournalEntry: Error - " + errMsg);
                    return ToolErrorResult(id, errMsg);
                }

                // The shared errors collection is emptied once table 0 has passed the check.
                errors.Clear();

                // --- Extract success row from Table[1] ---
                if (dsAPI.Tables.Count < 2 || dsAPI.Tables[1].Rows.Count == 0)
                {
                    writeToLog("ToolAddJournalEntry: No success row returned");
                    return ToolErrorResult(id, "Journal entry operation failed — no result returned.");
                }

                // Only the first row of table 1 is read. Its journalEntryKey and lineCount are
                // read with 0L as the fallback argument.
                DataRow drSuccess   = dsAPI.Tables[1].Rows[0];
                long    newJournalKey = u.OverrideBlank(drSuccess["journalEntryKey"], 0L, "");
                string  createdJNum   = u.OverrideBlank(drSuccess["journalNumber"]);
                string  statusLabel   = u.OverrideBlank(drSuccess["statusLabel"]);
                int     lineCount     = (int)u.OverrideBlank(drSuccess["lineCount"], 0L, "");

                // Table 2 is optional. When it is missing or empty, the result simply has no lines
                // key.
                DataTable dtLines = dsAPI.Tables.Count > 2 ? dsAPI.Tables[2] : null;

                // --- Build result ---
                ASObject jeOut = new ASObject();
                jeOut.Add("journalEntryKey", newJournalKey);
                jeOut.Add("journalNumber",   createdJNum);
                jeOut.Add("postingDate",     u.OverrideBlank(drSuccess["postingDate"]));
                jeOut.Add("description",     u.OverrideBlank(drSuccess["description"]));
                jeOut.Add("statusLabel",     statusLabel);
                jeOut.Add("lineCount",       lineCount);

                ASObject resultOut = new ASObject();
                resultOut.Add("journalEntry", jeOut);
                if (dtLines != null && dtLines.Rows.Count > 0)
                    resultOut.Add("lines", McpGetRows(dtLines, null));
                // Rows left in table 0 after the error check are returned to the caller as
                // warnings.
                if (dtAPI.Rows.Count > 0)
                    resultOut.Add("warnings", McpGetRows(dtAPI, null));

                // Each field key matches one added to jeOut, and postingDate is tagged with the
                // date format. The final string is the rendering instruction sent along with the
                // result.
                ASObject jeDisplay = makeDetailDisplay(
                    new object[] {
                        makeSection("Journal Entry Added", new object[] {
                            makeField("journalNumber", "Journal #", null),
                            makeField("postingDate",   "Posting Date", "date"),
                            makeField("description",   "Description", null),
                            makeField("statusLabel",   "Status", null),
                            makeField("lineCount",     "Lines", null)
                        })
                    },
                    "Show the header as a confirmation card. If 'lines' is present, render them as a table below with columns: GL Account | Debit | Credit. Format currency fields as $#,##0.00. If statusLabel is 'Not Submitted', note that JE approval is enabled and this entry still needs to be submitted for approval. If 'warnings' is present, display each one below the card with a ⚠️ prefix.");
                writeToLog("ToolAddJournalEntry: Journal entry " + createdJNum + " created — journalEntryKey=" + newJournalKey + ", " + lineCount + " lines");
                return ToolSuccessResult(id, resultOut,
                    "Journal entry " + createdJNum + " created successfully with " + lineCount + " line(s).", jeDisplay);
            }
            catch (Exception ex)
            {
                // Both the exception type and the stack trace are logged, but only ex.Message goes
                // back in the error result.
                writeToLog("ToolAddJournalEntry: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolAddJournalEntry: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }
    }
}
