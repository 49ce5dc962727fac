/*
 * Serves the sales part of the API: GET requests list opportunities with optional filters or
 * search contacts by a required term, and POST requests add or update an opportunity or add a lead
 * from the first object in the request body. Both handlers pick the action from the fifth
 * '/'-separated segment of the path, compared in lower case. Every action clears the
 * stored-procedure parameters, always passes the inherited companyKey and userKey, runs one
 * procedure, and then either fills the inherited data table or calls appendError with an HTTP code
 * and status. The two write actions expect result table 0 to hold errors or warnings and table 1
 * to hold the saved record. PUT and DELETE are always rejected.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Web;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    /// <summary>
    /// Endpoint class whose handlers are the overrides below; request, parms, data, companyKey and
    /// userKey come from APIBase and must already hold the current request's values when a handler
    /// runs.
    /// </summary>
    public class AISales : APIBase
    {
        /// <summary>
        /// Keeps the raw request path, which both getHandler and postHandler later split to choose
        /// the action.
        /// </summary>
        public AISales(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// Chooses the GET action from the path; any segment other than the two listed gives the
        /// invalid-request response.
        /// </summary>
        public override void getHandler()
        {
            // The trailing '/' is trimmed first so a path ending in a slash doesn't produce an
            // extra empty segment at the end. A leading slash still yields an empty first element,
            // so "/a/b/c/Opportunities/" splits into "", "a", "b", "c", "Opportunities".
            string[] pathParts = this.path.TrimEnd(new char[] { '/' }).Split(new char[] { '/' });
            // Index 4 is the fifth element; with fewer than five elements the action is "" and
            // falls to the default branch. ToLower makes the match case-insensitive, so
            // "Opportunities" and "opportunities" both reach the same method.
            string town = pathParts.Length >= 5 ? pathParts[4].ToLower() : "";

            switch (town)
            {
                case "opportunities":
                    executeGetOpportunities();
                    break;
                case "contacts":
                    executeSearchContacts();
                    break;
                default:
                    responseInvalid();
                    break;
            }
        }

        /// <summary>
        /// Returns every opportunity row the procedure yields for this company and user, narrowed
        /// by whichever of the five query-string filters are present.
        /// </summary>
        private void executeGetOpportunities()
        {
            try
            {
                writeToLog("executeGetOpportunities: Method started");
                writeToLog($"executeGetOpportunities: Full QueryString = {request.QueryString}");

                // The filters are read from the query string as strings. The Length checks below
                // treat an empty result as "filter not supplied".
                string stage = u.OverrideBlank(request.QueryString["stage"]);
                string status = u.OverrideBlank(request.QueryString["status"]);
                string owner = u.OverrideBlank(request.QueryString["owner"]);
                string startDate = u.OverrideBlank(request.QueryString["startDate"]);
                string endDate = u.OverrideBlank(request.QueryString["endDate"]);

                writeToLog($"executeGetOpportunities: Parameters - stage='{stage}', status='{status}', owner='{owner}', startDate='{startDate}', endDate='{endDate}'");

                writeToLog($"executeGetOpportunities: Building parameters for CompanyKey={companyKey}, UserKey={userKey}");
                // Clears parameters left from any earlier call before this call's parameters are
                // added.
                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);

                // A filter is added only when it has a value, so a missing filter is left out of
                // the call entirely instead of being sent as an empty string. The date filters are
                // passed as the raw text from the query string, with no parsing here.
                if (stage.Length > 0)
                    d.AddParameter("@Stage", stage);
                if (status.Length > 0)
                    d.AddParameter("@Status", status);
                if (owner.Length > 0)
                    d.AddParameter("@Owner", owner);
                if (startDate.Length > 0)
                    d.AddParameter("@StartDate", startDate);
                if (endDate.Length > 0)
                    d.AddParameter("@EndDate", endDate);

                writeToLog("executeGetOpportunities: Executing spApiAIGetOpportunities");
                // The null-conditional count just below means a null table is logged as 0 rows
                // instead of throwing.
                DataTable opportunities = d.ExecuteDataTable("spApiAIGetOpportunities");
                int rowCount = opportunities?.Rows.Count ?? 0;
                writeToLog($"executeGetOpportunities: ExecuteDataTable returned {rowCount} rows");
                // An empty result is reported as 404 rather than as a success with an empty list,
                // so callers must treat NOT_FOUND as "no matches" for this route.
                if (opportunities == null || opportunities.Rows.Count == 0)
                {
                    writeToLog("executeGetOpportunities: No opportunities found, returning NOT_FOUND");
                    appendError("No opportunities found matching the provided filters.", "", 404, APIBase.StatusCodes.NOT_FOUND);
                    return;
                }

                // Each row becomes one element of the "opportunities" list in the response data.
                data.Add("opportunities", getArrayListFromDataTable(opportunities));
                writeToLog("executeGetOpportunities: Method completed successfully");
            }
            catch (Exception ex)
            {
                // Any exception, including one from the database call, ends here. The stack trace
                // goes only to the log, while the exception message is placed in the 500 error
                // text returned to the caller.
                writeToLog($"executeGetOpportunities: Exception caught - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"executeGetOpportunities: StackTrace - {ex.StackTrace}");
                appendError($"Error retrieving opportunities: {ex.Message}", "", 500, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
            }
        }

        /// <summary>
        /// Searches contacts for this company and user by one required term; unlike the opportunity
        /// filters, the term is mandatory.
        /// </summary>
        private void executeSearchContacts()
        {
            try
            {
                writeToLog("executeSearchContacts: Method started");
                writeToLog($"executeSearchContacts: Full QueryString = {request.QueryString}");

                // The term is passed on exactly as received, with no trimming, so a value that is
                // only spaces has a non-zero length and passes the check below.
                string searchTerm = u.OverrideBlank(request.QueryString["searchTerm"]);
                writeToLog($"executeSearchContacts: searchTerm = '{searchTerm}'");

                // A missing term stops the request with 400 before any database work is done.
                if (searchTerm.Length == 0)
                {
                    writeToLog("executeSearchContacts: Missing searchTerm, returning BAD_REQUEST");
                    appendError("searchTerm parameter is required.", "", 400, APIBase.StatusCodes.BAD_REQUEST);
                    return;
                }

                writeToLog($"executeSearchContacts: Building parameters for CompanyKey={companyKey}, UserKey={userKey}");
                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                // @SearchTerm is always added here, because the guard above already rejected an
                // empty term.
                d.AddParameter("@SearchTerm", searchTerm);

                writeToLog("executeSearchContacts: Executing spApiAISearchContacts");
                DataTable contacts = d.ExecuteDataTable("spApiAISearchContacts");
                int rowCount = contacts?.Rows.Count ?? 0;
                writeToLog($"executeSearchContacts: ExecuteDataTable returned {rowCount} rows");
                // As with opportunities, both a null table and zero rows give 404.
                if (contacts == null || contacts.Rows.Count == 0)
                {
                    writeToLog("executeSearchContacts: No contacts found, returning NOT_FOUND");
                    appendError("No contacts found matching the search term.", "", 404, APIBase.StatusCodes.NOT_FOUND);
                    return;
                }

                // Matching rows are returned as the "contacts" list.
                data.Add("contacts", getArrayListFromDataTable(contacts));
                writeToLog("executeSearchContacts: Method completed successfully");
            }
            catch (Exception ex)
            {
                writeToLog($"executeSearchContacts: Exception caught - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"executeSearchContacts: StackTrace - {ex.StackTrace}");
                appendError($"Error searching contacts: {ex.Message}", "", 500, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
            }
        }

        /// <summary>
        /// Chooses the POST action by the same fifth-segment rule as getHandler; for example
        /// "/a/b/c/AddLead" runs addLead.
        /// </summary>
        public override void postHandler()
        {
            // This parsing is the same as in getHandler, so a change to the path layout must be
            // made in both places.
            string[] pathParts = this.path.TrimEnd(new char[] { '/' }).Split(new char[] { '/' });
            string town = pathParts.Length >= 5 ? pathParts[4].ToLower() : "";

            switch (town)
            {
                case "addopportunity":
                    addOpportunity();
                    break;
                case "addlead":
                    addLead();
                    break;
                default:
                    responseInvalid();
                    break;
            }
        }

        /// <summary>
        /// Builds the parameters for spApiAIAddUpdateOpportunity from the first object in the
        /// request body, runs it, and returns either the errors, or the saved opportunity plus any
        /// warnings.
        /// </summary>
        private void addOpportunity()
        {
            try
            {
                writeToLog("addOpportunity: Method started");

                // Validate request body exists
                if (parms == null || parms["array"] == null)
                {
                    writeToLog("addOpportunity: Request body is null, returning BAD_REQUEST");
                    appendError("Request body is required.", "", 400, APIBase.StatusCodes.BAD_REQUEST);
                    return;
                }

                // Accept the object either inside an object array or inside an ArrayList
                Hashtable opportunityData = null;
                // The body is looked up under the "array" key and may arrive either as an object[]
                // or as an ArrayList; both forms are checked.
                object[] parmsArray = parms["array"] as object[];

                // Only element 0 is used, so a body with several opportunities saves just the
                // first and ignores the rest.
                if (parmsArray != null && parmsArray.Length > 0)
                {
                    opportunityData = parmsArray[0] as Hashtable;
                }
                else
                {
                    // Check if it's an ArrayList
                    ArrayList list = parms["array"] as ArrayList;
                    // This branch is also reached when parmsArray is an empty object[]. In that
                    // case the ArrayList cast gives null, opportunityData stays null, and the
                    // request fails with 400.
                    if (list != null && list.Count > 0)
                    {
                        opportunityData = list[0] as Hashtable;
                    }
                }

                // Additional safety check
                if (opportunityData == null)
                {
                    writeToLog("addOpportunity: Opportunity object is invalid or empty array, returning BAD_REQUEST");
                    appendError("Request body must be a valid opportunity object.", "", 400, APIBase.StatusCodes.BAD_REQUEST);
                    return;
                }

                // Extract opportunity fields
                string opportunityID = u.OverrideBlank(opportunityData["opportunityID"]);
                // Every field is read as a string; a missing key gives an empty string, which
                // later becomes the database value chosen by u.DBValue or falls back to the
                // defaults set below.
                string subject = u.OverrideBlank(opportunityData["subject"]);
                string companyName = u.OverrideBlank(opportunityData["companyName"]);
                string contactName = u.OverrideBlank(opportunityData["contactName"]);
                string projectType = u.OverrideBlank(opportunityData["projectType"]);
                string status = u.OverrideBlank(opportunityData["status"]);
                string stage = u.OverrideBlank(opportunityData["stage"]);
                string currentStatus = u.OverrideBlank(opportunityData["currentStatus"]);
                string probability = u.OverrideBlank(opportunityData["probability"]);
                string saleAmount = u.OverrideBlank(opportunityData["saleAmount"]);
                string startDate = u.OverrideBlank(opportunityData["startDate"]);
                string estCloseDate = u.OverrideBlank(opportunityData["estCloseDate"]);
                string description = u.OverrideBlank(opportunityData["description"]);

                // Type conversions
                int probabilityInt = 100; // default
                // Defaults used when a field is absent or doesn't parse: probability 100 and sale
                // amount 0 are always sent, while the two dates are left out entirely. For
                // example, probability "75.5" fails int.TryParse and is sent as 100, and
                // saleAmount "abc" is sent as 0.
                decimal saleAmountDecimal = 0;
                DateTime? startDateValue = null;
                DateTime? estCloseDateValue = null;

                // A failed parse is silent; the request still succeeds with the default value and
                // no warning is added.
                if (probability.Length > 0 && int.TryParse(probability, out int probInt))
                    probabilityInt = probInt;

                if (saleAmount.Length > 0 && decimal.TryParse(saleAmount, out decimal saleDec))
                    saleAmountDecimal = saleDec;

                // DateTime.TryParse without a culture argument uses the current culture, so the
                // same text (for example "03/04/2024") can mean a different day under a different
                // server culture.
                if (startDate.Length > 0 && DateTime.TryParse(startDate, out DateTime startDt))
                    startDateValue = startDt;

                if (estCloseDate.Length > 0 && DateTime.TryParse(estCloseDate, out DateTime estCloseDt))
                    estCloseDateValue = estCloseDt;

                writeToLog($"addOpportunity: Parameters - opportunityID='{opportunityID}', subject='{subject}', companyName='{companyName}', probability={probabilityInt}, saleAmount={saleAmountDecimal}");

                writeToLog($"addOpportunity: Building parameters for CompanyKey={companyKey}, UserKey={userKey}");
                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                // Text fields are always added, even when empty, so the procedure receives every
                // text parameter on every call.
                d.AddParameter("@OpportunityID", u.DBValue(opportunityID));
                d.AddParameter("@Subject", u.DBValue(subject));
                d.AddParameter("@CompanyName", u.DBValue(companyName));
                d.AddParameter("@ContactName", u.DBValue(contactName));
                d.AddParameter("@ProjectType", u.DBValue(projectType));
                d.AddParameter("@Status", u.DBValue(status));
                d.AddParameter("@Stage", u.DBValue(stage));
                d.AddParameter("@CurrentStatus", u.DBValue(currentStatus));
                // Probability and sale amount are always added with their parsed or default value,
                // so an omitted amount is saved as 0, not as no value.
                d.AddParameter("@Probability", probabilityInt);
                d.AddParameter("@SaleAmount", saleAmountDecimal);
                // A date is added only when it parsed, so an invalid date is treated the same as a
                // missing one.
                if (startDateValue != null)
                    d.AddParameter("@StartDate", startDateValue.Value);
                if (estCloseDateValue != null)
                    d.AddParameter("@EstCloseDate", estCloseDateValue.Value);
                d.AddParameter("@Description", u.DBValue(description));

                writeToLog("addOpportunity: Executing spApiAIAddUpdateOpportunity");
                // ExecuteDataset is used instead of ExecuteDataTable because this procedure
                // returns two result sets.
                DataSet ds = d.ExecuteDataset("spApiAIAddUpdateOpportunity");
                // Having no tables at all is a server-side failure (500), unlike the read routes,
                // which answer an empty result with 404.
                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("addOpportunity: No response from database, returning INTERNAL_SERVER_ERROR");
                    appendError("No response from database.", "", 500, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
                    return;
                }

                writeToLog($"addOpportunity: ExecuteDataset returned {ds.Tables.Count} tables");

                // Check errors table first (Table 0)
                DataTable errorsTable = ds.Tables[0];
                // When AItableErrorsExist returns true, the method stops here without adding
                // anything to data, so no opportunity or warnings are returned.
                if (AItableErrorsExist(errorsTable))
                {
                    writeToLog("addOpportunity: Found errors in response");
                    return;
                }

                // Verify second table exists with data
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0)
                {
                    // Reached when no errors were found but table 1 is missing or empty; this is a
                    // 500 rather than a 404 because a write was expected to return its record.
                    writeToLog("addOpportunity: Operation failed - no result returned, returning INTERNAL_SERVER_ERROR");
                    appendError("Opportunity operation failed - no result returned.", "", 500, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
                    return;
                }

                // Extract opportunity info (Table 1)
                ASObject opportunityResult = (ASObject)getArrayListFromDataTable(ds.Tables[1])[0];
                // The procedure's result row is expected to include "action" and "opportunityID"
                // columns; they are read here only for the log line.
                writeToLog($"addOpportunity: Opportunity {opportunityResult["action"]}, opportunityID='{opportunityResult["opportunityID"]}'");

                // Put opportunity result directly into data (not in array)
                data.Add("opportunity", opportunityResult);

                // Remaining rows of Table 0 are warnings - warnings don't fail the request
                if (errorsTable.Rows.Count > 0)
                {
                    // Rows in table 0 that passed the error check above are returned under
                    // "warnings" next to the saved record, and the request still succeeds.
                    ArrayList warnings = getArrayListFromDataTable(errorsTable);
                    data.Add("warnings", warnings);
                    writeToLog($"addOpportunity: Added {warnings.Count} warnings to response");
                }

                writeToLog("addOpportunity: Method completed successfully");
            }
            catch (Exception ex)
            {
                writeToLog($"addOpportunity: Exception caught - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"addOpportunity: StackTrace - {ex.StackTrace}");
                // Unlike the read routes, the 500 text here starts with "Unknown error", followed
                // by the exception message.
                appendError($"Unknown error: {ex.Message}", "", 500, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
            }
        }

        /// <summary>
        /// Same body handling, error-table and result-table flow as addOpportunity, but for
        /// spApiAIAddLead with a larger set of contact, company, opportunity and address fields.
        /// </summary>
        private void addLead()
        {
            try
            {
                writeToLog("addLead: Method started");

                // Validate request body exists
                if (parms == null || parms["array"] == null)
                {
                    writeToLog("addLead: Request body is null, returning BAD_REQUEST");
                    appendError("Request body is required.", "", 400, APIBase.StatusCodes.BAD_REQUEST);
                    return;
                }

                // Accept the object either inside an object array or inside an ArrayList
                Hashtable leadData = null;
                // Same rule as addOpportunity: the body may be an object[] or an ArrayList, and
                // only its first element is read.
                object[] parmsArray = parms["array"] as object[];

                if (parmsArray != null && parmsArray.Length > 0)
                {
                    leadData = parmsArray[0] as Hashtable;
                }
                else
                {
                    // Check if it's an ArrayList
                    ArrayList list = parms["array"] as ArrayList;
                    if (list != null && list.Count > 0)
                    {
                        leadData = list[0] as Hashtable;
                    }
                }

                // Additional safety check
                if (leadData == null)
                {
                    writeToLog("addLead: Lead object is invalid or empty array, returning BAD_REQUEST");
                    appendError("Request body must be a valid lead object.", "", 400, APIBase.StatusCodes.BAD_REQUEST);
                    return;
                }

                // Extract lead fields
                string firstName = u.OverrideBlank(leadData["firstName"]);
                // Every field is read as a string first; the numeric, flag and date fields are
                // converted just after this block.
                string middleName = u.OverrideBlank(leadData["middleName"]);
                string lastName = u.OverrideBlank(leadData["lastName"]);
                string salutation = u.OverrideBlank(leadData["salutation"]);
                string phone1 = u.OverrideBlank(leadData["phone1"]);
                string phone2 = u.OverrideBlank(leadData["phone2"]);
                string cell = u.OverrideBlank(leadData["cell"]);
                string fax = u.OverrideBlank(leadData["fax"]);
                string pager = u.OverrideBlank(leadData["pager"]);
                string title = u.OverrideBlank(leadData["title"]);
                string email = u.OverrideBlank(leadData["email"]);
                string companyName = u.OverrideBlank(leadData["companyName"]);
                string companyPhone = u.OverrideBlank(leadData["companyPhone"]);
                string companyFax = u.OverrideBlank(leadData["companyFax"]);
                string companyWebsite = u.OverrideBlank(leadData["companyWebsite"]);
                string companyType = u.OverrideBlank(leadData["companyType"]);
                string oppSubject = u.OverrideBlank(leadData["oppSubject"]);
                string oppAmount = u.OverrideBlank(leadData["oppAmount"]);
                string oppProjectType = u.OverrideBlank(leadData["oppProjectType"]);
                string oppDescription = u.OverrideBlank(leadData["oppDescription"]);
                string contactMethod = u.OverrideBlank(leadData["contactMethod"]);
                string doNotCall = u.OverrideBlank(leadData["doNotCall"]);
                string doNotEmail = u.OverrideBlank(leadData["doNotEmail"]);
                string doNotMail = u.OverrideBlank(leadData["doNotMail"]);
                string doNotFax = u.OverrideBlank(leadData["doNotFax"]);
                string active = u.OverrideBlank(leadData["active"]);
                string department = u.OverrideBlank(leadData["department"]);
                string userRole = u.OverrideBlank(leadData["userRole"]);
                string assistant = u.OverrideBlank(leadData["assistant"]);
                string assistantPhone = u.OverrideBlank(leadData["assistantPhone"]);
                string assistantEmail = u.OverrideBlank(leadData["assistantEmail"]);
                string birthday = u.OverrideBlank(leadData["birthday"]);
                string spouseName = u.OverrideBlank(leadData["spouseName"]);
                string children = u.OverrideBlank(leadData["children"]);
                string anniversary = u.OverrideBlank(leadData["anniversary"]);
                string hobbies = u.OverrideBlank(leadData["hobbies"]);
                string comments = u.OverrideBlank(leadData["comments"]);
                string marketingMessage = u.OverrideBlank(leadData["marketingMessage"]);
                string address1 = u.OverrideBlank(leadData["address1"]);
                string address2 = u.OverrideBlank(leadData["address2"]);
                string address3 = u.OverrideBlank(leadData["address3"]);
                string city = u.OverrideBlank(leadData["city"]);
                string state = u.OverrideBlank(leadData["state"]);
                string postalCode = u.OverrideBlank(leadData["postalCode"]);
                string country = u.OverrideBlank(leadData["country"]);

                // Type conversions with defaults
                decimal? oppAmountValue = null;
                // Flags and contact method are parsed as bytes, so only whole numbers from 0 to
                // 255 are accepted. For example "1" gives 1, while "true", "-1" or "256" fail and
                // keep the default: 0 for the do-not flags, 1 for active, and contactMethod is
                // left out.
                byte? contactMethodValue = null;
                byte doNotCallValue = 0;
                byte doNotEmailValue = 0;
                byte doNotMailValue = 0;
                byte doNotFaxValue = 0;
                // Active defaults to 1, so a lead sent without an "active" value is stored with
                // active set to 1.
                byte activeValue = 1;
                DateTime? birthdayValue = null;
                DateTime? anniversaryValue = null;

                // Unlike saleAmount in addOpportunity, a missing or invalid oppAmount is not
                // replaced by 0; the parameter is left out of the call.
                if (oppAmount.Length > 0 && decimal.TryParse(oppAmount, out decimal opp))
                    oppAmountValue = opp;

                // contactMethod has no default value; it stays null and is sent only when it
                // parses.
                if (contactMethod.Length > 0 && byte.TryParse(contactMethod, out byte cm))
                    contactMethodValue = cm;

                // Each do-not flag keeps 0 unless a valid byte is supplied.
                if (doNotCall.Length > 0 && byte.TryParse(doNotCall, out byte dnc))
                    doNotCallValue = dnc;

                if (doNotEmail.Length > 0 && byte.TryParse(doNotEmail, out byte dne))
                    doNotEmailValue = dne;

                if (doNotMail.Length > 0 && byte.TryParse(doNotMail, out byte dnm))
                    doNotMailValue = dnm;

                if (doNotFax.Length > 0 && byte.TryParse(doNotFax, out byte dnf))
                    doNotFaxValue = dnf;

                if (active.Length > 0 && byte.TryParse(active, out byte act))
                    activeValue = act;

                // Birthday and anniversary follow the same rule as the opportunity dates: they are
                // parsed with the current culture and left out when they don't parse.
                if (birthday.Length > 0 && DateTime.TryParse(birthday, out DateTime bday))
                    birthdayValue = bday;

                if (anniversary.Length > 0 && DateTime.TryParse(anniversary, out DateTime anniv))
                    anniversaryValue = anniv;

                writeToLog($"addLead: Parameters - firstName='{firstName}', lastName='{lastName}', email='{email}', companyName='{companyName}'");

                writeToLog($"addLead: Building parameters for CompanyKey={companyKey}, UserKey={userKey}");
                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@FirstName", u.DBValue(firstName));
                d.AddParameter("@MiddleName", u.DBValue(middleName));
                d.AddParameter("@LastName", u.DBValue(lastName));
                d.AddParameter("@Salutation", u.DBValue(salutation));
                d.AddParameter("@Phone1", u.DBValue(phone1));
                d.AddParameter("@Phone2", u.DBValue(phone2));
                d.AddParameter("@Cell", u.DBValue(cell));
                d.AddParameter("@Fax", u.DBValue(fax));
                d.AddParameter("@Pager", u.DBValue(pager));
                d.AddParameter("@Title", u.DBValue(title));
                d.AddParameter("@Email", u.DBValue(email));
                d.AddParameter("@CompanyName", u.DBValue(companyName));
                d.AddParameter("@CompanyPhone", u.DBValue(companyPhone));
                d.AddParameter("@CompanyFax", u.DBValue(companyFax));
                d.AddParameter("@CompanyWebsite", u.DBValue(companyWebsite));
                d.AddParameter("@CompanyType", u.DBValue(companyType));
                d.AddParameter("@OppSubject", u.DBValue(oppSubject));
                // Optional numeric and date parameters are added only when they have a value;
                // every text parameter is always added.
                if (oppAmountValue != null)
                    d.AddParameter("@OppAmount", oppAmountValue.Value);
                d.AddParameter("@OppProjectType", u.DBValue(oppProjectType));
                d.AddParameter("@OppDescription", u.DBValue(oppDescription));
                // The byte is widened to int before it is passed, as with the flags below.
                if (contactMethodValue != null)
                    d.AddParameter("@ContactMethod", (int)contactMethodValue.Value);
                // The four do-not flags and active are always sent, either with the parsed value
                // or with the default set above.
                d.AddParameter("@DoNotCall", (int)doNotCallValue);
                d.AddParameter("@DoNotEmail", (int)doNotEmailValue);
                d.AddParameter("@DoNotMail", (int)doNotMailValue);
                d.AddParameter("@DoNotFax", (int)doNotFaxValue);
                d.AddParameter("@Active", (int)activeValue);
                d.AddParameter("@Department", u.DBValue(department));
                d.AddParameter("@UserRole", u.DBValue(userRole));
                d.AddParameter("@Assistant", u.DBValue(assistant));
                d.AddParameter("@AssistantPhone", u.DBValue(assistantPhone));
                d.AddParameter("@AssistantEmail", u.DBValue(assistantEmail));
                if (birthdayValue != null)
                    d.AddParameter("@Birthday", birthdayValue.Value);
                d.AddParameter("@SpouseName", u.DBValue(spouseName));
                d.AddParameter("@Children", u.DBValue(children));
                if (anniversaryValue != null)
                    d.AddParameter("@Anniversary", anniversaryValue.Value);
                d.AddParameter("@Hobbies", u.DBValue(hobbies));
                d.AddParameter("@Comments", u.DBValue(comments));
                d.AddParameter("@MarketingMessage", u.DBValue(marketingMessage));
                d.AddParameter("@Address1", u.DBValue(address1));
                d.AddParameter("@Address2", u.DBValue(address2));
                d.AddParameter("@Address3", u.DBValue(address3));
                d.AddParameter("@City", u.DBValue(city));
                d.AddParameter("@State", u.DBValue(state));
                d.AddParameter("@PostalCode", u.DBValue(postalCode));
                d.AddParameter("@Country", u.DBValue(country));

                writeToLog("addLead: Executing spApiAIAddLead");
                // Expected result: table 0 holds errors or warnings and table 1 holds the lead
                // record, as in addOpportunity.
                DataSet ds = d.ExecuteDataset("spApiAIAddLead");
                if (ds == null || ds.Tables.Count == 0)
                {
                    writeToLog("addLead: No response from database, returning INTERNAL_SERVER_ERROR");
                    appendError("No response from database.", "", 500, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
                    return;
                }

                writeToLog($"addLead: ExecuteDataset returned {ds.Tables.Count} tables");

                // Check errors table first (Table 0)
                DataTable errorsTable = ds.Tables[0];
                // When errors are reported, the method returns without adding any lead data or
                // warnings.
                if (AItableErrorsExist(errorsTable))
                {
                    writeToLog("addLead: Found errors in response");
                    return;
                }

                // Verify second table exists with data
                if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0)
                {
                    // Reached when there are no errors but table 1 is missing or empty; the result
                    // is 500.
                    appendError("Lead operation failed - no result returned.", "", 500, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
                    return;
                }

                // Extract lead info (Table 1)
                ASObject leadResult = (ASObject)getArrayListFromDataTable(ds.Tables[1])[0];
                // The result row is expected to include "action", "userLeadKey", "firstName" and
                // "lastName"; they are read here only for the log line.
                writeToLog($"addLead: Lead {leadResult["action"]} - userLeadKey={leadResult["userLeadKey"]}, firstName='{leadResult["firstName"]}', lastName='{leadResult["lastName"]}'");

                // Put lead result directly into data (not in array)
                data.Add("lead", leadResult);

                // Remaining rows of Table 0 are warnings - warnings don't fail the request
                if (errorsTable.Rows.Count > 0)
                {
                    // Rows in table 0 that are not errors are returned as warnings, and the lead
                    // is still reported as saved.
                    ArrayList warnings = getArrayListFromDataTable(errorsTable);
                    data.Add("warnings", warnings);
                    writeToLog($"addLead: Added {warnings.Count} warnings to response");
                }

                writeToLog("addLead: Method completed successfully");
            }
            catch (Exception ex)
            {
                writeToLog($"addLead: Exception caught - {ex.GetType().Name}: {ex.Message}");
                writeToLog($"addLead: StackTrace - {ex.StackTrace}");
                // As in addOpportunity, the exception message is put into the 500 response, and
                // the stack trace goes only to the log.
                appendError($"Unknown error: {ex.Message}", "", 500, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
            }
        }

        /// <summary>
        /// PUT is not supported on this endpoint and always gets the invalid-request response.
        /// </summary>
        public override void putHandler()
        {
            responseInvalid();
        }

        /// <summary>
        /// DELETE is also not supported and always gets the invalid-request response.
        /// </summary>
        public override void deleteHandler()
        {
            responseInvalid();
        }
    }
}
