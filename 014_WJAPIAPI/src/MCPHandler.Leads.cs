/*
 * Implements five MCP tool handlers: converting a company to a billable client or to a vendor,
 * adding a lead, listing time entries and reporting utilization. Each handler reads its arguments
 * from the ASObject as a Hashtable and refuses the call if a required value is missing. It then
 * puts named parameters on d, runs one stored procedure with ExecuteDataset and checks the
 * returned tables in a fixed order: no dataset, then errors in the first table, then missing data.
 * All five send the class fields companyKey and userKey, and all call RemoveParameters(false) on
 * the shared d before adding their own parameters. Every outcome, caught exceptions included,
 * comes back as the string built by ToolSuccessResult or ToolErrorResult, carrying the caller's
 * id.
 */
using com.TheSilentGroup.Fluorine;
using System;
using System.Collections;
using System.Data;

namespace WJAPI.API {
    /// <summary>
    /// MCP (Model Context Protocol) handler.
    /// </summary>
    public partial class MCPHandler : APIBase {

        #region Client/Vendor Conversion Tools

        /// <summary>Converts an existing Company to a Billable Client (spApiAICompanyConvertToClient).</summary>
        private string ToolConvertCompanyToClient(object id, ASObject args) {
            // The whole body sits in a try, so an exception from the casts, the parameter calls or
            // the query becomes an error result with the exception message instead of leaving the
            // method.
            try {
                writeToLog("ToolConvertCompanyToClient: Method started");

                // A missing key gives null from the Hashtable indexer; the checks below use only
                // the Length of the resulting string to decide whether a value was supplied.
                string companyName = u.OverrideBlank(((Hashtable)args)["companyName"]);
                string companyKeyRaw = u.OverrideBlank(((Hashtable)args)["companyKey"]);
                string clientId = u.OverrideBlank(((Hashtable)args)["clientId"]);
                string glCompany = u.OverrideBlank(((Hashtable)args)["glCompany"]);

                // A company can be named, keyed, or both, and the call is refused only when both
                // are empty; when both are given, both are sent as parameters.
                if (companyName.Length == 0 && companyKeyRaw.Length == 0) {
                    writeToLog("ToolConvertCompanyToClient: companyName or companyKey is required");
                    return ToolErrorResult(id, "companyName or companyKey is required.");
                }
                // clientId is required, unlike glCompany, which is passed on even when empty.
                if (clientId.Length == 0) {
                    writeToLog("ToolConvertCompanyToClient: clientId is required");
                    return ToolErrorResult(id, "clientId is required to convert a company to a Billable Client.");
                }

                // companyKeyArg stays 0 unless the text parses as an int. For example, "1234"
                // gives 1234, while "12ab" or "99999999999" (beyond int range) give 0; with an
                // empty companyName the procedure then receives 0 and no name.
                int companyKeyArg = 0;
                int parsedKey;
                if (companyKeyRaw.Length > 0 && int.TryParse(companyKeyRaw, out parsedKey))
                    companyKeyArg = parsedKey;

                // Called before any AddParameter so this call's parameters are not mixed with ones
                // left on the shared d by an earlier handler.
                d.RemoveParameters(false);
                // @CompanyKey is the company being converted, while the class field companyKey
                // goes in as @OwnerCompanyKey; naming a local companyKey would shadow that field
                // and send the wrong value as the owner.
                d.AddParameter("@CompanyKey", (long)companyKeyArg, 0, 0);
                d.AddParameter("@CompanyName", u.DBValue(companyName), 0, 0);
                d.AddParameter("@OwnerCompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                // clientId is added without u.DBValue; the check above has already ensured it is
                // non-empty.
                d.AddParameter("@ClientID", clientId, 0, 0);
                d.AddParameter("@GLCompanyName", u.DBValue(glCompany), 0, 0);

                writeToLog("ToolConvertCompanyToClient: Executing spApiAICompanyConvertToClient");
                DataSet ds = d.ExecuteDataset("spApiAICompanyConvertToClient");
                // A null dataset, or one with no tables, is reported as no response; the
                // ErrorsHTML() text from d goes only to the log, not to the caller.
                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolConvertCompanyToClient: No response from database - DAL errors: " + d.ErrorsHTML());
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable resultTable = ds.Tables[0];
                // The first table is checked for errors before anything else is read;
                // getCombinedErrorMessage is handed only a leading text, not the table.
                if (AItableErrorsExist(resultTable)) {
                    string failMessage = getCombinedErrorMessage("Convert to Client failed.");
                    writeToLog("ToolConvertCompanyToClient: Error - " + failMessage);
                    return ToolErrorResult(id, failMessage);
                }

                // The converted company is expected in a second table; a dataset with only the
                // first table, or with an empty second table, counts as failure even though no
                // error was reported.
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0) {
                    writeToLog("ToolConvertCompanyToClient: No result row returned");
                    return ToolErrorResult(id, "Convert to Client failed — no result returned.");
                }

                // Only the first row of the second table is used and any further rows are ignored;
                // the cast to ASObject throws into the catch below if McpGetRows returns something
                // else.
                ASObject company = (ASObject)McpGetRows(ds.Tables[1])[0];

                // The result holds just the returned row, under the key "company".
                ASObject convResult = new ASObject();
                convResult.Add("company", company);
                // The display hint is one section with two fields plus a rendering instruction; it
                // is built from constant strings and reads nothing from the row.
                ASObject convDisplay = makeDetailDisplay(new object[] {
                    makeSection("Converted to Billable Client", new object[] {
                        makeField("companyName",   "Name"),
                        makeField("clientId",      "Client ID")
                    })
                }, "Show as a confirmation card confirming the company is now a Billable Client with the given Client ID.");

                writeToLog("ToolConvertCompanyToClient: Converted successfully");
                // The success message echoes the clientId argument, not a value read back from the
                // returned row.
                return ToolSuccessResult(id, convResult, "Company converted to Billable Client (Client ID " + clientId + ").", convDisplay);
            }
            catch (Exception ex) {
                // Type name and message are logged on one line and the stack trace on another; the
                // caller sees only the message, prefixed with "Internal error: ".
                writeToLog("ToolConvertCompanyToClient: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolConvertCompanyToClient: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>Converts an existing Company to a Vendor (spApiAICompanyConvertToVendor).</summary>
        private string ToolConvertCompanyToVendor(object id, ASObject args) {
            // Follows the client conversion above step for step; only the required vendorId, the
            // @VendorID parameter, the procedure name and the texts differ, so keeping the two in
            // step means editing both.
            try {
                writeToLog("ToolConvertCompanyToVendor: Method started");

                string companyName = u.OverrideBlank(((Hashtable)args)["companyName"]);
                string companyKeyRaw = u.OverrideBlank(((Hashtable)args)["companyKey"]);
                string vendorId = u.OverrideBlank(((Hashtable)args)["vendorId"]);
                string glCompany = u.OverrideBlank(((Hashtable)args)["glCompany"]);

                if (companyName.Length == 0 && companyKeyRaw.Length == 0) {
                    writeToLog("ToolConvertCompanyToVendor: companyName or companyKey is required");
                    return ToolErrorResult(id, "companyName or companyKey is required.");
                }
                // vendorId is the one required identifier besides the company; glCompany may be
                // empty.
                if (vendorId.Length == 0) {
                    writeToLog("ToolConvertCompanyToVendor: vendorId is required");
                    return ToolErrorResult(id, "vendorId is required to convert a company to a Vendor.");
                }

                // Same key handling as the client conversion: "77" becomes 77, while blank,
                // non-numeric or out-of-int-range text becomes 0.
                int companyKeyArg = 0;
                int parsedKey;
                if (companyKeyRaw.Length > 0 && int.TryParse(companyKeyRaw, out parsedKey))
                    companyKeyArg = parsedKey;

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", (long)companyKeyArg, 0, 0);
                d.AddParameter("@CompanyName", u.DBValue(companyName), 0, 0);
                // The class field companyKey is the owner here; the company being converted
                // travels as @CompanyKey and @CompanyName.
                d.AddParameter("@OwnerCompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                d.AddParameter("@VendorID", vendorId, 0, 0);
                d.AddParameter("@GLCompanyName", u.DBValue(glCompany), 0, 0);

                writeToLog("ToolConvertCompanyToVendor: Executing spApiAICompanyConvertToVendor");
                DataSet ds = d.ExecuteDataset("spApiAICompanyConvertToVendor");
                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolConvertCompanyToVendor: No response from database - DAL errors: " + d.ErrorsHTML());
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable resultTable = ds.Tables[0];
                if (AItableErrorsExist(resultTable)) {
                    string failMessage = getCombinedErrorMessage("Convert to Vendor failed.");
                    writeToLog("ToolConvertCompanyToVendor: Error - " + failMessage);
                    return ToolErrorResult(id, failMessage);
                }

                // As with the client conversion, a missing or empty second table is a failure even
                // without reported errors.
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0) {
                    writeToLog("ToolConvertCompanyToVendor: No result row returned");
                    return ToolErrorResult(id, "Convert to Vendor failed — no result returned.");
                }

                // Only the first returned row is kept.
                ASObject company = (ASObject)McpGetRows(ds.Tables[1])[0];

                ASObject convResult = new ASObject();
                convResult.Add("company", company);
                ASObject convDisplay = makeDetailDisplay(new object[] {
                    makeSection("Converted to Vendor", new object[] {
                        makeField("companyName", "Name"),
                        makeField("vendorId", "Vendor ID")
                    })
                }, "Show as a confirmation card confirming the company is now a Vendor with the given Vendor ID.");

                writeToLog("ToolConvertCompanyToVendor: Converted successfully");
                // The message echoes the vendorId argument rather than a value from the returned
                // row.
                return ToolSuccessResult(id, convResult, "Company converted to Vendor (Vendor ID " + vendorId + ").", convDisplay);
            }
            catch (Exception ex) {
                // Same exception path as the other handlers: logged in full, returned with only
                // the message.
                writeToLog("ToolConvertCompanyToVendor: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolConvertCompanyToVendor: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        #endregion

        #region Lead Tools

        /// <summary>Adds a new Lead via spApiAIAddLead.</summary>
        private string ToolAddLead(object id, ASObject args) {
            // No argument is checked for presence here, so even an empty args runs the procedure,
            // and a refusal can only come back through the first result table or an exception.
            try {
                writeToLog("ToolAddLead: Method started");

                // Contact (person) fields
                string firstName = u.OverrideBlank(((Hashtable)args)["firstName"]);
                string middleName = u.OverrideBlank(((Hashtable)args)["middleName"]);
                string lastName = u.OverrideBlank(((Hashtable)args)["lastName"]);
                string salutation = u.OverrideBlank(((Hashtable)args)["salutation"]);
                string phone1 = u.OverrideBlank(((Hashtable)args)["phone1"]);
                string phone2 = u.OverrideBlank(((Hashtable)args)["phone2"]);
                string cell = u.OverrideBlank(((Hashtable)args)["cell"]);
                string fax = u.OverrideBlank(((Hashtable)args)["fax"]);
                string pager = u.OverrideBlank(((Hashtable)args)["pager"]);
                string title = u.OverrideBlank(((Hashtable)args)["title"]);
                string email = u.OverrideBlank(((Hashtable)args)["email"]);

                // Company fields
                string companyName = u.OverrideBlank(((Hashtable)args)["companyName"]);
                string companyPhone = u.OverrideBlank(((Hashtable)args)["companyPhone"]);
                string companyFax = u.OverrideBlank(((Hashtable)args)["companyFax"]);
                string companyWebsite = u.OverrideBlank(((Hashtable)args)["companyWebsite"]);
                string companyType = u.OverrideBlank(((Hashtable)args)["companyType"]);

                // Opportunity fields
                string oppSubject = u.OverrideBlank(((Hashtable)args)["oppSubject"]);
                string oppAmount = u.OverrideBlank(((Hashtable)args)["oppAmount"]);
                string oppProjectType = u.OverrideBlank(((Hashtable)args)["oppProjectType"]);
                string oppDescription = u.OverrideBlank(((Hashtable)args)["oppDescription"]);

                // Contact method and do-not flags
                string contactMethod = u.OverrideBlank(((Hashtable)args)["contactMethod"]);
                string doNotCall = u.OverrideBlank(((Hashtable)args)["doNotCall"]);
                string doNotEmail = u.OverrideBlank(((Hashtable)args)["doNotEmail"]);
                string doNotMail = u.OverrideBlank(((Hashtable)args)["doNotMail"]);
                string doNotFax = u.OverrideBlank(((Hashtable)args)["doNotFax"]);
                string active = u.OverrideBlank(((Hashtable)args)["active"]);
                string department = u.OverrideBlank(((Hashtable)args)["department"]);
                string userRole = u.OverrideBlank(((Hashtable)args)["userRole"]);

                // Personal fields
                string assistant = u.OverrideBlank(((Hashtable)args)["assistant"]);
                string assistantPhone = u.OverrideBlank(((Hashtable)args)["assistantPhone"]);
                string assistantEmail = u.OverrideBlank(((Hashtable)args)["assistantEmail"]);
                string birthday = u.OverrideBlank(((Hashtable)args)["birthday"]);
                string spouseName = u.OverrideBlank(((Hashtable)args)["spouseName"]);
                string children = u.OverrideBlank(((Hashtable)args)["children"]);
                string anniversary = u.OverrideBlank(((Hashtable)args)["anniversary"]);
                string hobbies = u.OverrideBlank(((Hashtable)args)["hobbies"]);
                string comments = u.OverrideBlank(((Hashtable)args)["comments"]);
                string marketingMessage = u.OverrideBlank(((Hashtable)args)["marketingMessage"]);

                // Address fields
                string address1 = u.OverrideBlank(((Hashtable)args)["address1"]);
                string address2 = u.OverrideBlank(((Hashtable)args)["address2"]);
                string address3 = u.OverrideBlank(((Hashtable)args)["address3"]);
                string city = u.OverrideBlank(((Hashtable)args)["city"]);
                string state = u.OverrideBlank(((Hashtable)args)["state"]);
                string postalCode = u.OverrideBlank(((Hashtable)args)["postalCode"]);
                string country = u.OverrideBlank(((Hashtable)args)["country"]);

                // Only five identifying fields are written to the log; the other arguments are not
                // logged.
                writeToLog("ToolAddLead: Parameters - firstName='" + firstName
                    + "', lastName='" + lastName
                    + "', email='" + email
                    + "', companyName='" + companyName
                    + "', oppSubject='" + oppSubject + "'");

                // Convert typed values
                Nullable<decimal> oppAmountValue = null;
                // The nullable values stay null unless parsing succeeds, while the four do-not
                // flags default to 0 and active defaults to 1; a lead sent without those arguments
                // goes in with active 1 and all do-not flags at 0.
                Nullable<byte> contactMethodValue = null;
                byte doNotCallValue = 0;
                byte doNotEmailValue = 0;
                byte doNotMailValue = 0;
                byte doNotFaxValue = 0;
                byte activeValue = 1;
                Nullable<System.DateTime> birthdayValue = null;
                Nullable<System.DateTime> anniversaryValue = null;

                decimal oppParsed;
                // decimal.TryParse reads the text by the current culture's separators; text it
                // rejects, such as "$500", leaves oppAmountValue null and @OppAmount is then not
                // added at all.
                if (oppAmount.Length > 0 && decimal.TryParse(oppAmount, out oppParsed))
                    oppAmountValue = oppParsed;

                byte contactMethodParsed;
                // byte.TryParse accepts only 0 to 255, so "300", "-1" or "email" leave
                // contactMethodValue null, which later drops @ContactMethod from the call.
                if (contactMethod.Length > 0 && byte.TryParse(contactMethod, out contactMethodParsed))
                    contactMethodValue = contactMethodParsed;

                byte doNotCallParsed;
                // Flags are read as numbers, not booleans: "1" gives 1, while "true" or "yes" fail
                // byte.TryParse and keep the default 0; any value up to 255 passes through
                // unchanged, so "2" is sent as 2.
                if (doNotCall.Length > 0 && byte.TryParse(doNotCall, out doNotCallParsed))
                    doNotCallValue = doNotCallParsed;

                byte doNotEmailParsed;
                if (doNotEmail.Length > 0 && byte.TryParse(doNotEmail, out doNotEmailParsed))
                    doNotEmailValue = doNotEmailParsed;

                byte doNotMailParsed;
                if (doNotMail.Length > 0 && byte.TryParse(doNotMail, out doNotMailParsed))
                    doNotMailValue = doNotMailParsed;

                byte doNotFaxParsed;
                if (doNotFax.Length > 0 && byte.TryParse(doNotFax, out doNotFaxParsed))
                    doNotFaxValue = doNotFaxParsed;

                byte activeParsed;
                // Same parsing with a default of 1: blank text or "false" sends 1, and only
                // numeric text such as "0" changes it.
                if (active.Length > 0 && byte.TryParse(active, out activeParsed))
                    activeValue = activeParsed;

                System.DateTime birthdayParsed;
                // DateTime.TryParse reads the text by the current culture, so the day and month
                // order in an ambiguous date follows the server's settings; text it rejects leaves
                // birthdayValue null and @Birthday is omitted.
                if (birthday.Length > 0 && System.DateTime.TryParse(birthday, out birthdayParsed))
                    birthdayValue = birthdayParsed;

                System.DateTime anniversaryParsed;
                // Same rule for the anniversary: unparseable text drops @Anniversary from the
                // call.
                if (anniversary.Length > 0 && System.DateTime.TryParse(anniversary, out anniversaryParsed))
                    anniversaryValue = anniversaryParsed;

                // The four typed optional values (@OppAmount, @ContactMethod, @Birthday,
                // @Anniversary) are added only when parsed, so for them the procedure gets no
                // parameter rather than a null; the string fields always go through u.DBValue.
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                d.AddParameter("@FirstName", u.DBValue(firstName), 0, 0);
                d.AddParameter("@MiddleName", u.DBValue(middleName), 0, 0);
                d.AddParameter("@LastName", u.DBValue(lastName), 0, 0);
                d.AddParameter("@Salutation", u.DBValue(salutation), 0, 0);
                d.AddParameter("@Phone1", u.DBValue(phone1), 0, 0);
                d.AddParameter("@Phone2", u.DBValue(phone2), 0, 0);
                d.AddParameter("@Cell", u.DBValue(cell), 0, 0);
                d.AddParameter("@Fax", u.DBValue(fax), 0, 0);
                d.AddParameter("@Pager", u.DBValue(pager), 0, 0);
                d.AddParameter("@Title", u.DBValue(title), 0, 0);
                d.AddParameter("@Email", u.DBValue(email), 0, 0);
                d.AddParameter("@CompanyName", u.DBValue(companyName), 0, 0);
                d.AddParameter("@CompanyPhone", u.DBValue(companyPhone), 0, 0);
                d.AddParameter("@CompanyFax", u.DBValue(companyFax), 0, 0);
                d.AddParameter("@CompanyWebsite", u.DBValue(companyWebsite), 0, 0);
                d.AddParameter("@CompanyType", u.DBValue(companyType), 0, 0);
                d.AddParameter("@OppSubject", u.DBValue(oppSubject), 0, 0);
                if (oppAmountValue.HasValue) d.AddParameter("@OppAmount", oppAmountValue.Value, 0, 0);
                d.AddParameter("@OppProjectType", u.DBValue(oppProjectType), 0, 0);
                d.AddParameter("@OppDescription", u.DBValue(oppDescription), 0, 0);
                // The byte values are widened to long before being added, like the flag parameters
                // that follow.
                if (contactMethodValue.HasValue) d.AddParameter("@ContactMethod", (long)contactMethodValue.Value, 0, 0);
                d.AddParameter("@DoNotCall", (long)doNotCallValue, 0, 0);
                d.AddParameter("@DoNotEmail", (long)doNotEmailValue, 0, 0);
                d.AddParameter("@DoNotMail", (long)doNotMailValue, 0, 0);
                d.AddParameter("@DoNotFax", (long)doNotFaxValue, 0, 0);
                d.AddParameter("@Active", (long)activeValue, 0, 0);
                d.AddParameter("@Department", u.DBValue(department), 0, 0);
                d.AddParameter("@UserRole", u.DBValue(userRole), 0, 0);
                d.AddParameter("@Assistant", u.DBValue(assistant), 0, 0);
                d.AddParameter("@AssistantPhone", u.DBValue(assistantPhone), 0, 0);
                d.AddParameter("@AssistantEmail", u.DBValue(assistantEmail), 0, 0);
                if (birthdayValue.HasValue) d.AddParameter("@Birthday", birthdayValue.Value, 0, 0);
                d.AddParameter("@SpouseName", u.DBValue(spouseName), 0, 0);
                d.AddParameter("@Children", u.DBValue(children), 0, 0);
                if (anniversaryValue.HasValue) d.AddParameter("@Anniversary", anniversaryValue.Value, 0, 0);
                d.AddParameter("@Hobbies", u.DBValue(hobbies), 0, 0);
                d.AddParameter("@Comments", u.DBValue(comments), 0, 0);
                d.AddParameter("@MarketingMessage", u.DBValue(marketingMessage), 0, 0);
                d.AddParameter("@Address1", u.DBValue(address1), 0, 0);
                d.AddParameter("@Address2", u.DBValue(address2), 0, 0);
                d.AddParameter("@Address3", u.DBValue(address3), 0, 0);
                d.AddParameter("@City", u.DBValue(city), 0, 0);
                d.AddParameter("@State", u.DBValue(state), 0, 0);
                d.AddParameter("@PostalCode", u.DBValue(postalCode), 0, 0);
                d.AddParameter("@Country", u.DBValue(country), 0, 0);

                writeToLog("ToolAddLead: Executing spApiAIAddLead");
                DataSet ds = d.ExecuteDataset("spApiAIAddLead");
                // The ?. and ?? make this log line write 0 instead of throwing when ds is null;
                // the null check follows it.
                writeToLog("ToolAddLead: ExecuteDataset returned " + (ds?.Tables.Count ?? 0) + " tables");

                if (ds == null || ds.Tables.Count == 0) {
                    writeToLog("ToolAddLead: No response from database");
                    return ToolErrorResult(id, "No response from database.");
                }

                DataTable resultTable = ds.Tables[0];
                // Any error in the first table stops here, before the second table is read.
                if (AItableErrorsExist(resultTable)) {
                    string failMessage = getCombinedErrorMessage("Lead creation failed.");
                    writeToLog("ToolAddLead: Error in result table - " + failMessage);
                    return ToolErrorResult(id, failMessage);
                }

                // The created lead is expected as the first row of a second table.
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0) {
                    writeToLog("ToolAddLead: Lead creation failed - no result returned");
                    return ToolErrorResult(id, "Lead creation failed — no result returned.");
                }

                ASObject lead = (ASObject)McpGetRows(ds.Tables[1])[0];
                // The key is read from the returned row with 0L as the second argument; it is used
                // only in the log lines below, and the caller gets it inside the lead row.
                long leadKeyOut = u.OverrideBlank(((Hashtable)lead)["leadKey"], 0L);

                ASObject leadResult = new ASObject();
                leadResult.Add("lead", lead);

                // Include any non-fatal warnings from the sproc
                if (resultTable.Rows.Count > 0) {
                    // Rows left in the first table after AItableErrorsExist returned false go back
                    // under "warnings"; with no such rows the result has no "warnings" key at all,
                    // so callers must allow it to be absent.
                    writeToLog("ToolAddLead: Lead created with " + resultTable.Rows.Count + " warnings - leadKey=" + leadKeyOut.ToString());
                    leadResult.Add("warnings", McpGetRows(resultTable));
                }
                else {
                    writeToLog("ToolAddLead: Lead created successfully - leadKey=" + leadKeyOut.ToString());
                }

                // Unlike the other handlers, this one passes no message or display hint, only the
                // id and the result.
                return ToolSuccessResult(id, leadResult);
            }
            catch (Exception ex) {
                // Same exception path as the other handlers.
                writeToLog("ToolAddLead: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolAddLead: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        #endregion

        #region Time Tools

        /// <summary>Returns time entries for a date range via spApiAITimeGetEntries.</summary>
        private string ToolGetTimeEntries(object id, ASObject args) {
            // Both dates are required but passed on as raw strings, so their format is not checked
            // here; a bad date comes back from the database as an error table or an exception.
            try {
                writeToLog("ToolGetTimeEntries: Method started");

                string startDate = u.OverrideBlank(((Hashtable)args)["startDate"]);
                string endDate = u.OverrideBlank(((Hashtable)args)["endDate"]);
                string targetUserID = u.OverrideBlank(((Hashtable)args)["targetUserID"]);

                writeToLog("ToolGetTimeEntries: Parameters - startDate='" + startDate + "', endDate='" + endDate + "', targetUserID='" + targetUserID + "'");

                if (startDate.Length == 0 || endDate.Length == 0) {
                    writeToLog("ToolGetTimeEntries: startDate and endDate are required");
                    return ToolErrorResult(id, "startDate and endDate are required.");
                }

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                d.AddParameter("@StartDate", startDate, 0, 0);
                d.AddParameter("@EndDate", endDate, 0, 0);
                // targetUserID is optional and goes through u.DBValue like the other optional
                // strings.
                d.AddParameter("@TargetUserID", u.DBValue(targetUserID), 0, 0);

                writeToLog("ToolGetTimeEntries: Executing spApiAITimeGetEntries");
                DataSet ds = d.ExecuteDataset("spApiAITimeGetEntries");
                // A null ds gives a tableCount of 0; this early return writes no log line, unlike
                // the convert and lead handlers.
                int tableCount = ds?.Tables.Count ?? 0;
                if (ds == null || tableCount == 0) return ToolErrorResult(id, "No response from database.");

                DataTable resultTable = ds.Tables[0];
                // Errors in the first table stop the call before the split into warnings and data
                // below.
                if (AItableErrorsExist(resultTable)) {
                    string failMessage = getCombinedErrorMessage("Time entries query failed.");
                    return ToolErrorResult(id, failMessage);
                }

                // Sproc returns 2 tables (security check + SELECT) when no errors
                bool hasSecurityTable = resultTable.Columns.Contains("errorType");
                DataTable dataTable = (hasSecurityTable && tableCount > 1) ? ds.Tables[1] : resultTable;
                int resultCount = dataTable?.Rows.Count ?? 0;
                writeToLog("ToolGetTimeEntries: returned " + resultCount + " time entries");

                ASObject timeResult = new ASObject();
                // Warnings come only from a first table that has errorType and rows, so a
                // data-only first table is never reported as warnings.
                if (hasSecurityTable && resultTable.Rows.Count > 0)
                    timeResult.Add("warnings", McpGetRows(resultTable));

                // An empty result still yields a "timeEntries" key holding an empty ArrayList, so
                // callers always find the key.
                timeResult.Add("timeEntries", (dataTable != null && dataTable.Rows.Count > 0) ? McpGetRows(dataTable) : new ArrayList());

                // Entries are grouped by workDate with a heading template; the User and Project
                // columns take no field, only a format template that joins two fields, and
                // comments is an extra field rather than a column.
                ASObject timeDisplay = makeListDisplay("workDate", "Show '### {workDate}' as a date heading.", new object[] {
                    makeColumn(null, "User", format: "{firstName} {lastName}"),
                    makeColumn(null, "Project", format: "{projectNumber} – {projectName}"),
                    makeColumn(field: "taskID", label: "Task"),
                    makeColumn(field: "serviceCode", label: "Service"),
                    makeColumn(field: "actualHours", label: "Hours"),
                    makeColumn(field: "startTime", label: "Start"),
                    makeColumn(field: "endTime", label: "End"),
                    makeColumn(field: "timesheetStatus", label: "Status")
                }, new object[] {
                    makeField("comments", "Comments")
                }, "Group time entries by workDate. Under each date, render a table with columns: User, Project, Task, Service, Hours, Start, End, Status. If all entries belong to the same user, omit the User column. If comments is non-empty, show it as an indented line below each row.");

                writeToLog("ToolGetTimeEntries: Returning " + resultCount + " time entries");
                return ToolSuccessResult(id, timeResult, "Time entries retrieved successfully.", timeDisplay);
            }
            catch (Exception ex) {
                // Same exception path as the other handlers.
                writeToLog("ToolGetTimeEntries: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetTimeEntries: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        /// <summary>Returns utilization rates grouped by resource/dept/office/group.</summary>
        private string ToolGetUtilization(object id, ASObject args) {
            // Uses the same query-and-split flow as the time entries handler; only the parameters,
            // the "utilization" result key and the display hint differ.
            try {
                writeToLog("ToolGetUtilization: Method started");

                string startDate = u.OverrideBlank(((Hashtable)args)["startDate"]);
                string endDate = u.OverrideBlank(((Hashtable)args)["endDate"]);
                string groupBy = u.OverrideBlank(((Hashtable)args)["groupBy"]);
                string targetUserID = u.OverrideBlank(((Hashtable)args)["targetUserID"]);
                string departmentName = u.OverrideBlank(((Hashtable)args)["departmentName"]);
                string officeName = u.OverrideBlank(((Hashtable)args)["officeName"]);
                string hoursPerDay = u.OverrideBlank(((Hashtable)args)["hoursPerDay"]);
                string targetPct = u.OverrideBlank(((Hashtable)args)["targetPct"]);

                writeToLog("ToolGetUtilization: Parameters - startDate='" + startDate + "', endDate='" + endDate + "', groupBy='" + groupBy + "', targetUserID='" + targetUserID + "'");

                // Only the two dates are required; groupBy, the user, department and office
                // filters, hoursPerDay and targetPct are all optional.
                if (startDate.Length == 0 || endDate.Length == 0) {
                    writeToLog("ToolGetUtilization: startDate and endDate are required");
                    return ToolErrorResult(id, "startDate and endDate are required.");
                }

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                d.AddParameter("@StartDate", startDate, 0, 0);
                d.AddParameter("@EndDate", endDate, 0, 0);
                d.AddParameter("@GroupBy", u.DBValue(groupBy), 0, 0);
                d.AddParameter("@TargetUserID", u.DBValue(targetUserID), 0, 0);
                d.AddParameter("@DepartmentName", u.DBValue(departmentName), 0, 0);
                d.AddParameter("@OfficeName", u.DBValue(officeName), 0, 0);
                // hoursPerDay and targetPct are passed as strings through u.DBValue without
                // numeric parsing, so "8" and "eight" alike reach the procedure.
                d.AddParameter("@HoursPerDay", u.DBValue(hoursPerDay), 0, 0);
                d.AddParameter("@TargetPct", u.DBValue(targetPct), 0, 0);

                writeToLog("ToolGetUtilization: Executing spApiAIUtilizationGet");
                DataSet ds = d.ExecuteDataset("spApiAIUtilizationGet");
                int tableCount = ds?.Tables.Count ?? 0;
                if (ds == null || tableCount == 0) return ToolErrorResult(id, "No response from database.");

                DataTable resultTable = ds.Tables[0];
                if (AItableErrorsExist(resultTable)) {
                    string failMessage = getCombinedErrorMessage("Utilization query failed.");
                    return ToolErrorResult(id, failMessage);
                }

                // Sproc returns 2 tables (security check + SELECT) when no errors
                bool hasSecurityTable = resultTable.Columns.Contains("errorType");
                DataTable dataTable = (hasSecurityTable && tableCount > 1) ? ds.Tables[1] : resultTable;
                int resultCount = dataTable?.Rows.Count ?? 0;
                writeToLog("ToolGetUtilization: returned " + resultCount + " utilization rows");

                ASObject utilResult = new ASObject();
                // Warnings are added only when the first table is a security table that has rows.
                if (hasSecurityTable && resultTable.Rows.Count > 0)
                    utilResult.Add("warnings", McpGetRows(resultTable));

                // An empty result gives an empty ArrayList under "utilization", never a missing
                // key.
                utilResult.Add("utilization", (dataTable != null && dataTable.Rows.Count > 0) ? McpGetRows(dataTable) : new ArrayList());

                // Null group field and heading keep the list flat, and the extra fields are an
                // empty array. The thresholds in the instruction text (healthy 72-82%, red below
                // 65% or above 90%) go only to the renderer; nothing here applies them to the
                // rows.
                ASObject utilDisplay = makeListDisplay(null, null, new object[] {
                    makeColumn(field: "groupName", label: "Resource / Group"),
                    makeColumn(field: "headCount", label: "Staff"),
                    makeColumn(field: "utilizationPct", label: "Utilization %"),
                    makeColumn(field: "varianceVsTargetPct", label: "vs Target"),
                    makeColumn(field: "utilizationDeltaPct", label: "vs Prior"),
                    makeColumn(field: "billableHours", label: "Billable Hrs"),
                    makeColumn(field: "basisHours", label: "Capacity Hrs"),
                    makeColumn(field: "severity", label: "Flag")
                }, new object[0], "Render a single utilization table. The row with grain='agency' is the agency-wide headline — pin it to the top and bold it. Color the Flag / Utilization % cell by severity (red / yellow / green / gray). Healthy band is 72-82%; red below 65% (under-utilized) or above 90% (burnout risk). Show utilizationPct and both deltas as percentages with one decimal. windowStart/windowEnd and priorWindowStart/priorWindowEnd on each row describe the compared periods.");

                writeToLog("ToolGetUtilization: Returning " + resultCount + " utilization rows");
                return ToolSuccessResult(id, utilResult, "Utilization retrieved successfully.", utilDisplay);
            }
            catch (Exception ex) {
                // Same exception path as the other handlers.
                writeToLog("ToolGetUtilization: Exception - " + ex.GetType().Name + ": " + ex.Message);
                writeToLog("ToolGetUtilization: StackTrace - " + ex.StackTrace);
                return ToolErrorResult(id, "Internal error: " + ex.Message);
            }
        }

        #endregion
    }
}
