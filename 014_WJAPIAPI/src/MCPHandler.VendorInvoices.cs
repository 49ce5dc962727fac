/*
 * Records one vendor invoice (a voucher) and its cost lines for a single tool call, and returns a
 * structured result with display hints. Arguments come from the call's hashtable and can be merged
 * with a purchase order loaded by number. The PO fills blank header fields and, when the caller
 * sends no lines, supplies the PO's open lines. The header is written through one stored
 * procedure, then each line through another using the voucher key the header call returned. All
 * database calls share the handler's parameter object d and error list errors, so parameters are
 * removed before each call and errors are cleared once a check passes. Line failures are collected
 * without stopping the call, while PO or header failures end it with an error result.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        /// <summary>
        /// Every exit path, including exceptions, returns a string built by ToolSuccessResult or
        /// ToolErrorResult for the same id.
        /// </summary>
        private string ToolAddVendorInvoice(object id, ASObject args)
        {
            // Any exception below, such as a failed cast of args or a database fault, is caught at
            // the end and turned into an "Internal error" result instead of escaping the handler.
            try
            {
                writeToLog("ToolAddVendorInvoice: Method started");
                // Each scalar argument goes through u.OverrideBlank and is later tested by Length,
                // so an empty string means "not supplied" throughout. Fields left empty here may
                // still be filled from the purchase order further down.
                string orderNumber       = u.OverrideBlank(((Hashtable)args)["orderNumber"]);
                string vendorName        = u.OverrideBlank(((Hashtable)args)["vendorName"]);
                string vendorID          = u.OverrideBlank(((Hashtable)args)["vendorID"]);
                string invoiceNumber     = u.OverrideBlank(((Hashtable)args)["invoiceNumber"]);
                string invoiceDateStr    = u.OverrideBlank(((Hashtable)args)["invoiceDate"]);
                string postingDateStr    = u.OverrideBlank(((Hashtable)args)["postingDate"]);
                string dateReceivedStr   = u.OverrideBlank(((Hashtable)args)["dateReceived"]);
                string dueDateStr        = u.OverrideBlank(((Hashtable)args)["dueDate"]);
                string description       = u.OverrideBlank(((Hashtable)args)["description"]);
                string projectNumber     = u.OverrideBlank(((Hashtable)args)["projectNumber"]);
                string glCompanyID       = u.OverrideBlank(((Hashtable)args)["glCompanyID"]);
                string apAccountNumber   = u.OverrideBlank(((Hashtable)args)["apAccountNumber"]);
                string classID           = u.OverrideBlank(((Hashtable)args)["classID"]);
                string officeID          = u.OverrideBlank(((Hashtable)args)["officeID"]);
                string currencyID        = u.OverrideBlank(((Hashtable)args)["currencyID"]);
                string exchangeRateStr   = u.OverrideBlank(((Hashtable)args)["exchangeRate"]);
                writeToLog(string.Format("ToolAddVendorInvoice: orderNumber='{0}', vendorName='{1}', vendorID='{2}', invoiceNumber='{3}'",
                    orderNumber, vendorName, vendorID, invoiceNumber));

                // 1. Collect input lines
                object rawLines = ((Hashtable)args)["lines"];
                // ASObject is itself a Hashtable (args is one and is cast to Hashtable), so it is
                // tested before IEnumerable; otherwise a single line object would be enumerated as
                // key/value entries. Strings are excluded because they enumerate as characters. A
                // single object becomes a one-item list, and an array or list is copied item by
                // item.
                ArrayList inputLines = new ArrayList();
                if (rawLines != null && !(rawLines is string))
                {
                    if (rawLines is ASObject)
                        inputLines.Add(rawLines);
                    else if (rawLines is IEnumerable)
                        foreach (object item in (IEnumerable)rawLines)
                            inputLines.Add(item);
                }
                // Captured before the PO block runs, so lines auto-populated from the purchase
                // order never count as caller-supplied. This flag alone decides whether PO lines
                // are loaded.
                bool explicitLine = (inputLines.Count > 0);

                // 2. Optionally load PO — supplies vendor, project, GL company, classID, officeID, currencyID; auto-populates lines when none given
                long   loadedPOKey = 0;
                // Stays empty when no PO header row was loaded. It later decides whether
                // "purchaseOrderNumber" and the " from PO" wording appear in the response.
                string loadedPON   = "";
                ArrayList poWarnings = new ArrayList();

                // The PO is loaded before the required-field checks, so a caller can send only
                // orderNumber and invoiceNumber and let the PO supply the vendor.
                if (orderNumber.Length > 0)
                {
                    writeToLog(string.Format("ToolAddVendorInvoice: Loading PO '{0}' via spApiAIPurchaseOrderGet", orderNumber));
                    // d keeps parameters between calls; removing them first stops parameters from
                    // an earlier procedure call from being sent to this one.
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey",          companyKey, 0, 0);
                    d.AddParameter("@UserKey",             userKey, 0, 0);
                    d.AddParameter("@PurchaseOrderNumber", orderNumber);

                    // The result is read by position: table 0 holds error and warning rows, table
                    // 1 the PO header row, and table 2 the PO's open lines.
                    DataSet ds = d.ExecuteDataset("spApiAIPurchaseOrderGet");
                    // A null DataSet or one with no tables stops the call before any voucher is
                    // written.
                    if (ds == null || ds.Tables.Count == 0)
                    {
                        writeToLog("ToolAddVendorInvoice: No response from spApiAIPurchaseOrderGet");
                        return ToolErrorResult(id, "No response from database when loading purchase order.");
                    }
                    // When table 0 holds errors, getCombinedErrorMessage builds the text from the
                    // collected errors, with the given string as its lead.
                    if (AItableErrorsExist(ds.Tables[0]))
                    {
                        string poMessage = getCombinedErrorMessage("Purchase order error.");
                        writeToLog("ToolAddVendorInvoice: PO error - " + poMessage);
                        return ToolErrorResult(id, poMessage);
                    }
                    // Cleared once the check passes, so entries from this check do not show up in
                    // the message of a later check.
                    errors.Clear();

                    // Rows left in table 0 after the error check are kept as warnings and later
                    // merged into the response's top-level warnings.
                    if (ds.Tables[0].Rows.Count > 0) poWarnings = McpGetRows(ds.Tables[0], null);

                    // Table 1: PO header
                    if (ds.Tables.Count >= 2 && ds.Tables[1].Rows.Count > 0)
                    {
                        DataRow poRow    = ds.Tables[1].Rows[0];
                        // Only the first header row is used. The key falls back to 0L when the
                        // column is blank.
                        loadedPOKey      = u.OverrideBlank(poRow["purchaseOrderKey"],    0L, "");
                        loadedPON        = u.OverrideBlank(poRow["purchaseOrderNumber"]);
                        string acVendID  = u.OverrideBlank(poRow["vendorID"]);
                        string acVendNm  = u.OverrideBlank(poRow["vendorName"]);

                        // Cross-validate: PO vendor must match caller-specified vendor
                        if (vendorID.Length > 0 || vendorName.Length > 0)
                        {
                            // The ID comparison ignores case, so a caller vendorID of "v100"
                            // matches a PO vendor ID of "V100". The check is skipped when either
                            // side is empty.
                            if (vendorID.Length > 0 && acVendID.Length > 0 &&
                                !string.Equals(vendorID, acVendID, StringComparison.OrdinalIgnoreCase))
                            {
                                errors.Clear();
                                return ToolErrorResult(id,
                                    "Vendor mismatch: purchase order " + orderNumber + " is for vendor '" + acVendNm
                                    + "' (ID: " + acVendID + ") but vendor ID '" + vendorID + "' was specified for the invoice. "
                                    + "Remove the vendorID parameter or use '" + acVendID + "' to match the purchase order.");
                            }
                            // The name is compared only when the caller gave no vendorID. If both
                            // were given, only the ID is checked.
                            if (vendorID.Length == 0 && vendorName.Length > 0 && acVendNm.Length > 0 &&
                                !string.Equals(vendorName, acVendNm, StringComparison.OrdinalIgnoreCase))
                            {
                                errors.Clear();
                                return ToolErrorResult(id,
                                    "Vendor mismatch: purchase order " + orderNumber + " is for vendor '" + acVendNm
                                    + "' but '" + vendorName + "' was specified for the invoice. "
                                    + "Remove the vendorName parameter or use '" + acVendNm + "' to match the purchase order.");
                            }
                        }
                        else
                        {
                            // No vendor specified by caller — PO is the source
                            vendorID   = acVendID;
                            vendorName = acVendNm;
                            writeToLog(string.Format("ToolAddVendorInvoice: PO vendor — vendorID='{0}', vendorName='{1}'",
                                vendorID, vendorName));
                        }

                        // From here the PO only fills fields the caller left empty, so caller
                        // values win. The one exception is the GL company, which must agree with
                        // the PO when both are present.
                        if (description.Length == 0)  description  = u.OverrideBlank(poRow["description"]);
                        if (projectNumber.Length == 0) projectNumber = u.OverrideBlank(poRow["projectNumber"]);

                        // Cross-validate GL company: mismatch returns error rather than silently overriding.
                        string acGLComp = u.OverrideBlank(poRow["glCompanyID"]);
                        // Same rule as the vendor ID check: case is ignored, and an empty value on
                        // either side skips the check.
                        if (glCompanyID.Length > 0 && acGLComp.Length > 0 &&
                            !string.Equals(glCompanyID, acGLComp, StringComparison.OrdinalIgnoreCase))
                        {
                            errors.Clear();
                            return ToolErrorResult(id,
                                "GL company mismatch: purchase order " + orderNumber + " belongs to GL company '" + acGLComp
                                + "' but '" + glCompanyID + "' was specified for the invoice. "
                                + "Remove the glCompanyID parameter or use '" + acGLComp + "' to match the purchase order.");
                        }
                        // Reached only when both values agree or one is empty, so the PO value is
                        // copied only into a blank caller value; the PO value may itself be empty.
                        if (glCompanyID.Length == 0) glCompanyID = acGLComp;

                        if (classID.Length    == 0) classID    = u.OverrideBlank(poRow["classID"]);
                        if (officeID.Length   == 0) officeID   = u.OverrideBlank(poRow["officeID"]);
                        if (currencyID.Length == 0) currencyID = u.OverrideBlank(poRow["currencyID"]);
                        // The PO due date is written as yyyy-MM-dd, so it passes through the same
                        // parseDate check below as a dueDate the caller supplied.
                        if (dueDateStr.Length == 0)
                        {
                            object dd = poRow["dueDate"];
                            if (dd != null && dd != DBNull.Value)
                                dueDateStr = Convert.ToDateTime(dd).ToString("yyyy-MM-dd");
                        }
                        if (exchangeRateStr.Length == 0)
                        {
                            object er = poRow["exchangeRate"];
                            if (er != null && er != DBNull.Value)
                            {
                                // Zero or negative PO rates are ignored and leave the rate unset.
                                // A rate of 1.25 becomes the string "1.25" and is parsed back to a
                                // decimal before the header call.
                                decimal erVal = Convert.ToDecimal(er);
                                if (erVal > 0) exchangeRateStr = erVal.ToString("G");
                            }
                        }
                        writeToLog(string.Format("ToolAddVendorInvoice: PO header loaded — projectNumber='{0}', glCompanyID='{1}'",
                            projectNumber, glCompanyID));
                    }

                    // Table 2: auto-populate from open PO lines when none supplied
                    if (!explicitLine && ds.Tables.Count >= 3)
                    {
                        // Runs only when the caller sent no lines and the procedure returned a
                        // third table. If fewer tables come back, the invoice goes ahead
                        // header-only with no error.
                        DataTable poLines = ds.Tables[2];
                        writeToLog(string.Format("ToolAddVendorInvoice: Auto-populating {0} lines from PO", poLines.Rows.Count));

                        // An empty open-lines table is an error here rather than a header-only
                        // invoice, because the caller relied on the PO for lines.
                        if (poLines.Rows.Count == 0)
                        {
                            errors.Clear();
                            return ToolErrorResult(id,
                                "Purchase order " + orderNumber + " has no open lines available to create vendor invoice lines. "
                                + "All lines may be closed or cancelled. Provide an explicit 'lines' array to add lines to this invoice manually.");
                        }

                        // Each PO line becomes an ASObject with the same keys a caller would send,
                        // so the line loop treats auto-populated and explicit lines alike.
                        // purchaseOrderDetailKey links each voucher line back to its PO line.
                        foreach (DataRow poLine in poLines.Rows)
                        {
                            ASObject lineObj = new ASObject();
                            lineObj.Add("purchaseOrderDetailKey", nullStr(poLine, "purchaseOrderDetailKey"));
                            lineObj.Add("shortDescription",       nullStr(poLine, "shortDescription"));
                            lineObj.Add("totalCost",              nullStr(poLine, "totalCost"));
                            lineObj.Add("quantity",               nullStr(poLine, "quantity"));
                            lineObj.Add("unitCost",               nullStr(poLine, "unitCost"));
                            lineObj.Add("unitDescription",        nullStr(poLine, "unitDescription"));
                            lineObj.Add("unitRate",               nullStr(poLine, "unitRate"));
                            lineObj.Add("markup",                 nullStr(poLine, "markup"));
                            lineObj.Add("billableCost",           nullStr(poLine, "billableCost"));
                            lineObj.Add("projectNumber",          nullStr(poLine, "projectNumber"));
                            lineObj.Add("taskID",                 nullStr(poLine, "taskID"));
                            lineObj.Add("itemID",                 nullStr(poLine, "itemID"));
                            lineObj.Add("classID",                nullStr(poLine, "classID"));
                            lineObj.Add("officeID",               nullStr(poLine, "officeID"));
                            lineObj.Add("departmentName",         nullStr(poLine, "departmentName"));
                            // Flag columns go through tinyIntStr, while every other column here
                            // goes through nullStr.
                            lineObj.Add("billable",               tinyIntStr(poLine, "billable"));
                            lineObj.Add("taxable",                tinyIntStr(poLine, "taxable"));
                            lineObj.Add("taxable2",               tinyIntStr(poLine, "taxable2"));
                            inputLines.Add(lineObj);
                        }
                    }
                }

                // Validate required params
                if (vendorName.Length == 0 && vendorID.Length == 0)
                    return ToolErrorResult(id, "Either vendorName or vendorID is required (or supply orderNumber to load from a purchase order).");
                // Checked after the PO merge, so a vendor taken from the PO satisfies the first
                // rule above. invoiceNumber has no PO fallback.
                if (invoiceNumber.Length == 0)
                    return ToolErrorResult(id, "invoiceNumber is required.");

                // Each string is parsed once. The checks that follow reject a non-empty string
                // that did not parse, while an empty string just leaves the date without a value.
                DateTime? invoiceDate   = parseDate(invoiceDateStr);
                DateTime? postingDate   = parseDate(postingDateStr);
                DateTime? dateReceived  = parseDate(dateReceivedStr);
                DateTime? dueDate       = parseDate(dueDateStr);

                if (invoiceDateStr.Length  > 0 && !invoiceDate.HasValue)
                    return ToolErrorResult(id, "invoiceDate is not a valid date. Use YYYY-MM-DD format.");
                if (postingDateStr.Length  > 0 && !postingDate.HasValue)
                    return ToolErrorResult(id, "postingDate is not a valid date. Use YYYY-MM-DD format.");
                if (dateReceivedStr.Length > 0 && !dateReceived.HasValue)
                    return ToolErrorResult(id, "dateReceived is not a valid date. Use YYYY-MM-DD format.");
                if (dueDateStr.Length      > 0 && !dueDate.HasValue)
                    return ToolErrorResult(id, "dueDate is not a valid date. Use YYYY-MM-DD format.");

                // 3. Create / update voucher header
                d.RemoveParameters(false);
                // Company and user keys come from handler fields and are sent with every procedure
                // call in this method.
                d.AddParameter("@CompanyKey",      companyKey, 0, 0);
                d.AddParameter("@UserKey",         userKey, 0, 0);
                // Optional text fields go through u.DBValue, so that one helper decides how empty
                // strings reach the procedure.
                d.AddParameter("@VendorName",      u.DBValue(vendorName));
                d.AddParameter("@VendorID",        u.DBValue(vendorID));
                d.AddParameter("@InvoiceNumber",   invoiceNumber);
                d.AddParameter("@InvoiceDate",     u.DBDateValue(invoiceDate, false));
                d.AddParameter("@PostingDate",     u.DBDateValue(postingDate, false));
                d.AddParameter("@DateReceived",    u.DBDateValue(dateReceived, false));
                d.AddParameter("@DueDate",         u.DBDateValue(dueDate, false));
                d.AddParameter("@Description",     u.DBValue(description));
                d.AddParameter("@ProjectNumber",   u.DBValue(projectNumber));
                d.AddParameter("@GLCompanyID",     u.DBValue(glCompanyID));
                d.AddParameter("@APAccountNumber", u.DBValue(apAccountNumber));
                d.AddParameter("@ClassID",         u.DBValue(classID));
                d.AddParameter("@OfficeID",        u.DBValue(officeID));
                d.AddParameter("@CurrencyID",      u.DBValue(currencyID));
                if (exchangeRateStr.Length > 0)
                {
                    decimal exRate;
                    // A rate that is not a positive number is dropped without any error, and the
                    // procedure then gets no @ExchangeRate parameter at all.
                    if (decimal.TryParse(exchangeRateStr, out exRate) && exRate > 0)
                        d.AddParameter("@ExchangeRate", exRate);
                }

                writeToLog("ToolAddVendorInvoice: Executing spApiAIVoucherUpdate");
                // The same procedure either creates or updates the voucher. Which one happened
                // comes back in statusLabel; nothing here chooses it.
                DataSet headerDs = d.ExecuteDataset("spApiAIVoucherUpdate");

                // A missing result set counts as a header failure and ends the call, so no lines
                // are tried without a voucher.
                if (headerDs == null || headerDs.Tables.Count == 0)
                {
                    writeToLog("ToolAddVendorInvoice: No response from spApiAIVoucherUpdate");
                    return ToolErrorResult(id, "No response from database.");
                }

                // Kept in a variable because its non-error rows are reused as warnings before the
                // line loop.
                DataTable headerErrorTable = headerDs.Tables[0];
                if (AItableErrorsExist(headerErrorTable))
                {
                    string message = getCombinedErrorMessage("Vendor invoice error.");
                    writeToLog("ToolAddVendorInvoice: Header error - " + message);
                    return ToolErrorResult(id, message);
                }
                // Cleared after a passing check, so the first line's error message starts from an
                // empty list.
                errors.Clear();

                // Table 1 must hold the saved header row. Without it there is no voucherKey to
                // attach lines to, so the call stops here.
                if (headerDs.Tables.Count < 2 || headerDs.Tables[1].Rows.Count == 0)
                {
                    writeToLog("ToolAddVendorInvoice: Header SP returned no success row");
                    return ToolErrorResult(id, "Vendor invoice operation failed — no result returned.");
                }

                DataRow res = headerDs.Tables[1].Rows[0];

                // voucherKey falls back to 0L if the column is blank. It is the key every line
                // call below is attached to.
                long   voucherKey    = u.OverrideBlank(res["voucherKey"],      0L, "");
                string savedInvNo    = u.OverrideBlank(res["invoiceNumber"]);
                string savedVendor   = u.OverrideBlank(res["vendorName"]);
                string statusLabel   = u.OverrideBlank(res["statusLabel"]);
                writeToLog(string.Format("ToolAddVendorInvoice: Header {0} — voucherKey={1}, invoiceNumber='{2}'",
                    statusLabel, voucherKey, savedInvNo));

                // 4. Loop: insert / update lines (may be empty — header-only voucher is valid)
                ArrayList allHeaderWarnings = new ArrayList();
                // PO warnings come first, followed by header warnings, each in the order returned.
                foreach (object w in poWarnings)      allHeaderWarnings.Add(w);
                if (headerErrorTable.Rows.Count > 0)
                    foreach (object w in McpGetRows(headerErrorTable, null)) allHeaderWarnings.Add(w);

                // successLines collects per-line result objects. failedLines collects objects
                // holding a 1-based lineIndex, the description and an error text.
                ArrayList successLines = new ArrayList();
                ArrayList failedLines  = new ArrayList();

                // Each line is handled on its own: any failure adds an entry to failedLines and
                // the loop moves on. One bad line never stops the others or reverses the header.
                for (int i = 0; i < inputLines.Count; i++)
                {
                    // dynamic resolves the indexer at run time, since items may be caller objects
                    // or the ASObjects built from the PO. Auto-populated lines never set
                    // expenseAccountNumber, lastVoucher or lineNumber, so those lookups find no
                    // key.
                    dynamic line            = inputLines[i];
                    string shortDescription = u.OverrideBlank(line["shortDescription"]);
                    string projNum          = u.OverrideBlank(line["projectNumber"]);
                    string taskID           = u.OverrideBlank(line["taskID"]);
                    string itemID           = u.OverrideBlank(line["itemID"]);
                    string expenseAcct      = u.OverrideBlank(line["expenseAccountNumber"]);
                    string lineClassID      = u.OverrideBlank(line["classID"]);
                    string lineOfficeID     = u.OverrideBlank(line["officeID"]);
                    string deptName         = u.OverrideBlank(line["departmentName"]);
                    string unitDesc         = u.OverrideBlank(line["unitDescription"]);
                    string quantStr         = u.OverrideBlank(line["quantity"]);
                    string unitCostStr      = u.OverrideBlank(line["unitCost"]);
                    string totalCostStr     = u.OverrideBlank(line["totalCost"]);
                    string unitRateStr      = u.OverrideBlank(line["unitRate"]);
                    string markupStr        = u.OverrideBlank(line["markup"]);
                    string billableCostStr  = u.OverrideBlank(line["billableCost"]);
                    // parseTinyInt returns a long. The checks below treat any value under zero as
                    // not supplied and leave the parameter out.
                    long   billable         = parseTinyInt(line["billable"]);
                    long   taxable          = parseTinyInt(line["taxable"]);
                    long   taxable2         = parseTinyInt(line["taxable2"]);
                    long   lastVoucher      = parseTinyInt(line["lastVoucher"]);
                    string lineNumStr       = u.OverrideBlank(line["lineNumber"]);
                    string pdKeyStr         = u.OverrideBlank(line["purchaseOrderDetailKey"]);
                    writeToLog(string.Format("ToolAddVendorInvoice: Line {0}/{1} - desc='{2}', totalCost='{3}'",
                        i + 1, inputLines.Count, shortDescription, totalCostStr));

                    // totalCost is the only number checked before the call. A value like "12x"
                    // fails the line before any database call, while an empty value is allowed and
                    // simply not sent.
                    decimal totalCostDec = 0;
                    if (totalCostStr.Length > 0 && !decimal.TryParse(totalCostStr, out totalCostDec))
                    {
                        ASObject lineError = new ASObject();
                        lineError.Add("lineIndex",        i + 1);
                        lineError.Add("shortDescription", shortDescription);
                        lineError.Add("error",            "totalCost must be a numeric value.");
                        failedLines.Add(lineError);
                        continue;
                    }

                    // Parameters are cleared on every pass, so values from the previous line, such
                    // as @LineNumber or @Quantity, are not carried into this one.
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey",            companyKey, 0, 0);
                    d.AddParameter("@UserKey",               userKey, 0, 0);
                    // The key is sent as int, like the other integer keys in this loop.
                    d.AddParameter("@VoucherKey",            (int)voucherKey);
                    d.AddParameter("@ShortDescription",      u.DBValue(shortDescription));
                    d.AddParameter("@ProjectNumber",         u.DBValue(projNum));
                    d.AddParameter("@TaskID",                u.DBValue(taskID));
                    d.AddParameter("@ItemID",                u.DBValue(itemID));
                    d.AddParameter("@ExpenseAccountNumber",  u.DBValue(expenseAcct));
                    d.AddParameter("@ClassID",               u.DBValue(lineClassID));
                    d.AddParameter("@OfficeID",              u.DBValue(lineOfficeID));
                    d.AddParameter("@DepartmentName",        u.DBValue(deptName));
                    d.AddParameter("@UnitDescription",       u.DBValue(unitDesc));
                    if (totalCostStr.Length > 0)
                        d.AddParameter("@TotalCost", totalCostDec);

                    int parsedLineNum;
                    // Only a positive integer line number is sent. "0", "-2" or "abc" are dropped,
                    // and the procedure gets no @LineNumber.
                    if (lineNumStr.Length > 0 && int.TryParse(lineNumStr, out parsedLineNum) && parsedLineNum > 0)
                        d.AddParameter("@LineNumber", parsedLineNum);

                    decimal parsedQuant, parsedUnitCost, parsedUnitRate, parsedMarkup, parsedBillableCost;
                    // Unlike totalCost, these optional numbers are dropped silently when they do
                    // not parse. Quantity "2.5" sends 2.5, while quantity "two" sends nothing and
                    // the line still goes ahead.
                    if (quantStr.Length      > 0 && decimal.TryParse(quantStr,      out parsedQuant))       d.AddParameter("@Quantity",      parsedQuant);
                    if (unitCostStr.Length   > 0 && decimal.TryParse(unitCostStr,   out parsedUnitCost))    d.AddParameter("@UnitCost",      parsedUnitCost);
                    if (unitRateStr.Length   > 0 && decimal.TryParse(unitRateStr,   out parsedUnitRate))    d.AddParameter("@UnitRate",      parsedUnitRate);
                    if (markupStr.Length     > 0 && decimal.TryParse(markupStr,     out parsedMarkup))      d.AddParameter("@Markup",        parsedMarkup);
                    if (billableCostStr.Length > 0 && decimal.TryParse(billableCostStr, out parsedBillableCost)) d.AddParameter("@BillableCost", parsedBillableCost);

                    // Flags and lastVoucher are sent as int only when parseTinyInt returned zero
                    // or more; otherwise the parameter is left out.
                    if (billable   >= 0) d.AddParameter("@Billable",   (int)billable);
                    if (taxable    >= 0) d.AddParameter("@Taxable",    (int)taxable);
                    if (taxable2   >= 0) d.AddParameter("@Taxable2",   (int)taxable2);
                    if (lastVoucher >= 0) d.AddParameter("@LastVoucher", (int)lastVoucher);

                    int parsedPdKey;
                    // Links the voucher line to a PO line only when the key is a positive integer.
                    // PO-derived lines carry the key taken from the PO row.
                    if (pdKeyStr.Length > 0 && int.TryParse(pdKeyStr, out parsedPdKey) && parsedPdKey > 0)
                        d.AddParameter("@PurchaseOrderDetailKey", parsedPdKey);

                    writeToLog(string.Format("ToolAddVendorInvoice: Line {0} - Executing spApiAIVoucherDetailUpdate", i + 1));
                    DataSet lineDs = d.ExecuteDataset("spApiAIVoucherDetailUpdate");

                    // A missing result set fails this line only, and the loop continues with the
                    // next one.
                    if (lineDs == null || lineDs.Tables.Count == 0)
                    {
                        writeToLog(string.Format("ToolAddVendorInvoice: Line {0} - No response from spApiAIVoucherDetailUpdate", i + 1));
                        ASObject ne = new ASObject();
                        ne.Add("lineIndex",        i + 1);
                        ne.Add("shortDescription", shortDescription);
                        ne.Add("error",            "No response from database.");
                        failedLines.Add(ne);
                        // Cleared so any error state from this failed call does not feed into the
                        // next line's combined message.
                        errors.Clear();
                        continue;
                    }

                    DataTable lineErrorTable = lineDs.Tables[0];
                    // Errors the procedure reports become a line error carrying the combined
                    // message, and the loop moves on.
                    if (AItableErrorsExist(lineErrorTable))
                    {
                        string message = getCombinedErrorMessage("Vendor invoice line error.");
                        writeToLog(string.Format("ToolAddVendorInvoice: Line {0} - Error: {1}", i + 1, message));
                        ASObject ne = new ASObject();
                        ne.Add("lineIndex",        i + 1);
                        ne.Add("shortDescription", shortDescription);
                        ne.Add("error",            message);
                        failedLines.Add(ne);
                        continue;
                    }
                    // Reached only after the check passes, so the next line's check starts from an
                    // empty list.
                    errors.Clear();

                    // The saved line row must be in table 1. Without it the line counts as failed
                    // even though no error rows came back.
                    if (lineDs.Tables.Count < 2 || lineDs.Tables[1].Rows.Count == 0)
                    {
                        writeToLog(string.Format("ToolAddVendorInvoice: Line {0} - No success row returned", i + 1));
                        ASObject ne = new ASObject();
                        ne.Add("lineIndex",        i + 1);
                        ne.Add("shortDescription", shortDescription);
                        ne.Add("error",            "Line operation failed — no result returned.");
                        failedLines.Add(ne);
                        continue;
                    }

                    DataRow lr        = lineDs.Tables[1].Rows[0];
                    string lineStatus = u.OverrideBlank(lr["statusLabel"]);

                    ASObject lineResult = new ASObject();
                    // Values are echoed from the saved row rather than the input, so line numbers
                    // and keys assigned by the database reach the caller. The display hint below
                    // shows lineNumber 0 as "(auto)".
                    lineResult.Add("lineNumber",       u.OverrideBlank(lr["lineNumber"]));
                    lineResult.Add("voucherDetailKey", u.OverrideBlank(lr["voucherDetailKey"]));
                    lineResult.Add("shortDescription", u.OverrideBlank(lr["shortDescription"]));
                    lineResult.Add("totalCost",        u.OverrideBlank(lr["totalCost"]));
                    lineResult.Add("quantity",         u.OverrideBlank(lr["quantity"]));
                    lineResult.Add("billable",         u.OverrideBlank(lr["billable"]));
                    lineResult.Add("billableCost",     u.OverrideBlank(lr["billableCost"]));
                    lineResult.Add("statusLabel",      lineStatus);
                    // Non-error rows from this line's table 0 are attached to this line only,
                    // apart from the top-level header warnings.
                    if (lineErrorTable.Rows.Count > 0) lineResult.Add("warnings", McpGetRows(lineErrorTable, null));
                    writeToLog(string.Format("ToolAddVendorInvoice: Line {0} — {1} - lineNumber={2}, detailKey={3}",
                        i + 1, lineStatus, u.OverrideBlank(lr["lineNumber"]), u.OverrideBlank(lr["voucherDetailKey"])));
                    successLines.Add(lineResult);
                }

                // 6. Build response
                ASObject invoiceResult = new ASObject();
                // Header values come from the saved header row, so the response shows what the
                // database stored. The PO number is added only when a PO header row was loaded.
                invoiceResult.Add("voucherKey",       voucherKey);
                invoiceResult.Add("invoiceNumber",    savedInvNo);
                invoiceResult.Add("vendorName",       savedVendor);
                invoiceResult.Add("invoiceDate",      u.OverrideBlank(res["invoiceDate"]));
                invoiceResult.Add("dueDate",          u.OverrideBlank(res["dueDate"]));
                invoiceResult.Add("projectNumber",    u.OverrideBlank(res["projectNumber"]));
                invoiceResult.Add("statusLabel",      statusLabel);
                if (loadedPON.Length > 0) invoiceResult.Add("purchaseOrderNumber", loadedPON);

                // The "lines", "lineErrors" and "warnings" keys appear only when non-empty, so
                // callers must treat each as optional.
                ASObject result = new ASObject();
                result.Add("invoice", invoiceResult);
                if (successLines.Count > 0) result.Add("lines",      successLines);
                if (failedLines.Count  > 0) result.Add("lineErrors", failedLines);
                if (allHeaderWarnings.Count > 0) result.Add("warnings", allHeaderWarnings);

                string poContext = loadedPON.Length > 0 ? " from PO " + loadedPON : "";
                string msg;
                // With no lines the message reports a header-only save with the word
                // "successfully"; otherwise it gives counts. For example, 2 saved lines and 1
                // failed give "2 lines added, 1 line failed.", and 1 saved with none failed gives
                // "1 line added.".
                if (inputLines.Count == 0)
                {
                    // statusLabel is lower-cased into the sentence, so the wording follows
                    // whatever label the header procedure returned.
                    msg = "Vendor invoice " + savedInvNo + " " + statusLabel.ToLower() + " successfully" + poContext + ".";
                }
                else
                {
                    int addedCount = successLines.Count;
                    int failedCount = failedLines.Count;
                    msg = "Vendor invoice " + savedInvNo + " " + statusLabel.ToLower() + poContext + ". "
                        + string.Format("{0} line{1} added", addedCount, addedCount == 1 ? "" : "s")
                        + (failedCount > 0 ? string.Format(", {0} line{1} failed", failedCount, failedCount == 1 ? "" : "s") : "")
                        + ".";
                }

                // ms-detail-display: Vendor Invoice header card + Lines table + (Line Errors inline) + Warnings note
                ASObject msDetailAC = makeDetailDisplay(new object[] {
                    makeSection("Vendor Invoice", new object[] {
                        makeField("invoiceNumber",       "Invoice #",    null),
                        makeField("vendorName",          "Vendor",       null),
                        makeField("purchaseOrderNumber", "PO #",         null),
                        makeField("invoiceDate",         "Invoice Date", null),
                        makeField("dueDate",             "Due Date",     null),
                        makeField("projectNumber",       "Project",      null),
                        makeField("statusLabel",         "Status",       null)
                    })
                }, "Show the invoice header as a confirmation card with the fields above (omit PO # when null). If 'lines' is present, render them as a table below the header with columns: Line # | Description | Qty | Total Cost | Billable Cost | Status. For lines where lineNumber is 0, show '(auto)' in the Line # column — it was assigned automatically. Format currency fields as $#,##0.00. If 'lineErrors' is present, show each failed line below the table with a ⚠\uFE0F prefix and its error message. If 'warnings' is present, display each one at the bottom of the card.");

                writeToLog(string.Format("ToolAddVendorInvoice: Completed — header {0}, {1} lines added, {2} line errors",
                    statusLabel, successLines.Count, failedLines.Count));
                // The display section's field names match the keys in invoiceResult, and its
                // instruction text tells the client how to lay out lines, line errors and
                // warnings. Both go back with the result and the summary message.
                return ToolSuccessResult(id, result, msg, msDetailAC);
            }
            catch (Exception ex)
            {
                // Logs the exception type, message and stack trace, then returns the message in
                // the error result so the caller sees why the call failed.
                writeToLog("ToolAddVendorInvoice: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolAddVendorInvoice: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }
    }
}
