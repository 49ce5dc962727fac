/*
 * Implements two company tools: one saves a company and, optionally, its custom field values and
 * one address; the other looks a company up and attaches the custom field values the caller may
 * view. Both read their arguments as text from args, pass them as @-named parameters to a stored
 * procedure, and first check table 0 of the result with AItableErrorsExist before reading company
 * data. The save runs up to three procedures in a fixed order: company update, then each custom
 * field, then the address. The later steps use the company key returned by the first step. Every
 * path ends in ToolSuccessResult or ToolErrorResult, including caught exceptions, so the caller
 * receives a result string rather than an exception.
 */
using System;
using System.Collections;
using System.Security.Cryptography;
using System.Data;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    public partial class MCPHandler : APIBase
    {
        /// <summary>
        /// Creates a new company or updates an existing one. Optionally saves custom field
        /// values and a single address (when addressName + an address field is supplied).
        /// </summary>
        private string ToolAddUpdateCompany(object id, ASObject args)
        {
            // Any failure below, including exceptions from parsing or from the database calls,
            // becomes a tool error result for the same request id.
            try
            {
                writeToLog("ToolAddUpdateCompany: Method started");

                #region Parse Parameters

                // Optional custom field values — an array of
                // { fieldName: "<caption>", value: "<text>" }, one entry per
                // custom field you want to set / update.
                System.Collections.ArrayList cfValues = null;
                // customFields may be any enumerable value. Its items are copied into a list so
                // they can be counted and walked after the company save, which must come first to
                // supply the key.
                IEnumerable cfEnum = ((Hashtable)args)["customFields"] as IEnumerable;
                // A string also implements IEnumerable, so without this check a value like "abc"
                // would be taken as three char items. A string is ignored and cfValues stays null.
                if (cfEnum != null && !(((Hashtable)args)["customFields"] is string))
                {
                    cfValues = new System.Collections.ArrayList();
                    foreach (object item in cfEnum) cfValues.Add(item);
                }

                // All arguments are read as text here; numeric, boolean and date values are
                // converted further down.
                string companyName         = u.OverrideBlank(((Hashtable)args)["companyName"]);
                string existingCompanyName = u.OverrideBlank(((Hashtable)args)["existingCompanyName"]);
                string companyKeyText      = u.OverrideBlank(((Hashtable)args)["companyKey"]);
                string phone               = u.OverrideBlank(((Hashtable)args)["phone"]);
                string fax                 = u.OverrideBlank(((Hashtable)args)["fax"]);
                string webSite             = u.OverrideBlank(((Hashtable)args)["webSite"]);
                string activeText          = u.OverrideBlank(((Hashtable)args)["active"]);
                string comments            = u.OverrideBlank(((Hashtable)args)["comments"]);
                string twitterID           = u.OverrideBlank(((Hashtable)args)["twitterID"]);
                string currencyID          = u.OverrideBlank(((Hashtable)args)["currencyID"]);
                string dateConvertedText   = u.OverrideBlank(((Hashtable)args)["dateConverted"]);
                string accountManager      = u.OverrideBlank(((Hashtable)args)["accountManager"]);
                string companyOwner        = u.OverrideBlank(((Hashtable)args)["companyOwner"]);
                string salesPerson         = u.OverrideBlank(((Hashtable)args)["salesPerson"]);
                string primaryContact      = u.OverrideBlank(((Hashtable)args)["primaryContact"]);
                string companySource       = u.OverrideBlank(((Hashtable)args)["companySource"]);
                string companyType         = u.OverrideBlank(((Hashtable)args)["companyType"]);

                string address1    = u.OverrideBlank(((Hashtable)args)["address1"]);
                string address2    = u.OverrideBlank(((Hashtable)args)["address2"]);
                string address3    = u.OverrideBlank(((Hashtable)args)["address3"]);
                string city        = u.OverrideBlank(((Hashtable)args)["city"]);
                string state       = u.OverrideBlank(((Hashtable)args)["state"]);
                string postalCode  = u.OverrideBlank(((Hashtable)args)["postalCode"]);
                string country     = u.OverrideBlank(((Hashtable)args)["country"]);
                string addressName = u.OverrideBlank(((Hashtable)args)["addressName"]);
                string mainAddress = u.OverrideBlank(((Hashtable)args)["mainAddress"]);

                writeToLog("ToolAddUpdateCompany: companyName='" + companyName + "', companyKey='" + companyKeyText +
                    "', existingCompanyName='" + existingCompanyName + "'");

                // companyName is the only argument required on every call, whether the company is
                // being created or updated.
                if (companyName.Length == 0)
                {
                    writeToLog("ToolAddUpdateCompany: companyName is required");
                    return ToolErrorResult(id, "companyName is required.");
                }

                // Any one address part, or mainAddress alone, counts as a request to save an
                // address. For example, supplying only city makes this true and then requires
                // addressName.
                bool hasAddressFields = address1.Length > 0 || address2.Length > 0 || address3.Length > 0 ||
                    city.Length > 0 || state.Length > 0 || postalCode.Length > 0 || country.Length > 0 ||
                    mainAddress.Length > 0;
                if (hasAddressFields && addressName.Length == 0)
                {
                    writeToLog("ToolAddUpdateCompany: addressName is required when saving an address");
                    return ToolErrorResult(id, "addressName is required when adding or updating an address.");
                }

                bool? mainAddressFlag = null;
                // Only "1", "0", "true" and "false" (in any letter case) are understood. Any other
                // text, such as "yes", leaves the flag null, so @MainAddress is sent as DBNull
                // while the address is still saved.
                if (mainAddress.Length > 0)
                {
                    if (mainAddress == "1" || mainAddress.ToLower() == "true") mainAddressFlag = true;
                    else if (mainAddress == "0" || mainAddress.ToLower() == "false") mainAddressFlag = false;
                }

                // Unparseable text is dropped rather than rejected. A companyKey of "12x" stays 0,
                // an active of "300" overflows byte so TryParse fails, and a dateConverted the
                // current culture cannot read leaves the date null.
                int companyKeyValue = 0;
                byte? activeValue = null;
                DateTime? dateConvertedValue = null;
                if (companyKeyText.Length > 0 && int.TryParse(companyKeyText, out int parsedCompanyKey)) companyKeyValue = parsedCompanyKey;
                if (activeText.Length > 0 && byte.TryParse(activeText, out byte parsedActive)) activeValue = parsedActive;
                if (dateConvertedText.Length > 0 && DateTime.TryParse(dateConvertedText, out DateTime parsedDateConverted)) dateConvertedValue = parsedDateConverted;

                #endregion

                #region Call spApiAICompanyUpdate

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKeyValue, 0, 0);
                d.AddParameter("@CompanyName", companyName, 0, 0);
                d.AddParameter("@ExistingCompanyName", u.DBValue(existingCompanyName), 0, 0);
                // companyKey here is the class member, not the tool's companyKey argument. The
                // argument travels as companyKeyValue in @CompanyKey above.
                d.AddParameter("@OwnerCompanyKey", companyKey, 0, 0);
                d.AddParameter("@Phone", u.DBValue(phone), 0, 0);
                d.AddParameter("@Fax", u.DBValue(fax), 0, 0);
                d.AddParameter("@WebSite", u.DBValue(webSite), 0, 0);
                // A missing or unparseable active or dateConverted value is sent as DBNull rather
                // than as a default number or date.
                if (activeValue.HasValue) d.AddParameter("@Active", activeValue.Value, 0, 0); else d.AddParameter("@Active", DBNull.Value, 0, 0);
                d.AddParameter("@CMFolderKey", default(ParameterDirection));
                d.AddParameter("@Comments", u.DBValue(comments), 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                if (dateConvertedValue.HasValue) d.AddParameter("@DateConverted", dateConvertedValue.Value, 0, 0); else d.AddParameter("@DateConverted", DBNull.Value, 0, 0);
                d.AddParameter("@TwitterID", u.DBValue(twitterID), 0, 0);
                d.AddParameter("@CurrencyID", u.DBValue(currencyID), 0, 0);
                d.AddParameter("@AccountManagerName", u.DBValue(accountManager), 0, 0);
                d.AddParameter("@ContactOwnerName", u.DBValue(companyOwner), 0, 0);
                d.AddParameter("@SalesPersonName", u.DBValue(salesPerson), 0, 0);
                d.AddParameter("@PrimaryContactName", u.DBValue(primaryContact), 0, 0);
                d.AddParameter("@SourceName", u.DBValue(companySource), 0, 0);
                d.AddParameter("@CompanyTypeName", u.DBValue(companyType), 0, 0);

                writeToLog("ToolAddUpdateCompany: Executing spApiAICompanyUpdate");
                // The checks below expect table 0 to hold error or warning rows and table 1 to
                // hold the saved company row.
                DataSet ds = d.ExecuteDataset("spApiAICompanyUpdate");
                // The null-conditional yields 0 when ds is null, so this log line cannot throw
                // before the null check that follows.
                writeToLog($"ToolAddUpdateCompany: ExecuteDataset returned {ds?.Tables.Count ?? 0} tables");

                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("ToolAddUpdateCompany: No response from database - DAL errors: " + d.ErrorsHTML());
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable errorsTable = ds.Tables[0];
                // Rows in table 0 do not necessarily stop the save. When AItableErrorsExist
                // returns false, any remaining rows are returned further down as warnings.
                if (AItableErrorsExist(errorsTable))
                {
                    string errorMessage = getCombinedErrorMessage("Company update failed.");
                    writeToLog("ToolAddUpdateCompany: Error - " + errorMessage);
                    return ToolErrorResult(id, errorMessage);
                }

                // A response with no errors but without a second table or its row is still a
                // failure, because there is then no company key for the custom field and address
                // steps.
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0)
                {
                    writeToLog("ToolAddUpdateCompany: No result row returned");
                    return ToolErrorResult(id, "Company update failed — no result returned.");
                }

                // Only the first row of table 1 is used, and it is returned whole as the "company"
                // entry of the response.
                ASObject companyResult = (ASObject)McpGetRows(ds.Tables[1], null)[0];
                string companyKeyResultText = u.OverrideBlank(((Hashtable)companyResult)["companyKey"]);
                long new_CompanyKey = 0;
                // An empty key text leaves 0, and a plain number such as "1045" parses directly.
                // Any other text goes through Decrypt, and if that result does not parse either,
                // TryParse leaves new_CompanyKey at 0.
                if (companyKeyResultText.Length > 0 && !long.TryParse(companyKeyResultText, out new_CompanyKey)) {
                    // The key may come back encrypted; decrypt it before parsing.
                    long.TryParse(Decrypt(companyKeyResultText), out new_CompanyKey);
                }
                // isNew is true only when the isNew value read from the result row is 1. Any other
                // value reports the save as an update.
                bool isNew = u.OverrideBlank(((Hashtable)companyResult)["isNew"], 0L, "") == 1;

                ASObject responseData = new ASObject();
                ((Hashtable)responseData).Add("company", companyResult);
                ((Hashtable)responseData).Add("created", isNew ? 1 : 0);

                // This runs only when AItableErrorsExist was false, so any rows here are warnings
                // that accompanied a successful save.
                if (errorsTable.Rows.Count > 0)
                {
                    writeToLog($"ToolAddUpdateCompany: Saved with {errorsTable.Rows.Count} warnings - companyKey={new_CompanyKey}");
                    ((Hashtable)responseData).Add("warnings", McpGetRows(errorsTable, null));
                }
                else
                {
                    writeToLog($"ToolAddUpdateCompany: Saved successfully - companyKey={new_CompanyKey}, isNew={isNew}");
                }

                #endregion

                // Optionally save custom fields via spApiAICompanyCustomFieldSave.
                // A field that is not found or has no field set is skipped with a warning.
                if (cfValues != null && cfValues.Count > 0)
                {
                    // Each custom field gets its own procedure call. A skipped field is collected
                    // here as a warning instead of failing the tool.
                    ArrayList cfWarnings = new ArrayList();
                    int cfSaved = 0;
                    foreach (object cfObj in cfValues)
                    {
                        ASObject cfItem = cfObj as ASObject;
                        // Entries that are not objects, or that have a blank fieldName, are
                        // skipped without adding a warning. A blank value is still sent for a
                        // named field.
                        if (cfItem == null) continue;
                        string fieldName = u.OverrideBlank(((Hashtable)cfItem)["fieldName"]);
                        string fieldValue = u.OverrideBlank(((Hashtable)cfItem)["value"]);
                        if (fieldName.Length == 0) continue;

                        d.RemoveParameters(false);
                        // The key returned by the company update is used, not the companyKey
                        // argument, so a company created by this same call also receives its
                        // fields.
                        d.AddParameter("@CompanyKey", new_CompanyKey, 0, 0);
                        d.AddParameter("@OwnerCompanyKey", companyKey, 0, 0);
                        d.AddParameter("@FieldName", fieldName, 0, 0);
                        d.AddParameter("@FieldValue", u.DBValue(fieldValue), 0, 0);
                        d.AddParameter("@UserKey", userKey, 0, 0);
                        writeToLog($"ToolAddUpdateCompany: Saving custom field '{fieldName}'");
                        // The return value doubles as a status: -3, -1 and -2 are handled below.
                        // Any other value counts as a save and is logged as the custom field key.
                        int cfResult = (int)d.ExecNonQuery("spApiAICompanyCustomFieldSave");
                        // -3 = denied: the user lacks the right a save needs
                        if (cfResult == -3)
                        {
                            writeToLog("ToolAddUpdateCompany: CF save denied — user lacks viewCompanyCustomFields right");
                            return ToolErrorResult(id, "ACCESS_DENIED: You do not have the 'View Company Custom Fields' right required to save custom fields.");
                        }
                        // -1/-2 = skipped, not saved & not fatal
                        if (cfResult == -1)
                        {
                            writeToLog($"ToolAddUpdateCompany: CF save skipped '{fieldName}' — failed to bootstrap a field set");
                            cfWarnings.Add("Could not create a custom field set for companies — '" + fieldName + "' was not saved.");
                            continue;
                        }
                        if (cfResult == -2)
                        {
                            writeToLog($"ToolAddUpdateCompany: CF save skipped '{fieldName}' — field not found");
                            cfWarnings.Add("Custom field '" + fieldName + "' was not found. Use get_lookup_list with list='CompanyCustomFields' to see available field names.");
                            continue;
                        }

                        // Every result other than -1, -2 and -3 reaches this line, including 0, so
                        // all of them are counted as saved.
                        cfSaved++;
                        writeToLog($"ToolAddUpdateCompany: CF '{fieldName}' saved (customFieldKey={cfResult})");
                    }
                    // customFieldsSaved is added whenever at least one entry was supplied, even
                    // when it is 0. cfWarnings is added only if some field was skipped.
                    writeToLog($"ToolAddUpdateCompany: {cfSaved} custom field(s) saved, {cfWarnings.Count} warning(s)");
                    ((Hashtable)responseData).Add("customFieldsSaved", cfSaved);
                    if (cfWarnings.Count > 0) ((Hashtable)responseData).Add("cfWarnings", cfWarnings);
                }

                #region Optionally Save Address

                // The address is saved after the custom fields. addressName was already checked as
                // present when hasAddressFields was computed.
                if (hasAddressFields)
                {
                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", new_CompanyKey, 0, 0);
                    d.AddParameter("@OwnerCompanyKey", companyKey, 0, 0);
                    d.AddParameter("@UserKey", userKey, 0, 0);
                    d.AddParameter("@AddressName", addressName, 0, 0);
                    d.AddParameter("@Address1", u.DBValue(address1), 0, 0);
                    d.AddParameter("@Address2", u.DBValue(address2), 0, 0);
                    d.AddParameter("@Address3", u.DBValue(address3), 0, 0);
                    d.AddParameter("@City", u.DBValue(city), 0, 0);
                    d.AddParameter("@State", u.DBValue(state), 0, 0);
                    d.AddParameter("@PostalCode", u.DBValue(postalCode), 0, 0);
                    d.AddParameter("@Country", u.DBValue(country), 0, 0);
                    // A true flag is sent as 1 and a false flag as 0. An absent or unrecognised
                    // mainAddress is sent as DBNull.
                    if (mainAddressFlag.HasValue) d.AddParameter("@MainAddress", mainAddressFlag.Value ? 1 : 0, 0, 0); else d.AddParameter("@MainAddress", DBNull.Value, 0, 0);

                    writeToLog("ToolAddUpdateCompany: Executing spApiAICompanyAddressSave");
                    DataSet dsAddress = d.ExecuteDataset("spApiAICompanyAddressSave");

                    // From here on, failures leave the company and its custom fields saved, and
                    // the error text says so, so the caller knows only the address step is
                    // missing.
                    if (dsAddress == null || dsAddress.Tables.Count == 0)
                    {
                        writeToLog("ToolAddUpdateCompany: Address save - no response from database - DAL errors: " + d.ErrorsHTML());
                        return ToolErrorResult(id, "Company saved, but the address update failed: no response from database.");
                    }

                    DataTable addressErrorsTable = dsAddress.Tables[0];
                    if (AItableErrorsExist(addressErrorsTable))
                    {
                        string addressError = getCombinedErrorMessage("Address save failed.");
                        writeToLog("ToolAddUpdateCompany: Address save error - " + addressError);
                        return ToolErrorResult(id, "Company saved, but the address update failed: " + addressError);
                    }

                    // A missing address result table is not treated as an error; the response
                    // simply has no "address" entry.
                    if (dsAddress.Tables.Count >= 2 && dsAddress.Tables[1].Rows.Count > 0)
                    {
                        ASObject addressResult = (ASObject)McpGetRows(dsAddress.Tables[1], null)[0];
                        ((Hashtable)responseData).Add("address", addressResult);
                        writeToLog($"ToolAddUpdateCompany: Address saved - addressKey={((Hashtable)addressResult)["addressKey"]}");
                    }
                }

                #endregion

                // The card title follows isNew, so the same card serves both a create and an
                // update.
                ASObject display = makeDetailDisplay(new object[] { makeSection(isNew ? "Company Created" : "Company Updated",
                    makeField("companyKey", "Company Key", null), makeField("companyName", "Name", null)) },
                    "Show as a confirmation card. State whether the company was created or updated. Include the companyKey.");

                // The key shown is new_CompanyKey as parsed above, which is 0 if the returned key
                // could not be read.
                string resultText = isNew
                    ? $"Company '{companyName}' created (key {new_CompanyKey})."
                    : $"Company '{companyName}' updated (key {new_CompanyKey}).";
                return ToolSuccessResult(id, responseData, resultText, display);
            }
            catch (Exception ex)
            {
                // The type name, message and stack trace go to the log, while only the message is
                // returned to the caller.
                writeToLog("ToolAddUpdateCompany: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolAddUpdateCompany: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        #region Company Details

        /// <summary>
        /// Returns company information — contact fields, account team fields,
        /// website — plus the custom fields the user may view.
        /// </summary>
        private string ToolGetCompanyDetails(object id, ASObject args)
        {
            try
            {
                writeToLog("ToolGetCompanyDetails: Method started");

                // Any one of the three identifiers is enough to find a company. Whichever are
                // given are all passed to the procedure together.
                string companyKeyText = u.OverrideBlank(((Hashtable)args)["companyKey"]);
                string companyName    = u.OverrideBlank(((Hashtable)args)["companyName"]);
                string customerId     = u.OverrideBlank(((Hashtable)args)["customerId"]);

                int companyKeyValue = 0;
                // A non-numeric companyKey is treated the same as one that was not given.
                if (companyKeyText.Length > 0 && int.TryParse(companyKeyText, out int parsedCompanyKey)) companyKeyValue = parsedCompanyKey;

                #region Validation

                // For example, companyKey "abc" alone parses to 0 and fails here with the same
                // message as a call with no arguments.
                if (companyKeyValue == 0 && companyName.Length == 0 && customerId.Length == 0)
                {
                    writeToLog("ToolGetCompanyDetails: companyKey, companyName, or customerId is required");
                    return ToolErrorResult(id, "Provide companyKey, companyName, or customerId to identify the company.");
                }

                writeToLog($"ToolGetCompanyDetails: Parameters - companyKey='{companyKeyText}', companyName='{companyName}', customerId='{customerId}'");

                #endregion

                #region Call spApiAICompanyGetDetails

                d.RemoveParameters(false);
                // The class members companyKey and userKey identify the caller, while
                // @TargetCompanyKey names the company sought. A key of 0 or below goes as DBNull,
                // so "-5" passes validation but leaves only the name and customer ID to search by.
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                if (companyKeyValue > 0) d.AddParameter("@TargetCompanyKey", companyKeyValue, 0, 0); else d.AddParameter("@TargetCompanyKey", DBNull.Value, 0, 0);
                d.AddParameter("@CompanyName", u.DBValue(companyName), 0, 0);
                d.AddParameter("@CustomerID", u.DBValue(customerId), 0, 0);

                writeToLog("ToolGetCompanyDetails: Executing spApiAICompanyGetDetails");
                DataSet ds = d.ExecuteDataset("spApiAICompanyGetDetails");
                // The table count is kept because it decides below which table holds the company
                // data.
                int dsCount = ds?.Tables.Count ?? 0;
                if (ds == null || dsCount == 0)
                    return ToolErrorResult(id, "No response from database.");

                DataTable errorsTable = ds.Tables[0];
                if (AItableErrorsExist(errorsTable))
                {
                    string errorMessage = getCombinedErrorMessage("Company lookup failed.");
                    writeToLog("ToolGetCompanyDetails: Error - " + errorMessage);
                    return ToolErrorResult(id, errorMessage);
                }

                // Table 0 counts as an error table only if it has an errorType column. Otherwise
                // table 0 itself is read as the company data.
                bool hasErrorsTable = errorsTable.Columns.Contains("errorType");
                DataTable dataTable = (hasErrorsTable && dsCount > 1) ? ds.Tables[1] : errorsTable;

                // An empty result means no company matched, and it is reported as an error rather
                // than as an empty success.
                if (dataTable == null || dataTable.Rows.Count == 0)
                {
                    writeToLog("ToolGetCompanyDetails: No data found");
                    return ToolErrorResult(id, "No company found matching the supplied companyKey / companyName / customerId.");
                }

                ASObject wrapper = new ASObject();
                // Warnings are returned only when table 0 really was an error table and still has
                // rows after passing AItableErrorsExist.
                if (hasErrorsTable && errorsTable.Rows.Count > 0) ((Hashtable)wrapper).Add("warnings", McpGetRows(errorsTable, null));

                #endregion

                #region Attach Custom Fields

                // Read the custom field key and the resolved company key from the detail row.
                long customFieldKey = dataTable.Columns.Contains("CustomFieldKey") ? u.OverrideBlank(dataTable.Rows[0]["CustomFieldKey"], 0L, "") : 0L;
                // Both keys are read from the first row. A missing column gives 0, which skips the
                // custom fields or leaves the row's own companyKey entry in place.
                long resolvedCompanyKey = dataTable.Columns.Contains("CompanyKey") ? u.OverrideBlank(dataTable.Rows[0]["CompanyKey"], 0L, "") : 0L;

                // Only the first row is returned, even if the lookup by name or customer ID brings
                // back several rows.
                ASObject company = (ASObject)McpGetRows(dataTable, getKeyIgnoreList(dataTable))[0];
                // Hand back the resolved key, so a company found by name or customer ID can be addressed by key.
                if (resolvedCompanyKey > 0) ((Hashtable)company)["companyKey"] = resolvedCompanyKey;

                // The Rights object is built for userKey on first use when r is still null, and is
                // reused by later calls on this instance.
                if (r == null) r = new Rights(userKey, true);
                // Custom fields are attached only when the company has a field set and the user is
                // an admin or holds viewCompanyCustomFields. Otherwise they are left out silently,
                // with no error.
                if (customFieldKey > 0 && (r.Admin || r.hasRight("viewCompanyCustomFields", true)))
                {
                    CFManager cfm = new CFManager();
                    ASObject cfHash = cfm.loadCF(0, customFieldKey, false, (int)userKey, "", false, 0);

                    // If either the field definitions or the values object is missing, no custom
                    // fields are attached.
                    Array fields = ((Hashtable)cfHash)["fields"] as Array;
                    ASObject cfValues = ((Hashtable)cfHash)["values"] as ASObject;
                    ArrayList customFields = new ArrayList();
                    if (fields != null && cfValues != null)
                    {
                        foreach (ASObject field in fields)
                        {
                            // Values are keyed by "f" plus the field's FieldDefKey; for example,
                            // FieldDefKey 42 reads cfValues["f42"]. The caption becomes the
                            // entry's name.
                            string sKey = "f" + u.OverrideBlank(((Hashtable)field)["FieldDefKey"]);
                            string caption = u.OverrideBlank(((Hashtable)field)["Caption"]);
                            string value = u.OverrideBlank(((Hashtable)cfValues)[sKey]);
                            // Fields with a blank value are left out, so only filled-in custom
                            // fields are returned.
                            if (value.Length == 0) continue;
                            ASObject entry = new ASObject();
                            ((Hashtable)entry).Add("name", caption);
                            ((Hashtable)entry).Add("value", value);
                            customFields.Add(entry);
                        }
                    }
                    // The customFields entry is present only when non-empty, which matches the
                    // display instruction below that looks for it.
                    if (customFields.Count > 0) ((Hashtable)company)["customFields"] = customFields;
                }

                #endregion

                ((Hashtable)wrapper).Add("company", company);

                // The card lists only the overview fields named here. Custom fields are shown
                // through the instruction text rather than as declared fields.
                ASObject display = makeDetailDisplay(new object[] {
                    makeSection("Overview",
                        makeField("companyName", "Company", null),
                        makeField("customerID", "Customer ID", null),
                        makeField("companyTypeName", "Type", null),
                        makeField("companyOwner", "Owner", null),
                        makeField("accountManager", "Account Manager", null),
                        makeField("salesPerson", "Sales Person", null),
                        makeField("projectManager", "Project Manager", null),
                        makeField("primaryContact", "Primary Contact", null),
                        makeField("phone", "Phone", null),
                        makeField("webSite", "Website", null),
                        makeField("active", "Active", null))
                }, "Render as a detail card, not a table. Show each section as a level-4 heading followed by a two-column label/value list. Omit fields whose value is blank, zero, or null. If customFields is present and non-empty, show a 'Custom Fields' section with each entry's name and value.");
                writeToLog("ToolGetCompanyDetails: Returning company details");
                return ToolSuccessResult(id, wrapper, "Company details retrieved successfully.", display);
            }
            catch (Exception ex)
            {
                writeToLog("ToolGetCompanyDetails: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetCompanyDetails: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        #endregion
    }
}
