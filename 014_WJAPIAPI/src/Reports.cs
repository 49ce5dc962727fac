/*
 * Serves report requests over HTTP. GET runs a stored report in one of three ways: by an encrypted
 * reportKey, by a named reportID, or by a saved linkKey. It streams the result as JSON or CSV.
 * POST runs one trial balance, balance sheet or profit-and-loss request described by a posted
 * item. getHandler checks the company's active-report throttle and the user's report rights, turns
 * the query string into prompt objects and passes them to the reporting manager, then writeJson or
 * writeCsv prune columns and write the rows. The named reports map each query value to a key
 * through dw calls, treat a key of zero or less as invalid, collect every failure into one
 * pipe-joined message, and run only when nothing failed. State is shared through inherited members
 * (request, response, system, errors, data) and the lazily built rights property.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Web;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    /// <summary>
    /// Endpoint class for reports. Only getHandler and postHandler do work; deleteHandler and
    /// putHandler have empty bodies, so those verbs produce nothing here. Every helper reads or
    /// writes the inherited members: the query string, the response stream, the system command
    /// object, the errors list and the data object. Values therefore pass between methods through
    /// shared state more often than through arguments.
    /// </summary>
    public class Reports : APIBase
    {
        #region API Report Definitions

        /// <summary>
        /// Report ids compared with the upper-cased reportId of the posted item, both in
        /// postHandler's switch and in addSearchDisplayOptions, so the two switches must use the
        /// same constants.
        /// </summary>
        private const String TrialBalance = "TB";
        private const String BalanceSheet = "BS";
        private const String ProfitAndLoss = "PL";
        /// <summary>
        /// Names for the run-mode numbers that getNode and the detail reports switch on: 1 single
        /// range, 2 comparative, 3 monthly actuals, 4 budget, 6 monthly budget comparison. No name
        /// is given for 5, and the detail reports refuse it.
        /// </summary>
        private const Int16 MODE_SINGLE_RANGE = 1;
        private const Int16 MODE_COMPARATIVE = 2;
        private const Int16 MODE_MONTHLY_ACTUALS = 3;
        private const Int16 MODE_BUDGET = 4;
        private const Int16 MODE_MONTHLY_BUDGET_COMPARISON = 6;

        #endregion
        /// <summary>
        /// Stores the route path in the inherited path field; the request itself is read later from
        /// the inherited request and context members.
        /// </summary>
        public Reports(String path)
        {
            this.path = path;
        }

        /// <summary>
        /// Empty body: a DELETE on this endpoint writes no reply from this class.
        /// </summary>
        public override void deleteHandler()
        {
        }

        //getHandler for error checking and further action
        public override void getHandler()
        {
            // The reporting manager, the request object and this Rights instance are created once
            // per call and shared by the reportKey and linkKey branches. req is cleared before
            // each use so no parameter from another branch reaches a report run.
            var rpt = new GALTEVIO.Reports.Framework.Platinum.ReportingManager();
            var req = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            var r = new GALTEVIO.Framework.Rights(userKey, companyKey);
            try
            {
                // A request with no query keys at all only adds the code -504 to the inherited
                // errors list; no status is set and nothing is written in this method.
                if (request.QueryString.HasKeys())
                {
                    //Start - Make sure not the reports listing api
                    if (request.QueryString["reportKey"] != null)
                    {
                        // An empty reportKey value also only adds -504. The reportID and linkKey
                        // branches are tried only when the reportKey key is absent altogether, so
                        // reportKey= never falls through to them.
                        if (request.QueryString["reportKey"].Length > 0)
                        {

                            //Check the api limits Report Limits
                            system.RemoveParameters(false);
                            // system is the shared command object every lookup in this class uses,
                            // so its parameters are cleared before each stored procedure call;
                            // otherwise parameters from an earlier call would be sent again.
                            system.AddParameter("CompanyKey", companyKey, 0, 0);
                            // ThrottleInterval is the minute window negated, so a window of 15 is
                            // sent as -15. The per-caller apiReportMinuteRateLimit is used when it
                            // is above zero; otherwise the APIReportMinuteTrottle app setting is
                            // used, passed through u.OverrideBlank with 15 as its second argument.
                            system.AddParameter("ThrottleInterval", -1 * (apiReportMinuteRateLimit > 0 ? apiReportMinuteRateLimit : Convert.ToInt32(u.OverrideBlank(u.GetAppSetting("APIReportMinuteTrottle"), 15))), 0, 0);
                            // ActiveReports is an output parameter. Its value is read with
                            // GetParameterValue after the call; the row returned by ExecuteDataRow
                            // is not used.
                            system.AddParameter("ActiveReports", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Output);
                            system.ExecuteDataRow("sptApiLogReportGet");
                            //Check that active api reports are less than 5, only check every 15 minutes 
                            if (Convert.ToInt32(u.OverrideNull(system.GetParameterValue("ActiveReports"), 0)) > (apiReportActiveRateLimit > 0 ? apiReportActiveRateLimit : Convert.ToInt32(u.OverrideBlank(u.GetAppSetting("APIReportActiveThrottle"), 5))))
                            {
                                // The test is strictly greater-than. With an allowed count of 5,
                                // an ActiveReports value of 5 passes and 6 is refused. The message
                                // repeats the same two limit expressions as the checks, so the
                                // numbers shown always match the numbers applied, and both must
                                // change together.
                                ASObject Err = new ASObject();
                                Err.Add("error", "You've exceeded the allowed number of active report API calls. Currently, you are allowed " + (apiReportActiveRateLimit > 0 ? apiReportActiveRateLimit : Convert.ToInt32(u.OverrideBlank(u.GetAppSetting("APIReportActiveThrottle"), 5))).ToString() + " report calls every " + (apiReportMinuteRateLimit > 0 ? apiReportMinuteRateLimit : Convert.ToInt32(u.OverrideBlank(u.GetAppSetting("APIReportMinuteTrottle"), 15))).ToString() + " minutes.");
                                appendError(Err);
                                // The status is set before buildResponse writes the collected
                                // error. Returning here means the report is never decrypted or
                                // run.
                                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                                buildResponse();
                                return;
                            }



                            // The query value is decrypted with APIBase.Decrypt and parsed as a
                            // 64-bit report key. A failure whose message is the Base-64 length
                            // text is answered by the catch block below with NOT_FOUND. A value
                            // that decrypts to non-numeric text makes Convert.ToInt64 throw, which
                            // ends as an unknown error.
                            reportKey = Convert.ToInt64(APIBase.Decrypt(request.QueryString["reportKey"]));

                            log("Has reportKey", "");
                            //Check that the user has rights to the report

                            if (!r.checkAccess(companyKey, "tReport", reportKey, "", true, false, false, ""))
                            {
                                // The user must pass checkAccess for this report key in the
                                // current company. If not, the reply is UNAUTHORIZED and nothing
                                // runs.
                                ASObject Err = new ASObject();
                                Err.Add("error", "You do not have the proper security rights to view this report");
                                appendError(Err);
                                APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json");
                                buildResponse();
                                return;
                            }

                            // Parameters for runAPIReport: the decrypted key, the inherited
                            // apiReportCFMaximum value, the prompt list built below, and
                            // useCalcCaption when it is set.
                            req.clearParams();
                            req.addParam("reportKey", reportKey);
                            req.addParam("apiReportCFMaximum", apiReportCFMaximum);


                            // Every query key except reportKey, compared case-insensitively,
                            // becomes a prompt. This includes keys such as output, fields and
                            // useCalcCaption, which also steer this handler, so the report
                            // receives them as prompts too.
                            ArrayList array = new ArrayList();
                            foreach (String key in request.QueryString)
                            {

                                if (key.ToLower() != "reportkey")
                                {
                                    ASObject array_item = new ASObject();
                                    // Keys containing CF_ keep their name exactly. Other keys have
                                    // underscores turned into spaces, so Start_Date becomes the
                                    // prompt name Start Date.
                                    array_item.Add("name", key.IndexOf("CF_", 0) >= 0 ? key : key.Replace("_", " "));
                                    array_item.Add("raw", request.QueryString[key]);

                                    // A value holding a pipe is a range: A|B gives parameter1 A
                                    // and parameter2 B. Without a pipe only parameter1 is set, and
                                    // any pieces after the second are dropped. raw keeps the
                                    // unsplit text.
                                    String[] parms = request.QueryString[key].Split('|');

                                    array_item.Add("parameter1", parms[0]);
                                    if (parms.Length > 1)
                                    {
                                        array_item.Add("parameter2", parms[1]);
                                    }
                                    array.Add(array_item);
                                    array_item = null;
                                }
                            }

                            // Prompts go as one ArrayList in the order the keys appear in the
                            // query string.
                            req.addParam("prompts", array);

                            // useCalcCaption is forwarded only when its value converts to true,
                            // and the original query text is what gets passed, not the converted
                            // boolean.
                            if (Convert.ToBoolean(u.OverrideBlank(request.QueryString["useCalcCaption"],false)))
                            {
                                req.addParam("useCalcCaption", request.QueryString["useCalcCaption"]);
                            }

                            // The report runs here. Its reply holds either an errors entry or a
                            // data object whose rawData (or rows) table is what the writers below
                            // consume.
                            var reportResp = rpt.runAPIReport(req,this);

                            //Needed for processing single call
                            ArrayList rptRet = null;
                            // Scratch values the writers fill through ref: the converted row list,
                            // the count of rows written, and the row cap.
                            Int64 counter = 0;
                            Int64 limit = 0;

                            //Check for errors in report processing
                            if (u.OverrideBlank(reportResp["errors"]).Length > 0)
                            {
                                // When the reply carries errors, the inherited errors list is
                                // replaced by the report's own list, not appended to, and the
                                // reply is BAD_REQUEST.
                                errors = (ArrayList)reportResp["errors"];
                                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                                buildResponse();

                            }
                            else
                            {
                                ASObject repDS = (ASObject)reportResp["data"];
                                if (repDS["rawData"] == null)
                                {
                                    // Some replies hold the table only under rows. Copying it to
                                    // rawData lets writeJson and writeCsv read a single key, and
                                    // an existing rawData is left untouched.
                                    repDS["rawData"] = repDS["rows"];
                                }
                                if (request.QueryString["output"] != null)
                                {
                                    if (request.QueryString["output"].Length > 0)
                                    {
                                        // Only the exact, case-sensitive value csv selects CSV. An
                                        // absent or empty output, and any other text including CSV
                                        // in capitals, gives JSON.
                                        if (request.QueryString["output"] == "csv")
                                        {
                                            writeCsv(reportResp, ref rptRet, ref counter, ref limit);
                                        }
                                        else
                                        {
                                            writeJson(reportResp, ref rptRet, ref counter, ref limit);
                                        }
                                    }
                                    else
                                    {
                                        writeJson(reportResp, ref rptRet, ref counter, ref limit);
                                    }
                                }
                                else
                                {
                                    writeJson(reportResp, ref rptRet, ref counter, ref limit);
                                }
                            }
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                    else
                    {
                        //Have no reportKey check to see if they entered a reportID
                        if (request.QueryString["reportID"] != null)
                        {
                            // reportID selects a named report whose options come from its own
                            // query keys. The value is matched ignoring case, and a value that
                            // matches no case writes nothing here.
                            switch (request.QueryString["reportID"].ToLower())
                            {
                                // Locals are declared per case because all switch sections share
                                // one scope in C#; that is why the other cases use prefixed names.
                                // getClientPandL returns either errors or a finished listing.
                                case "clientplm":
                                    ArrayList rptRet = null;
                                    Int64 counter = 0;
                                    Int64 limit = 0;
                                    ASObject results = getClientPandL();
                                    if (results["errors"] != null)
                                    {
                                        // The errors value is a single object holding the
                                        // pipe-joined message. It is wrapped in a one-element
                                        // array under error, and setupResponse is not called on
                                        // this path before buildResponse.
                                        var errorsList = new List<ASObject>();
                                        errorsList.Add((ASObject)results["errors"]);

                                        ASObject err = new ASObject();
                                        err.Add("error", errorsList.ToArray());
                                        appendError(err);
                                        buildResponse();

                                        return;
                                    }
                                    ASObject repDS = (ASObject)results["data"];
                                    // Unlike the reportKey path, rawData is overwritten with rows
                                    // unconditionally; the output choice then follows the same
                                    // csv-or-JSON rule.
                                    repDS["rawData"] = repDS["rows"];
                                    if (request.QueryString["output"] != null)
                                    {
                                        if (request.QueryString["output"].Length > 0)
                                        {
                                            if (request.QueryString["output"] == "csv")
                                            {
                                                writeCsv(results, ref rptRet, ref counter, ref limit);
                                            }
                                            else
                                            {
                                                writeJson(results, ref rptRet, ref counter, ref limit);
                                            }
                                        }
                                        else
                                        {
                                            writeJson(results, ref rptRet, ref counter, ref limit);
                                        }
                                    }
                                    else
                                    {
                                        writeJson(results, ref rptRet, ref counter, ref limit);
                                    }
                                    break;

                                // projectplm follows the clientplm flow with getProjectPandL; the
                                // prefixed local names avoid clashing with clientplm's locals in
                                // the shared switch scope.
                                case "projectplm":
                                    ArrayList projRptRet = null;
                                    Int64 projCounter = 0;
                                    Int64 projLimit = 0;
                                    ASObject projResults = getProjectPandL();
                                    if (projResults["errors"] != null)
                                    {
                                        var errorsList = new List<ASObject>();
                                        errorsList.Add((ASObject)projResults["errors"]);

                                        ASObject err = new ASObject();
                                        err.Add("error", errorsList.ToArray());
                                        appendError(err);
                                        buildResponse();

                                        return;
                                    }
                                    ASObject projRepDS = (ASObject)projResults["data"];
                                    projRepDS["rawData"] = projRepDS["rows"];
                                    if (request.QueryString["output"] != null)
                                    {
                                        if (request.QueryString["output"].Length > 0)
                                        {
                                            if (request.QueryString["output"] == "csv")
                                            {
                                                writeCsv(projResults, ref projRptRet, ref projCounter, ref projLimit);
                                            }
                                            else
                                            {
                                                writeJson(projResults, ref projRptRet, ref projCounter, ref projLimit);
                                            }
                                        }
                                        else
                                        {
                                            writeJson(projResults, ref projRptRet, ref projCounter, ref projLimit);
                                        }
                                    }
                                    else
                                    {
                                        writeJson(projResults, ref projRptRet, ref projCounter, ref projLimit);
                                    }
                                    break;
                                // getClientPandLDetail writes the JSON reply itself when its
                                // inputs are valid and returns an object without errors, so only
                                // the error case is handled here.
                                case "clientpld":
                                    ASObject clientPldResults = getClientPandLDetail();
                                    if (clientPldResults["errors"] != null)
                                    {
                                        var errorsList = new List<ASObject>();
                                        errorsList.Add((ASObject)clientPldResults["errors"]);

                                        ASObject err = new ASObject();
                                        err.Add("error", errorsList.ToArray());
                                        appendError(err);
                                        buildResponse();

                                        return;
                                    }
                                    break;
                                // Same contract as clientpld: getProjectPandLDetail writes the
                                // reply itself on success, and only its errors are handled here.
                                case "projectpld":
                                    ASObject projPldResults = getProjectPandLDetail();
                                    if (projPldResults["errors"] != null)
                                    {
                                        var errorsList = new List<ASObject>();
                                        errorsList.Add((ASObject)projPldResults["errors"]);

                                        ASObject err = new ASObject();
                                        err.Add("error", errorsList.ToArray());
                                        appendError(err);
                                        buildResponse();

                                        return;
                                    }
                                    break;
                                // Project budget analysis follows the clientplm flow: errors are
                                // wrapped and written, otherwise the rows table is copied to
                                // rawData and written by the output rule.
                                case "prjbudanal":
                                    ArrayList projbudRptRet = null;
                                    Int64 projbudCounter = 0;
                                    Int64 projbudLimit = 0;
                                    ASObject projbudResults = getProjectBudgetAnalysis();
                                    if (projbudResults["errors"] != null)
                                    {
                                        var errorsList = new List<ASObject>();
                                        errorsList.Add((ASObject)projbudResults["errors"]);

                                        ASObject err = new ASObject();
                                        err.Add("error", errorsList.ToArray());
                                        appendError(err);
                                        buildResponse();

                                        return;
                                    }
                                    ASObject projbudRepDS = (ASObject)projbudResults["data"];
                                    projbudRepDS["rawData"] = projbudRepDS["rows"];
                                    if (request.QueryString["output"] != null)
                                    {
                                        if (request.QueryString["output"].Length > 0)
                                        {
                                            if (request.QueryString["output"] == "csv")
                                            {
                                                writeCsv(projbudResults, ref projbudRptRet, ref projbudCounter, ref projbudLimit);
                                            }
                                            else
                                            {
                                                writeJson(projbudResults, ref projbudRptRet, ref projbudCounter, ref projbudLimit);
                                            }
                                        }
                                        else
                                        {
                                            writeJson(projbudResults, ref projbudRptRet, ref projbudCounter, ref projbudLimit);
                                        }
                                    }
                                    else
                                    {
                                        writeJson(projbudResults, ref projbudRptRet, ref projbudCounter, ref projbudLimit);
                                    }
                                    break;

                            }


                        }//End ReportID
                        else
                        {
                            //Have RptParams - for backwards compatibility
                            if (request.QueryString["linkKey"] != null)
                            {

                                // Saved-link path. The linkKey is URL-token decoded to bytes, read
                                // as UTF-8, passed to u.Decrypt and parsed with long.Parse as the
                                // key of a stored URL row. Text that does not parse throws
                                // FormatException, which the catch reports as an unknown error.
                                string linkKey = context.Request.QueryString["linkKey"];

                                byte[] encodedDataAsBytes = System.Web.HttpServerUtility.UrlTokenDecode(linkKey);
                                long ukey = long.Parse(u.Decrypt(System.Text.Encoding.UTF8.GetString(encodedDataAsBytes), true, true));
                                system.RemoveParameters(false);
                                system.AddParameter("@UrlKey", ukey, 0, 0);
                                // The stored row is looked up by that key. A null row leads to the
                                // 'report link is not valid' reply below.
                                DataRow r1 = system.ExecuteDataRow("sptUrlGet");

                                if (r1 != null)
                                {

                                    var parms = new ASObject();
                                    // ReportParms holds name:value pairs separated by ^, so
                                    // A:1^B:2 gives A→1 and B→2. A piece without a colon is
                                    // skipped and text after a second colon is dropped. ASObject
                                    // behaves as a hash table here, so a name repeated in the list
                                    // makes Add throw.
                                    foreach (String s in r1["ReportParms"].ToString().Split(new Char[] { '^' }))
                                    {
                                        var t = s.Split(new Char[] { ':' });
                                        if (t.Length >= 2)
                                            parms.Add(t[0], t[1]);

                                    }
                                    // A missing or non-numeric reportKey leaves reportKey at 0
                                    // through TryParse. The block below is then skipped and
                                    // nothing is written for that link.
                                    long.TryParse(Convert.ToString(parms["reportKey"]), out reportKey);
                                    if (reportKey != 0)
                                    {
                                        // The same view-rights check as the reportKey path,
                                        // applied to the key taken from the saved link.
                                        if (!r.checkAccess(companyKey, "tReport", reportKey, "", true, false, false, ""))
                                        {
                                            ASObject Err = new ASObject();
                                            Err.Add("error", "You do not have the proper security rights to view this report");
                                            appendError(Err);
                                            APIBase.setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED, 0, "application/json");
                                            buildResponse();
                                            return;
                                        }

                                        req.clearParams();
                                        req.addParam("reportKey", reportKey);
                                        req.addParam("apiReportCFMaximum", apiReportCFMaximum);


                                        // A List is used so Find can merge entries that belong to
                                        // one prompt. Date_1 and Date_2 both become the name Date
                                        // and end up as parameter1 and parameter2 of the same
                                        // object.
                                        var array = new List<ASObject>();
                                        foreach (DictionaryEntry key in parms)
                                        {

                                            // searchtext, in any case, becomes the request's
                                            // searchText parameter instead of a prompt.
                                            if (Convert.ToString(key.Key).ToLower() == "searchtext")
                                            {
                                                req.addParam("searchText", key.Value);
                                            }
                                            else if (Convert.ToString(key.Key).ToLower() != "reportkey")
                                            {
                                                ASObject array_item = new ASObject();
                                                var prompt = Convert.ToString(key.Key);
                                                // Same CF_ rule as the reportKey path: CF_ names are
                                                // kept and other names have underscores turned into
                                                // spaces.
                                                var adjValue = prompt.IndexOf("CF_", 0) >= 0 ? prompt : prompt.Replace("_", " ");
                                                // The last character is the parameter index. When it
                                                // is a digit, that digit and the character before it
                                                // are cut off, so "Date 1" (from Date_1) becomes
                                                // Date. A name without a trailing digit keeps its
                                                // full text.
                                                var paramIndex = adjValue.Substring(adjValue.Length - 1, 1);
                                                var existing = false;
                                                if (API.APIBase.IsNumeric(adjValue.Substring(adjValue.Length - 1)))
                                                {
                                                    adjValue = adjValue.Substring(0, adjValue.Length - 2);
                                                }
                                                array_item.Add("name", adjValue);
                                                array_item.Add("raw", key.Value);
                                                var adjustedValueLocal = adjValue;
                                                // An earlier prompt with the same trimmed name is
                                                // reused. The value is then added to that object,
                                                // and its raw keeps the text of whichever entry
                                                // created it.
                                                var loopItem = array.Find(a => Convert.ToString(a["name"]) == adjustedValueLocal);
                                                if (loopItem != null)
                                                {
                                                    array_item = loopItem;
                                                    existing = true;
                                                }

                                                // Index 2 fills parameter2. Index 1, any other digit
                                                // and any non-digit ending fill parameter1. Because
                                                // the target may be an existing object, two entries
                                                // that both fill parameter1 of one name (for example
                                                // Date and Date_1) make Add throw.
                                                switch (paramIndex)
                                                {
                                                    case "1":
                                                        array_item.Add("parameter1", key.Value);
                                                        break;
                                                    case "2":
                                                        array_item.Add("parameter2", key.Value);
                                                        break;
                                                    default:
                                                        array_item.Add("parameter1", key.Value);
                                                        break;
                                                }
                                                // A new prompt is kept only when its value is
                                                // non-empty; a merged prompt is already in the list.
                                                // If the first entry of a pair is empty, the second
                                                // creates the prompt on its own.
                                                if (key.Value.ToString().Length > 0 && !existing)
                                                {
                                                    array.Add(array_item);
                                                }
                                                array_item = null;
                                            }

                                        }
                                        // The List becomes an ArrayList to match the reportKey
                                        // path's prompt type. isLinkKey marks the run as coming
                                        // from a saved link.
                                        var prompts = new ArrayList(array);
                                        req.addParam("prompts", prompts);
                                        req.addParam("isLinkKey", true);
                                        var reportResp = rpt.runAPIReport(req, this);

                                        //Needed for processing single call
                                        ArrayList rptRet = null;
                                        Int64 counter = 0;
                                        Int64 limit = 0;


                                        //Check for errors in report processing
                                        if (u.OverrideBlank(reportResp["errors"]).Length > 0)
                                        {
                                            errors = (ArrayList)reportResp["errors"];
                                            APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                                            buildResponse();

                                        }
                                        else
                                        {

                                            // Saved links always answer in CSV, with underscores
                                            // in column headers shown as spaces; the output query
                                            // value is not consulted on this path.
                                            writeCsv(reportResp, ref rptRet, ref counter, ref limit, true);


                                        }//end run report processing


                                    }


                                }
                                else
                                {
                                    // The link decoded but matched no stored row. The error object
                                    // (logid, event, errors) is serialized straight to the
                                    // response instead of going through buildResponse.
                                    ASObject Err = new ASObject();
                                    Err.Add("error", "The report link is not valid");
                                    appendError(Err);
                                    ASObject err = new ASObject();
                                    err.Add("logid", guid);
                                    err.Add("event", myEvent);
                                    err.Add("errors", errors.ToArray());
                                    APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                                    response.Write(jsonSer.SerializeASObject(err, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));
                                    return;

                                }


                            }//End Has RptParams
                            else
                            {
                                // No reportKey, reportID or linkKey: the reply is BAD_REQUEST,
                                // written directly in the same logid/event/errors shape.
                                ASObject Err = new ASObject();
                                Err.Add("error", "A reportKey is required");
                                appendError(Err);
                                ASObject err = new ASObject();
                                err.Add("logid", guid);
                                err.Add("event", myEvent);
                                err.Add("errors", errors.ToArray());
                                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                                response.Write(jsonSer.SerializeASObject(err, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));
                                return;
                            }
                        }//End Legacy
                    }
                    //End - Make sure not the reports listing api
                }
                else
                {
                    errors.Add("-504");
                }


            }
            catch (Exception e)
            {
                // Exceptions are told apart by exact message text. A failure whose message differs
                // in wording, such as a localized framework message, drops to the unknown-error
                // branch.
                if (e.Message == "Invalid length for a Base-64 char array or string.")
                {
                    ASObject Err = new ASObject();
                    Err.Add("error", "The reportKey is invalid");
                    appendError(Err);

                    ASObject err = new ASObject();
                    err.Add("logid", guid);
                    err.Add("event", myEvent);
                    err.Add("errors", errors.ToArray());
                    APIBase.setupResponse(context, APIBase.StatusCodes.NOT_FOUND, 0, "application/json"); //This is really Not Found not internal server error.
                    response.Write(jsonSer.SerializeASObject(err, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));
                    return;

                }
                else if (e.Message == "Parameter1 is not a valid date" || e.Message == "Parameter2 is not a valid date")
                {
                    // These two date messages come from the report run and are passed back
                    // verbatim with BAD_REQUEST.
                    ASObject Err = new ASObject();
                    Err.Add("error", e.Message);
                    appendError(Err);

                    ASObject err = new ASObject();
                    err.Add("logid", guid);
                    err.Add("event", myEvent);
                    err.Add("errors", errors.ToArray());
                    APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                    response.Write(jsonSer.SerializeASObject(err, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));
                    return;

                }
                else
                {
                    // Any other failure is appended with INTERNAL_SERVER_ERROR and no
                    // buildResponse call follows in this method. Rows a writer had already flushed
                    // before the failure have already been sent.
                    appendError("Unknown error: " + e.Message, "", 0, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
                }

            }
            finally
            {
                //nothing
            }
        }
        /// <summary>
        /// Writes the report rows as JSON shaped
        /// {"event":"","logid":...,"data":{"report":[row,...]}}, serializing and writing one row at
        /// a time. Columns are first pruned by the report's hide list, which the caller's fields
        /// value can unhide. The remaining apiFields columns are renamed by formatName, and the
        /// number of rows is capped by dw.getReportApiLimit. rpt, counter and limit are ref so the
        /// caller's locals show what was written. Nothing is written when the data has no rawData
        /// table.
        /// </summary>
        private void writeJson(ASObject reportResp, ref ArrayList rpt, ref Int64 counter, ref Int64 limit)
        {
            ASObject repDS = (ASObject)reportResp["data"];

            if (repDS["rawData"] != null)
            {
                // hideFields is the report's comma-separated list of column names to drop.
                String hidden = u.OverrideBlank(repDS["hideFields"], string.Empty);

                ArrayList fields = null;
                // fields lets the caller unhide columns. It is pipe-separated and compared
                // lowercase, and only names also in the report's apiFields count. With hideFields
                // Cost,Margin, apiFields cost,margin and fields=cost, hidden ends as Margin.
                if (u.OverrideBlank(request.QueryString["fields"]).Length > 0)
                {
                    var repApiFields = Convert.ToString(repDS["apiFields"]).ToLower().Split(',');
                    var reqFields = request.QueryString["fields"].ToLower().Split('|');

                    fields = new ArrayList(repApiFields);

                    System.Collections.Hashtable hides = new System.Collections.Hashtable();
                    var splitHidden = hidden.Split(',');
                    foreach (string h in splitHidden)
                    {
                        // Keys are lowercased to match the lowercased requested names, while the
                        // value keeps the original spelling for the final list. A hide name
                        // repeated in any casing makes Hashtable.Add throw.
                        hides.Add(h.ToLower(), h);
                    }
                    foreach (string f in reqFields)
                    {
                        if (fields.Contains(f))
                        {
                            hides.Remove(f);
                        }
                    }

                    String[] commaList = new String[hides.Count];
                    // The remaining original-case names are joined with commas; the order follows
                    // the hashtable's values, which is not the hideFields order.
                    hides.Values.CopyTo(commaList, 0);
                    hidden = string.Join(",",commaList);

                }

                System.Data.DataTable rptTable = (System.Data.DataTable)repDS["rawData"];

                // The table is pruned in place by u.removeTableColumns using the final hide list.
                u.removeTableColumns(ref rptTable, hidden);

                if (fields != null)
                {
                    // Every apiFields column still in the table is renamed, not only the requested
                    // ones. Columns.Contains and the name indexer ignore case, so the lowercased
                    // apiFields names still find mixed-case columns.
                    for (int i = 0; i <= fields.Count - 1; i++)
                    {
                        if (rptTable.Columns.Contains(Convert.ToString(fields[i])))
                        {
                            var ord = rptTable.Columns[Convert.ToString(fields[i])].Ordinal;

                            // formatName inserts an underscore before each capital after the first
                            // character, so AccountName becomes Account_Name.
                            System.Text.RegularExpressions.Regex rExp = new System.Text.RegularExpressions.Regex("[A-Z]");
                            System.Text.RegularExpressions.MatchEvaluator myEval = new System.Text.RegularExpressions.MatchEvaluator(formatName);
                            String repVal = rExp.Replace(rptTable.Columns[ord].ColumnName, myEval);

                            rptTable.Columns[ord].ColumnName = repVal;
                        }
                    }

                }

                // The row cap comes from dw.getReportApiLimit, given the column count after
                // pruning and the inherited apiReportLimit.
                limit = dw.getReportApiLimit(rptTable.Columns.Count, apiReportLimit);


                // Rows are converted to ASObjects so the serializer's date format applies to each
                // value.
                rpt = getArrayListFromDataTable(rptTable, null, null);

                APIBase.setupResponse(context, APIBase.StatusCodes.OK, 0, "application/json");

                // The envelope is written by hand and rows are appended one by one, so the whole
                // array is never built as one string. The closing ]}} must match these three
                // openings.
                response.Write("{\"event\":\"\",");
                response.Write("\"logid\":\"" + guid + "\",");
                response.Write("\"data\": {");

                response.Write("\"report\":[");

                foreach (ASObject r in rpt)
                {
                    // counter is 0 only before the first row, so a comma goes between rows and
                    // never before the first.
                    if (counter > 0)
                    {
                        response.Write(",");
                    }
                    response.Write(jsonSer.SerializeASObject(r, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));

                    //Increment
                    counter += 1;
                    // Stops after limit rows: a limit of 3 writes rows 1 to 3 and then breaks.
                    // counter is at least 1 when compared, so a limit of 0 or less never matches
                    // and every row is written.
                    if (counter == limit)
                    {
                        break;
                    }
                }

                response.Write("]}}");
                // The body is flushed before completion is logged.
                response.Flush();
                log("complete", "", true);
            }//End rawData returned events



        }
        /// <summary>
        /// Writes the same pruned and renamed table as writeJson, but as CSV. The first line is the
        /// column names joined by commas, and the body comes from generateExportCsv. cleanHeaders
        /// shows underscores in header names as spaces; the saved-link path uses it. rpt and limit
        /// are set for the caller as in writeJson. Nothing is written when the data has no rawData
        /// table.
        /// </summary>
        private void writeCsv(ASObject reportResp, ref ArrayList rpt, ref Int64 counter, ref Int64 limit, Boolean cleanHeaders = false)
        {
            System.Text.StringBuilder csvString = new System.Text.StringBuilder();
            var seperator = ",";

            ASObject repDS = (ASObject)reportResp["data"];

            if (repDS["rawData"] != null)
            {
                String hidden = u.OverrideBlank(repDS["hideFields"], string.Empty);

                ArrayList fields = null;
                if (u.OverrideBlank(request.QueryString["fields"]).Length > 0)
                {
                    // Same unhide logic as writeJson: hideFields names lose their entry when the
                    // caller's pipe-separated fields list names them and apiFields lists them.
                    var repApiFields = Convert.ToString(repDS["apiFields"]).ToLower().Split(',');
                    var reqFields = request.QueryString["fields"].ToLower().Split('|');
                    fields = new ArrayList(repApiFields);

                    System.Collections.Hashtable hides = new System.Collections.Hashtable();
                    var splitHidden = hidden.Split(',');
                    foreach (string h in splitHidden)
                    {

                        // Lowercase keys match the lowercased request; a repeated hide name in any
                        // casing makes Add throw.
                        hides.Add(h.ToLower(), h);

                    }
                    foreach (string f in reqFields)
                    {
                        if (fields.Contains(f))
                        {

                            hides.Remove(f);

                        }
                    }

                    String[] commaList = new String[hides.Count];
                    hides.Values.CopyTo(commaList, 0);
                    hidden = string.Join(",", commaList);

                }

                System.Data.DataTable rptTable = (System.Data.DataTable)repDS["rawData"];

                // The table is pruned in place before the header line is built, so hidden columns
                // never reach the CSV.
                u.removeTableColumns(ref rptTable, hidden);

                if (fields != null)
                {
                    // Renames every remaining apiFields column with formatName, as writeJson does;
                    // column lookups ignore case.
                    for (int i = 0; i <= fields.Count - 1; i++)
                    {
                        if (rptTable.Columns.Contains(Convert.ToString(fields[i])))
                        {
                            var ord = rptTable.Columns[Convert.ToString(fields[i])].Ordinal;

                            System.Text.RegularExpressions.Regex rExp = new System.Text.RegularExpressions.Regex("[A-Z]");
                            System.Text.RegularExpressions.MatchEvaluator myEval = new System.Text.RegularExpressions.MatchEvaluator(formatName);
                            String repVal = rExp.Replace(rptTable.Columns[ord].ColumnName, myEval);

                            rptTable.Columns[ord].ColumnName = repVal;
                        }
                    }

                }

                limit = dw.getReportApiLimit(rptTable.Columns.Count, apiReportLimit);
                rpt = getArrayListFromDataTable(rptTable, null, null);

                APIBase.setupResponse(context, APIBase.StatusCodes.OK, 0, "application/json");

                foreach (DataColumn dc in rptTable.Columns)
                {
                    // Each name is followed by the separator, and the final one is removed below.
                    // With no columns left the buffer is empty and that Remove call throws.
                    csvString.Append(cleanHeaders ? dc.ColumnName.Replace("_", " ") : dc.ColumnName);
                    csvString.Append(seperator);
                }

                //remove last ","
                csvString.Remove(csvString.Length - 1, 1);

                MELVOTRO.Modules.Admin.Import import = new MELVOTRO.Modules.Admin.Import();

                // generateExportCsv receives the table and the header buffer by ref and returns
                // the full text that is written.
                var stringData = import.generateExportCsv(rptTable, ref csvString);


                response.Write(stringData);
                response.Flush();

                log("complete", "", true);
            }//End rawData returned events



        }

        /// <summary>
        /// Regex evaluator for the column renaming. A capital at index 0 is kept as is; any later
        /// capital gets a leading underscore. Each capital is matched separately, so GLAccount
        /// becomes G_L_Account.
        /// </summary>
        public string formatName(System.Text.RegularExpressions.Match m)
        {
            if (m.Index > 0)
            {
                return "_" + m.ToString();
            }
            else
            {
                return m.ToString();
            }

        }
        /// <summary>
        /// Runs one standard financial report from a posted body. parms["array"] must hold exactly
        /// one item naming a reportId of TB, BS or PL in any case, with criteria either under
        /// searchCriteria or on the item itself, and optional displayOptions. The result goes into
        /// the inherited data object under success. buildResponse in the finally block writes the
        /// reply on every path, including the early error returns.
        /// </summary>
        public override void postHandler()
        {
            //Report Manager
            var rpt = new GALTEVIO.Reports.Framework.Platinum.ReportingManager();
            //Request Object to Run Report
            var req = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            var r = new GALTEVIO.Framework.Rights(userKey, companyKey);

            try
            {


                // Logs the HTTP method on entry.
                log("Inside post handler", context.Request.HttpMethod);

                ASObject reportResults = new ASObject();


                // More than one item is refused with TOO_MANY_REQUESTS, and an empty array with
                // BAD_REQUEST. The return still runs the finally block, so buildResponse writes
                // these errors. The -500 and -501 codes are looked up by responseErrors.
                if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 1))
                {
                    reportResults.Clear();
                    reportResults.Add("error", responseErrors(Convert.ToInt32("-500"), "reports"));
                    appendError(reportResults);
                    APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                    return;
                }
                if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
                {
                    reportResults.Clear();
                    reportResults.Add("error", responseErrors(Convert.ToInt32("-501"), "reports"));
                    appendError(reportResults);
                    APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                    return;
                }
                // The checks above allow exactly one element, so this loop body runs once and
                // data.Add("success", ...) cannot collide with an earlier entry.
                foreach (ASObject rp in (IEnumerable)parms["array"])
                {
                    reportResults.Clear();

                    req.clearParams();

                    // reportId is upper-cased so tb, Tb and TB all match the TrialBalance
                    // constant.
                    string rptId = rp["reportId"].ToString().ToUpper();
                    // Criteria are read from searchCriteria when present, otherwise from the item
                    // itself; the BS and PL cases repeat the same fallback.
                    if (rp["searchCriteria"] != null)
                    {

                        // Only the TB case sends req to a report. GetBalanceSheet and
                        // GetProfitAndLoss build their own request objects, so the parameters
                        // added here do not reach BS or PL.
                        addSearchDisplayOptions(rptId, req, (ASObject)rp["searchCriteria"]);

                    }
                    else
                    {
                        addSearchDisplayOptions(rptId, req, rp);

                    }
                    switch (rptId)
                    {
                        case TrialBalance:
                            ASObject searchOpts;
                            // displayOptions is optional; an empty ASObject lets the option
                            // lookups below run without a null check.
                            if (rp["displayOptions"] != null)
                            {
                                searchOpts = (ASObject)rp["displayOptions"];
                            }
                            else
                            {
                                searchOpts = new ASObject();
                            }
                            var target = new GALTEVIO.Reports.StandardReports.FinancialTrialBalance();
                            String hideZero;
                            String cashBasisOption;
                            // Both options are sent as text flags, with "0" passed to
                            // u.OverrideBlank as the second argument.
                            hideZero = u.OverrideBlank(searchOpts["hideZero"], "0");
                            cashBasisOption = u.OverrideBlank(searchOpts["cashBasis"], "0");

                            req.addParam("HideZero", hideZero);
                            req.addParam("CashBasis", cashBasisOption);
                            // getData receives the request built by addSearchDisplayOptions plus
                            // the two flags, and its data.table holds the trial balance rows.
                            reportResults = target.getData(req);

                            ASObject reportData = (ASObject)reportResults["data"];

                            // The trial balance table is turned into a list of row objects before
                            // it is stored under success.
                            data.Add("success", getArrayListFromDataTable((System.Data.DataTable)reportData["table"], null, null));


                            break;

                        case BalanceSheet:
                            // The balance sheet reads balanceDate, key lists (glCompanies,
                            // classKeys) and name strings (glCompaniesString, classString);
                            // GetBalanceSheet resolves the names and merges their keys with the
                            // given ones.
                            ASObject bsCriteria = rp["searchCriteria"] != null ? (ASObject)rp["searchCriteria"] : rp;
                            ASObject options = rp["displayOptions"] != null ? (ASObject)rp["displayOptions"] : new ASObject();
                            String BalanceDate = Convert.ToString(bsCriteria["balanceDate"]);
                            String GLCompanyString = u.OverrideBlank(bsCriteria["glCompaniesString"]);
                            String GLCompanyKeys = u.OverrideBlank(bsCriteria["glCompanies"]);
                            String ClassString = u.OverrideBlank(bsCriteria["classString"]);
                            String ClassKeys = u.OverrideBlank(bsCriteria["classKeys"]);
                            // DisplayMode picks the layout inside GetBalanceSheet: SingleRange,
                            // Comparative (which needs comparativeBalanceDate) or Monthly (which
                            // needs endDateList).
                            String DisplayMode = u.OverrideBlank(bsCriteria["displayMode"], "SingleRange");
                            String ComparativeBalanceDate = u.OverrideBlank(bsCriteria["comparativeBalanceDate"]);
                            String StartDateList = u.OverrideBlank(bsCriteria["startDateList"]);
                            String EndDateList = u.OverrideBlank(bsCriteria["endDateList"]);
                            String ZeroAccounts = u.OverrideBlank(options["hideZeroAccounts"], "0");
                            String CashBasis = u.OverrideBlank(options["useCashBasis"], "0");
                            String SubAccounts = u.OverrideBlank(options["hideSubAccounts"], "0");
                            String ShowGLAccountNumber = u.OverrideBlank(options["showGLAccountNumber"], "1");


                            var c = new ASObject();
                            // GLCompanyKeys goes by ref and comes back as the merged
                            // pipe-separated key list.
                            c = GetBalanceSheet(BalanceDate, GLCompanyString, ref GLCompanyKeys, ClassString, ClassKeys, ZeroAccounts, SubAccounts, CashBasis, DisplayMode, ShowGLAccountNumber, ComparativeBalanceDate, StartDateList, EndDateList);
                            data.Add("success", c);
                            break;

                        case ProfitAndLoss:

                            // P&L criteria: the date range, key lists and matching name strings
                            // for GL company, office, class and department, plus the display mode,
                            // the one-column-per choice, date lists for multi-column modes and the
                            // budget choice.
                            ASObject plCriteria = rp["searchCriteria"] != null ? (ASObject)rp["searchCriteria"] : rp;
                            ASObject displayOptions = rp["displayOptions"] != null ? (ASObject)rp["displayOptions"] : new ASObject();
                            String startDate = u.OverrideBlank(plCriteria["startDate"]);
                            String endDate = u.OverrideBlank(plCriteria["endDate"]);
                            String gLCompanyString = u.OverrideBlank(plCriteria["gLCompanyString"]);
                            String gLCompanyKeys = u.OverrideBlank(plCriteria["gLCompanyKeys"]);
                            String officeString = u.OverrideBlank(plCriteria["officeString"]);
                            String officeKeys = u.OverrideBlank(plCriteria["officeKeys"]);
                            String classString = u.OverrideBlank(plCriteria["classString"]);
                            String classKeys = u.OverrideBlank(plCriteria["classKeys"]);
                            String departmentString = u.OverrideBlank(plCriteria["departmentString"]);
                            String departmentKeys = u.OverrideBlank(plCriteria["departmentKeys"]);
                            String displayMode = u.OverrideBlank(plCriteria["displayMode"]);
                            String oneColumnPer = u.OverrideBlank(plCriteria["oneColumnPer"]);
                            String startDateList = u.OverrideBlank(plCriteria["startDateList"]);
                            String endDateList = u.OverrideBlank(plCriteria["endDateList"]);
                            String budgetMonth = u.OverrideBlank(plCriteria["budgetMonth"]);
                            String budgetYear = u.OverrideBlank(plCriteria["budgetYear"]);
                            String gLBudgetKey = u.OverrideBlank(plCriteria["gLBudgetKey"]);

                            String CashBasisLegacy = "0";
                            if (Convert.ToBoolean(u.OverrideBlank(Convert.ToString(displayOptions["basis"]) == "0")))
                            {
                                CashBasisLegacy = "1";
                            }

                            String cashBasis = u.OverrideBlank(displayOptions["cashBasisLegacy"]);
                            String hideZeroAccounts = u.OverrideBlank(displayOptions["hideZeroAccounts"]);
                            String hideSubAccounts = u.OverrideBlank(displayOptions["hideSubAccounts"]);
                            String showGLAccountNumber = u.OverrideBlank(displayOptions["showGLAccountNumber"]);
                            String showEBITDA = u.OverrideBlank("showEBITDA");
                            String pctCalc = u.OverrideBlank("pctCalc");

                            // The arguments are positional and nearly all are strings, so their
                            // order must follow the GetProfitAndLoss signature exactly; the
                            // compiler cannot catch a misplaced string.
                            var outcome = GetProfitAndLoss(startDate, endDate, gLCompanyString, ref gLCompanyKeys, officeString, officeKeys, classString, classKeys, departmentString, departmentKeys, displayMode, oneColumnPer, CashBasisLegacy, cashBasis, hideZeroAccounts, hideSubAccounts, startDateList, endDateList, budgetMonth, budgetYear, gLBudgetKey);

                            data.Add("success", outcome);
                            break;

                    }
                }//end for each



            }
            catch (Exception e)
            {

                // Any failure is recorded as an unknown error with INTERNAL_SERVER_ERROR. This
                // includes a missing reportId, a criteria value that is not an object, or a report
                // exception. finally still writes the reply.
                appendError("Unknown error: " + e.Message, "", 0, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);

            }

            finally
            {

                buildResponse();
            }
        }





        /// <summary>
        /// Empty body: a PUT on this endpoint writes no reply from this class.
        /// </summary>
        public override void putHandler()
        {

        }


        /// <summary>
        /// Flattens one report-tree node into dt rows, depth first, with children written before
        /// their parent. A category Income with child Fees is written as Fees (Parent Income) and
        /// then Income (Parent being the caller's label, empty at the top). Type is Summary for
        /// category nodes, Total for total nodes and Detail otherwise. runMode and includeYTD
        /// decide which amount, pct and diff columns are filled. Category nodes read the
        /// categoryTotalN, categoryPctN and categoryDiff fields, other nodes amountN, pctN and
        /// diff. Returns the same table it was given.
        /// </summary>
        private System.Data.DataTable getNode(System.Data.DataTable dt, ASObject dataNode, int runMode, int numColumns, String parent = "", bool sumSubTotals = false, bool includeYTD = false)
        {
            if (dataNode["children"] != null)
            {
                if (((ArrayList)dataNode["children"]).Count > 0)
                {
                    foreach (ASObject n in (ArrayList)dataNode["children"])
                    {
                        // Children get this node's label as their Parent value, which links the
                        // flat rows back into the tree.
                        getNode(dt, n, runMode, numColumns, Convert.ToString(dataNode["label"]), sumSubTotals, includeYTD);
                    }
                }
            }

            System.Data.DataRow dr = dt.NewRow();
            dr["NodeKey"] = dataNode["nodeKey"];
            dr["Parent"] = parent;
            // category takes precedence over total when a node has both set.
            if (Convert.ToBoolean(u.OverrideBlank(dataNode["category"], false)))
            {
                dr["Type"] = "Summary";
            }
            else
            {
                if (Convert.ToBoolean(u.OverrideBlank(dataNode["total"], false)))
                {
                    dr["Type"] = "Total";
                }
                else
                {

                    dr["Type"] = "Detail";
                }
            }

            // The label column name is lowercase, so the column definitions must supply a field
            // named exactly label.
            dr["label"] = dataNode["label"];
            // Mode 1 without year-to-date fills one amount and one percent. Mode 1 with
            // year-to-date uses the two-range layout below, so it also writes amount2, pct2, diff
            // and diffPct.
            if (runMode == 1 && !includeYTD)
            {
                if (Convert.ToBoolean(u.OverrideBlank(dataNode["category"], false)))
                {
                    // Amounts are rounded to two decimals. Math.Round on decimals rounds halves to
                    // even, so 2.345 gives 2.34 and 2.355 gives 2.36. Convert.ToDecimal turns a
                    // missing (null) field into 0.
                    dr["amount1"] = Math.Round(Convert.ToDecimal(dataNode["categoryTotal1"]), 2);
                    dr["pct1"] = dataNode["categoryPct1"];
                }
                else
                {

                    dr["amount1"] = Math.Round(Convert.ToDecimal(dataNode["amount1"]), 2);
                    dr["pct1"] = dataNode["pct1"];
                }

            }
            else if (runMode == 2 || runMode == 1 && includeYTD)
            {
                if (Convert.ToBoolean(u.OverrideBlank(dataNode["category"], false)))
                {

                    dr["amount1"] = Math.Round(Convert.ToDecimal(dataNode["categoryTotal1"]), 2);
                    dr["pct1"] = dataNode["categoryPct1"];
                    dr["amount2"] = Math.Round(Convert.ToDecimal(dataNode["categoryTotal2"]), 2);
                    dr["pct2"] = dataNode["categoryPct2"];
                    dr["diff"] = Math.Round(Convert.ToDecimal(dataNode["categoryDiff"]), 2);
                    dr["diffPct"] = dataNode["categoryDiffPct"];

                }
                else
                {
                    dr["amount1"] = Math.Round(Convert.ToDecimal(dataNode["amount1"]), 2);
                    dr["pct1"] = dataNode["pct1"];
                    dr["amount2"] = Math.Round(Convert.ToDecimal(dataNode["amount2"]), 2);
                    dr["pct2"] = dataNode["pct2"];
                    // For non-category rows here, diff and diffPct go through u.OverrideBlank with
                    // 0 as the second argument, unlike the category branch and mode 4.
                    dr["diff"] = Math.Round(Convert.ToDecimal(u.OverrideBlank(dataNode["diff"], 0)), 2);
                    dr["diffPct"] = u.OverrideBlank(dataNode["diffPct"], 0);
                }
            }
            else if (runMode == 3)
            {
                // Mode 3 fills amount1..amountN and pct1..pctN with N = numColumns; numColumns 12
                // writes twelve pairs.
                for (int i = 1; i <= numColumns; i++)
                {
                    if (Convert.ToBoolean(u.OverrideBlank(dataNode["category"], false)))
                    {

                        dr["amount" + i] = Math.Round(Convert.ToDecimal(dataNode["categoryTotal" + i]), 2);
                        dr["pct" + i] = dataNode["categoryPct" + i];

                    }
                    else
                    {

                        dr["amount" + i] = Math.Round(Convert.ToDecimal(dataNode["amount" + i]), 2);
                        dr["pct" + i] = dataNode["pct" + i];

                    }

                }
            }
            else if (runMode == 4)
            {

                if (Convert.ToBoolean(u.OverrideBlank(dataNode["category"], false)))
                {

                    dr["amount1"] = Math.Round(Convert.ToDecimal(dataNode["categoryTotal1"]), 2);
                    dr["pct1"] = dataNode["categoryPct1"];
                    dr["amount2"] = Math.Round(Convert.ToDecimal(dataNode["categoryTotal2"]), 2);
                    dr["pct2"] = dataNode["categoryPct2"];
                    dr["diff"] = Math.Round(Convert.ToDecimal(dataNode["categoryDiff"]), 2);
                    dr["diffPct"] = dataNode["categoryDiffPct"];

                }
                else
                {

                    dr["amount1"] = Math.Round(Convert.ToDecimal(dataNode["amount1"]), 2);
                    dr["pct1"] = dataNode["pct1"];
                    dr["amount2"] = Math.Round(Convert.ToDecimal(dataNode["amount2"]), 2);
                    dr["pct2"] = dataNode["pct2"];
                    dr["diff"] = Math.Round(Convert.ToDecimal(dataNode["diff"]), 2);
                    dr["diffPct"] = dataNode["diffPct"];

                }

            }
            else if (runMode == 6)
            {
                // Mode 6 pairs actual column i with the budget stored twelve columns later: for i
                // = 1 the budget comes from amount13 (or categoryTotal13), for i = 12 from
                // amount24. The budgetN target columns are the ones
                // buildClientPAndLDetailDataTable renamed from amount13 and up. Budget values are
                // copied without rounding, unlike amount and diff.
                for (int i = 1; i <= numColumns; i++)
                {
                    if (Convert.ToBoolean(u.OverrideBlank(dataNode["category"], false)))
                    {

                        dr["amount" + i] = Math.Round(Convert.ToDecimal(dataNode["categoryTotal" + i]), 2);
                        dr["budget" + i] = dataNode["categoryTotal" + (i + 12)];
                        dr["diff" + i] = Math.Round(Convert.ToDecimal(dataNode["categoryDiff" + i]), 2);

                    }
                    else
                    {

                        dr["amount" + i] = Math.Round(Convert.ToDecimal(dataNode["amount" + i]), 2);
                        dr["budget" + i] = dataNode["amount" + (i + 12)];
                        dr["diff" + i] = Math.Round(Convert.ToDecimal(dataNode["diff" + i]), 2);
                    }

                }

            }

            // The row for this node is added only after all of its descendants, which is what puts
            // totals below their details.
            dt.Rows.Add(dr);
            return dt;
        }
        /// <summary>
        /// Builds the client detail table: fixed NodeKey, Parent and Type columns, then one text
        /// column per column definition. The first row is a header row holding the definition
        /// labels, and the tree rows follow in getNode order. In run mode 6, definition fields
        /// amount13 and above become budget1, budget2 and so on (amount13 → budget1, amount24 →
        /// budget12). getNode writes each month's budget into those columns beside the actual.
        /// </summary>
        private System.Data.DataTable buildClientPAndLDetailDataTable(ArrayList columnDefinitions, Array PLTree, int numColumns, int runMode, bool sumSubTotals)
        {
            System.Data.DataTable results = new System.Data.DataTable();
            results.Columns.Add("NodeKey", System.Type.GetType("System.String"));
            results.Columns.Add("Parent", System.Type.GetType("System.String"));
            results.Columns.Add("Type", System.Type.GetType("System.String"));

            foreach (ASObject cd in columnDefinitions)
            {
                String cdField = Convert.ToString(cd["field"]);
                // The length test guards Substring: a field shorter than six characters is
                // compared whole. After the amount prefix the rest must parse as a 16-bit number,
                // so in mode 6 a field such as amountTotal makes Convert.ToInt16 throw.
                if (runMode == 6 && (cdField.Length >= 6 ? cdField.Substring(0, 6) : cdField) == "amount")
                {
                    Int16 colId = 0;
                    colId = Convert.ToInt16(cdField.Substring(6));
                    if (colId > 12)
                    {
                        results.Columns.Add("budget" + (colId - 12).ToString(), System.Type.GetType("System.String"));
                        continue;
                    }
                }

                // Every column is typed as String, so numbers from getNode are stored as text in
                // this table.
                results.Columns.Add(cdField, System.Type.GetType("System.String"));
            }

            // The header row uses the literal names for the fixed columns and each definition's
            // label for the rest, with the same mode 6 renaming so labels land in the budgetN
            // columns.
            System.Data.DataRow dr = results.NewRow();
            dr["NodeKey"] = "NodeKey";
            dr["Parent"] = "Parent";
            dr["Type"] = "Type";
            foreach (ASObject cd in columnDefinitions)
            {
                String cdField = Convert.ToString(cd["field"]);
                if (runMode == 6 && (cdField.Length >= 6 ? cdField.Substring(0, 6) : cdField) == "amount")
                {
                    Int16 colId = 0;
                    colId = Convert.ToInt16(cdField.Substring(6));
                    if (colId > 12)
                    {
                        dr["budget" + (colId - 12).ToString()] = cd["label"];
                        continue;
                    }
                }

                dr[cdField] = cd["label"];
            }
            results.Rows.Add(dr);

            int i = 0;
            // Each top-level node starts with an empty parent name, and includeYTD is false for
            // the client report.
            foreach (ASObject n in PLTree)
            {
                results = getNode(results, n, runMode, numColumns, "", sumSubTotals, false);
                i++;
            }


            return results;
        }
        /// <summary>
        /// Same layout as the client builder without the mode 6 renaming: fixed NodeKey, Parent and
        /// Type text columns, one text column per definition field, a header row of labels, then
        /// the flattened tree. includeYTD is passed through so that in run mode 1 getNode fills the
        /// two-range columns.
        /// </summary>
        private System.Data.DataTable buildProjectPAndLDetailDataTable(ArrayList columnDefinitions, Array PLTree, int numColumns, int runMode, bool sumSubTotals, bool includeYTD)
        {
            System.Data.DataTable results = new System.Data.DataTable();
            results.Columns.Add("NodeKey", System.Type.GetType("System.String"));
            results.Columns.Add("Parent", System.Type.GetType("System.String"));
            results.Columns.Add("Type", System.Type.GetType("System.String"));

            foreach (ASObject cd in columnDefinitions)
            {
                results.Columns.Add(Convert.ToString(cd["field"]), System.Type.GetType("System.String"));
            }

            System.Data.DataRow dr = results.NewRow();
            dr["NodeKey"] = "NodeKey";
            dr["Parent"] = "Parent";
            dr["Type"] = "Type";

            foreach (ASObject cd in columnDefinitions)
            {
                // Header labels are placed by the definition's field name, so a field appearing
                // twice in columnDefinitions would already have failed at Columns.Add.
                dr[Convert.ToString(cd["field"])] = cd["label"];
            }
            results.Rows.Add(dr);

            int i = 0;
            // Each top-level node is flattened with an empty parent and the caller's includeYTD.
            foreach (ASObject n in PLTree)
            {
                results = getNode(results, n, runMode, numColumns, "", sumSubTotals, includeYTD);
                i++;
            }


            return results;
        }

        /// <summary>
        /// Adds report-specific search parameters to the shared request. TB gets AsOfDate, GL
        /// company and class keys resolved from pipe-separated names, IsPlatinum true and an empty
        /// RevalueRates list. BS gets BalanceDate, RunMode 1 and RevalueRates. PL gets its start
        /// and end dates both plain and as Single* copies, with Range 1. Any other rptId adds
        /// nothing.
        /// </summary>
        private void addSearchDisplayOptions(string rptId, GALTEVIO.Framework.RemoteObjectRequest rpt, ASObject item)
        {

            switch (rptId)
            {
                case TrialBalance:

                    // The trial balance reads asOfDate, glCompanies and class from the item;
                    // glCompanies and class are names, not keys.
                    rpt.addParam("AsOfDate", u.OverrideBlank(item["asOfDate"]));
                    rpt.addParam("GLCompanyKeys", getGLCompanyKeys(u.OverrideBlank(item["glCompanies"])));
                    rpt.addParam("ClassKeys", getClassKeys(u.OverrideBlank(item["class"])));
                    rpt.addParam("IsPlatinum", true);
                    rpt.addParam("RevalueRates", new String[] { });
                    break;
                case BalanceSheet:
                    rpt.addParam("BalanceDate", u.OverrideBlank(item["balanceDate"]));
                    rpt.addParam("RevalueRates", new String[] { });
                    rpt.addParam("RunMode", 1);
                    break;
                case ProfitAndLoss:
                    rpt.addParam("StartDate", u.OverrideBlank(item["startDate"]));
                    rpt.addParam("EndDate", u.OverrideBlank(item["endDate"]));
                    rpt.addParam("Range", 1);
                    rpt.addParam("SingleStartDate", u.OverrideBlank(item["startDate"]));
                    rpt.addParam("SingleEndDate", u.OverrideBlank(item["endDate"]));
                    rpt.addParam("RevalueRates", new String[] { });

                    break;
            }

        }

        /// <summary>
        /// Turns pipe-separated class names into comma-separated class keys, one sptClassGetByName
        /// lookup per name. system.Populated is checked before the row is read, and names with no
        /// row add nothing. For Admin|Sales with keys 4 and 9 the result is 4,9.
        /// </summary>
        private String getClassKeys(String val)
        {
            String[] classes = val.Split('|');
            String result = "";
            for (int i = 0; i <= classes.Length - 1; i++)
            {
                system.RemoveParameters(false);
                system.AddParameter("CompanyKey", companyKey, 0, 0);
                system.AddParameter("ClassName", classes[i], 0, 0);
                System.Data.DataRow r = system.ExecuteDataRow("sptClassGetByName");

                if (system.Populated)
                {
                    if (i > 0)
                    {
                        result += ",";
                    }
                    result += Convert.ToString(r["ClassKey"]);
                }

            }
            return result;
        }
        /// <summary>
        /// GL company counterpart of getClassKeys: pipe-separated names in, comma-separated keys
        /// out, one sptGLCompanyGetByGLCompanyName lookup per name, and names with no row add
        /// nothing.
        /// </summary>
        private string getGLCompanyKeys(String val)
        {
            String[] companies = val.Split('|');
            String result = "";
            for (int i = 0; i <= companies.Length - 1; i++)
            {
                system.RemoveParameters(false);
                system.AddParameter("CompanyKey", companyKey, 0, 0);
                system.AddParameter("GLCompanyName", companies[i], 0, 0);
                System.Data.DataRow r = system.ExecuteDataRow("sptGLCompanyGetByGLCompanyName");

                if (system.Populated)
                {
                    if (i > 0)
                    {
                        result += ",";
                    }
                    result += Convert.ToString(r["GLCompanyKey"]);
                }

            }
            return result;
        }

        /// <summary>
        /// Runs the balance sheet and returns one ASObject per account, keyed by the row's
        /// DisplayOrder text. Each holds AccountNumber, AccountName and Amount, plus CompareAmount
        /// and Difference in comparative mode. GL company and class keys arrive comma-separated,
        /// are switched to pipes and merged with keys resolved from the name strings before the
        /// request is built. hideZero drops rows whose Amount is zero. hideSubAccounts first rolls
        /// child amounts into their parents with TotalParent, then drops the child rows.
        /// </summary>
        private ASObject GetBalanceSheet(String BalanceDate, String GLCompanyString, ref String GLCompanyKeys, String ClassString, String ClassKeys, String ZeroAccounts, String SubAccounts, String CashBasis, String DisplayMode, String ShowGLAccountNumber, String ComparativeBalanceDate = "", String StartDateList = "", String EndDateList = "")
        {

            ASObject data = new ASObject();
            var target = new GALTEVIO.Reports.StandardReports.FinancialBalanceSheet();
            var r = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            ASObject results;
            System.Data.DataTable rpt;
            String line;
            String lines = "AccountNumber, AccountName";
            // Option flags are read by ValidBoolean: true, 1 or yes in any case turn an option on;
            // cash basis is sent as 1 or 0.
            bool hideZero = ValidBoolean(ZeroAccounts);
            bool hideSubAccounts = ValidBoolean(SubAccounts);
            int cashBasis = ValidBoolean(CashBasis, 0);
            String[] RevalueRates = new String[] { };

            // Keys arrive comma-separated, and SetGLCompanyKeys splits and appends with pipes. For
            // keys 3,5 and a name resolving to 7 the result is 3|5|7; a name resolving to 5 adds
            // nothing.
            GLCompanyKeys = GLCompanyKeys.Replace(",", "|");

            SetGLCompanyKeys(GLCompanyString, ref GLCompanyKeys);

            // Classes follow the same comma-to-pipe switch and name merge.
            ClassKeys = ClassKeys.Replace(",", "|");

            SetClassKeys(ClassString, ref ClassKeys);


            r.clearParams();
            // BalanceDate goes through u.OverrideBlank with today's SQL date as the second
            // argument; the comparative labels below use the same expression.
            r.addParam("BalanceDate", u.OverrideBlank(BalanceDate, u.getSQLDate(DateTime.Today)));
            r.addParam("GLCompanyKeys", GLCompanyKeys);
            r.addParam("ClassKeys", ClassKeys);
            r.addParam("CashBasis", cashBasis);
            r.addParam("RevalueRates", RevalueRates);

            switch (DisplayMode)
            {
                case "SingleRange":
                case "Comparative":
                    // Comparative columns are used only when DisplayMode is Comparative and a
                    // comparative date is given. Comparative without a date runs as a single
                    // range.
                    bool Comparative = DisplayMode == "Comparative" ? ComparativeBalanceDate.Length > 0 : false;
                    if (Comparative)
                    {
                        // ShowComparative and the comparative date and revalue list are added only
                        // in that case, so a single-range run gets none of them.
                        r.addParam("ShowComparative", true);
                        r.addParam("ComparativeBalanceDate", ComparativeBalanceDate);
                        r.addParam("ComparativeRevalueRates", RevalueRates);
                        lines += ", " + u.ToLocalDate(u.OverrideBlank(BalanceDate, u.getSQLDate(DateTime.Today)), -1) + ", " + u.ToLocalDate(u.OverrideBlank(ComparativeBalanceDate, DateTime.Today), -1) + ", Difference";
                    }
                    else
                    {
                        lines += ", Amount";
                    }

                    results = target.getData(r);
                    // The account rows come from the reply's data.table.
                    rpt = (System.Data.DataTable)((ASObject)results["data"])["table"];
                    // TotalParent rewrites Amount in place before the zero test. With both options
                    // on, a parent whose own amount is zero but whose children sum to 40 is kept,
                    // showing 40.
                    if (hideSubAccounts) TotalParent(ref rpt);
                    rpt.DefaultView.Sort = "DisplayOrder asc";
                    foreach (System.Data.DataRow n in rpt.Rows)
                    {
                        ASObject rptLine = new ASObject();
                        if (lines.Length > 0) lines += "\r\n";
                        if (hideZero && Convert.ToDecimal(n["Amount"]) == Convert.ToDecimal(0))
                        {
                            continue;
                        }
                        // After the roll-up only top-level accounts (ParentAccountKey 0 or less)
                        // are returned.
                        if (hideSubAccounts && Convert.ToInt64(n["ParentAccountKey"]) > 0)
                        {
                            continue;
                        }
                        line = "\"" + n["AccountNumber"] + "\", \"" + n["AccountName"] + "\", " + u.OverrideBlank(n["Amount"], Convert.ToDouble(0), "", 2);

                        rptLine.Add("AccountNumber", n["AccountNumber"]);
                        // ShowGLAccountNumber "1", the POST default, prefixes the name: account
                        // 1000 named Cash gives "1000 - Cash". AccountNumber is still returned on
                        // its own as well.
                        if (ShowGLAccountNumber == "1")
                        {
                            rptLine.Add("AccountName", n["AccountNumber"] + " - " + n["AccountName"]);
                        }
                        else
                        {
                            rptLine.Add("AccountName", n["AccountName"]);
                        }
                        rptLine.Add("Amount", u.OverrideBlank(n["Amount"], Convert.ToDouble(0), "", 2));

                        if (DisplayMode == "Comparative" && (ComparativeBalanceDate.Length > 0))
                        {
                            line += ", " + n["CompareAmount"] + ", " + n["Difference"];
                            rptLine.Add("CompareAmount", n["CompareAmount"]);
                            rptLine.Add("Difference", n["Difference"]);
                        }
                        lines += line;
                        // DisplayOrder must be unique across rows; a repeated value makes Add
                        // throw.
                        data.Add(Convert.ToString(n["DisplayOrder"]), rptLine);
                    }
                    break;
                // Monthly mode asks getDataMonthly for one transaction table per comma-separated
                // end date, named Transactions1, Transactions2 and so on.
                case "Monthly":
                    var accounts = new System.Collections.Hashtable(); //AccountNumber/Full String
                    var totals = new System.Collections.Hashtable(); //AccountNumber/Total

                    r.addParam("EndDateList", EndDateList);
                    var endDates = EndDateList.Split(',');
                    foreach (string d in endDates)
                    {
                        var ed = d;
                        lines += ", " + u.ToLocalDate(ed, -1);

                    }
                    results = target.getDataMonthly(r);
                    for (byte i = 1; i <= EndDateList.Split(',').Length; i++)
                    {
                        // Period tables are read by position i, so the number of end dates must
                        // equal the number of TransactionsN tables returned.
                        rpt = (System.Data.DataTable)((ASObject)results["data"])["Transactions" + i];

                        // The sub-account roll-up runs per period table before that period's child
                        // rows are skipped.
                        if (hideSubAccounts) TotalParent(ref rpt);
                        foreach (System.Data.DataRow n in rpt.Rows)
                        {
                            if (hideSubAccounts && Convert.ToInt64(n["ParentAccountKey"]) > 0)
                            {
                                continue;
                            }
                            if (!accounts.Contains(n["AccountNumber"]))
                            {
                                accounts.Add(n["AccountNumber"], "\"" + n["AccountNumber"] + "\", \"" + n["AccountName"] + "\"");
                                totals.Add(n["AccountNumber"], 0);
                                if (i > 1)
                                {
                                    for (byte j = 1; j <= i - 1; j++)
                                    {
                                        accounts[n["AccountNumber"]] += ", 0";
                                    }
                                }
                            }
                            accounts[n["AccountNumber"]] += ", " + u.OverrideBlank(n["Amount"], Convert.ToDouble(0), "", 2);
                            totals[n["AccountNumber"]] = Convert.ToDouble(totals[n["AccountNumber"]]) + u.OverrideBlank(n["Amount"], Convert.ToDouble(0), "", 2);
                        }
                    }
                    foreach (System.Collections.DictionaryEntry n in accounts)
                    {
                        if (hideZero && Convert.ToDouble(totals[n.Key]) == Convert.ToDouble(0))
                        {
                            continue;
                        }
                        if (lines.Length > 0) lines += "\r\n";
                        lines += Convert.ToString(n.Value);
                    }
                    break;
            }
            return data;
        }

        /// <summary>
        /// Runs a profit and loss and returns one ASObject per GL account, keyed by DisplayOrder,
        /// with AccountNumber, AccountName and one amount per report column. getGLAccounts supplies
        /// the account rows. The display mode picks the data call and the column labels: one column
        /// per company, office, class or department; one per date range; actual beside budget; or a
        /// single Amount. Each returned TransactionsN table fills the Nth label's column by
        /// GLAccountKey, and hideZeroAccounts drops accounts whose amount columns are all zero.
        /// </summary>
        public ASObject GetProfitAndLoss(String StartDate, String EndDate, String GLCompanyString, ref string GLCompanyKeys, String OfficeString, String OfficeKeys, String ClassString, String ClassKeys, String DepartmentString, String DepartmentKeys, String DisplayMode, String OneColumnPer, String CashBasis, String CashBasisLegacy, String HideZeroAccts, String HideSubAccts, String StartDateList, String EndDateList, String BudgetMonth, String BudgetYear, String GLBudgetKey)
        {
            ASObject data = new ASObject();
            dynamic target = null;
            GALTEVIO.Framework.RemoteObjectRequest r = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            ASObject results = null;
            string call = "getData";
            DataTable rpt;
            String line;
            String lines;
            Array columnList = null;
            // htLines maps output position to column name. Positions 1 and 2 are the account
            // number and name, and each added amount column takes the next number, which fixes the
            // field order of every returned line.
            var htLines = new Hashtable();
            htLines.Add(1, "AccountNumber");
            htLines.Add(2, "AccountName");
            lines = "";
            // The flags go through ValidBoolean: cash basis as 1 or 0, hide options as booleans.
            int cashBasis = ValidBoolean(CashBasis, 0);
            int cashBasisLegacy = ValidBoolean(CashBasisLegacy, 0);
            bool hideZeroAccounts = ValidBoolean(HideZeroAccts);
            bool hideSubAccounts = ValidBoolean(HideSubAccts);
            Array StartDateRanges = null;
            Array EndDateRanges = null;
            var listOfLines = new System.Collections.ArrayList();

            String[] RevalueRates = new String[] { };

            // Each key list goes from commas to pipes and then gains the keys resolved from its
            // name string, skipping keys already present, as in GetBalanceSheet.
            GLCompanyKeys = GLCompanyKeys.Replace(",", "|");

            SetGLCompanyKeys(GLCompanyString, ref GLCompanyKeys);

            OfficeKeys = OfficeKeys.Replace(",", "|");

            SetOfficeKeys(OfficeString, ref OfficeKeys);

            ClassKeys = ClassKeys.Replace(",", "|");

            SetClassKeys(ClassString, ref ClassKeys);

            DepartmentKeys = DepartmentKeys.Replace(",", "|");

            SetDepartmentKeys(DepartmentString, ref DepartmentKeys);

            // With no explicit list, each date list becomes the single date written twice, S,S and
            // E,E. Two-range calls therefore get a pair even when only one range was asked for.
            StartDateList = u.OverrideBlank(StartDateList, u.OverrideBlank(StartDate, u.getSQLDate(DateTime.Today)) + "," + u.OverrideBlank(StartDate, u.getSQLDate(DateTime.Today)));
            EndDateList = u.OverrideBlank(EndDateList, u.OverrideBlank(EndDate, u.getSQLDate(DateTime.Today)) + "," + u.OverrideBlank(EndDate, u.getSQLDate(DateTime.Today)));

            // The split lists supply the column labels in multi-column mode.
            StartDateRanges = StartDateList.Split(',');
            EndDateRanges = EndDateList.Split(',');

            r.clearParams();
            r.addParam("StartDate", u.OverrideBlank(StartDate, u.getSQLDate(DateTime.Today)));
            r.addParam("EndDate", u.OverrideBlank(EndDate, u.getSQLDate(DateTime.Today)));
            r.addParam("GLCompanyKeys", GLCompanyKeys);
            r.addParam("OfficeKeys", OfficeKeys);
            r.addParam("ClassKeys", ClassKeys);
            r.addParam("DepartmentKeys", DepartmentKeys);
            r.addParam("UseCashBasisAccountType", cashBasis);
            // AccrualBasis is the inverse of cashBasis: 1 gives 0 and 0 gives 1.
            r.addParam("AccrualBasis", Math.Abs(cashBasis - 1));
            r.addParam("CashBasisLegacy", cashBasisLegacy);
            r.addParam("StartDateList", StartDateList);
            r.addParam("EndDateList", EndDateList);
            r.addParam("RevalueRates", RevalueRates);



            // DisplayMode is compared lowercase. singlerange picks a one-column-per layout only
            // for company, office, class or department, sent as OneColumnPer 1 to 4. Any other
            // OneColumnPer, and any unknown DisplayMode, keeps call at getData and yields a single
            // Amount column.
            switch (DisplayMode.ToLower())
            {
                case "singlerange":
                    switch (OneColumnPer.ToLower())
                    {
                        case "company":
                            target = new GALTEVIO.Reports.StandardReports.FinancialCorporatePL();
                            call = "getOneColumnPerData";
                            // GetEntityList supplies the column labels: one per active entity,
                            // plus a final 'No Company Specified' entry keyed 0.
                            columnList = GetEntityList("Company");
                            r.addParam("OneColumnPerList", columnList);
                            r.addParam("OneColumnPer", 1);
                            break;
                        case "office":
                            target = new GALTEVIO.Reports.StandardReports.FinancialCorporatePL();
                            columnList = GetEntityList("Office");
                            call = "getOneColumnPerData";
                            r.addParam("OneColumnPerList", columnList);
                            r.addParam("OneColumnPer", 2);
                            break;
                        case "class":
                            target = new GALTEVIO.Reports.StandardReports.FinancialCorporatePL();
                            columnList = GetEntityList("Class");
                            call = "getOneColumnPerData";
                            r.addParam("OneColumnPerList", columnList);
                            r.addParam("OneColumnPer", 3);
                            break;
                        case "department":
                            target = new GALTEVIO.Reports.StandardReports.FinancialCorporatePL();
                            columnList = GetEntityList("Department");
                            call = "getOneColumnPerData";
                            r.addParam("OneColumnPerList", columnList);
                            r.addParam("OneColumnPer", 4);
                            break;
                    }
                    break;
                case "comparative":
                // comparative and monthly share the multi-column call; the column labels are built
                // from the date lists further down.
                case "monthly":
                    target = new GALTEVIO.Reports.StandardReports.FinancialCorporatePL();
                    call = "getMultiColumnData";
                    r.addParam("AccrualBasis", Math.Abs(cashBasis - 1));
                    break;
                case "budget":
                    // Budget mode adds Month and GLBudgetKey, and the getBudget branch below makes
                    // two data calls with this request.
                    target = new GALTEVIO.Reports.StandardReports.FinancialCorporatePL();
                    r.addParam("Month", BudgetMonth);
                    r.addParam("GLBudgetKey", GLBudgetKey);
                    call = "getBudget";
                    break;
            }
            // Modes that set no target get the same report class, so getGLAccounts always has a
            // target. It supplies the account rows that every amount column attaches to.
            if (target == null) target = new GALTEVIO.Reports.StandardReports.FinancialCorporatePL();
            results = target.getGLAccounts(r);
            rpt = (System.Data.DataTable)((ASObject)results["data"])["tGLAccount"];

            switch (call)
            {
                case "getOneColumnPerData":
                    results = target.getOneColumnPerData(r);
                    break;
                case "getMultiColumnData":
                    // Multi-column labels come from the date lists, one per start date, written as
                    // 'start to end' when an end date exists at that index. A label already seen
                    // is not added again, so repeated ranges collapse into one column.
                    var months = new ArrayList();
                    for (int i = 0; i <= StartDateRanges.Length - 1; i++)
                    {
                        string monthName = u.FormatDate(StartDateRanges.GetValue(i).ToString(), -1, 0);
                        var sep = new ASObject();
                        bool add = true;
                        if ((EndDateRanges.Length - 1) >= i)
                        {
                            monthName += " to " + u.FormatDate(EndDateRanges.GetValue(i).ToString(), -1, 0);
                            sep["Label"] = monthName;

                        }
                        foreach (ASObject o in months)
                        {

                            if (Convert.ToString(o["Label"]) == Convert.ToString(sep["Label"]))
                            {
                                add = false;
                                break;
                            }
                        }
                        if (add) months.Add(sep);
                    }
                    columnList = months.ToArray();



                    results = target.getMultiColumnData(r);
                    break;
                case "getBudget":
                    var budColumns = new ArrayList();
                    // Budget mode rebuilds results with two tables: Transactions1 from the actuals
                    // reply and Transactions2 from the budget reply. The generic column matching
                    // below then treats them as columns 1 and 2.
                    var actualResults = (ASObject)target.getData(r);
                    //Modify Results Table
                    results = new ASObject();
                    results.Add("data", new ASObject());
                    ((ASObject)results["data"])["Transactions1"] = ((ASObject)actualResults["data"])["Transactions"];

                    var actualColumn = new ASObject();
                    // The actual column is labelled month/year Actual when the budget month is
                    // above zero, and year Actual otherwise; for month 3 of year Y it reads 3/Y
                    // Actual. The current year is passed to u.OverrideBlank for an empty
                    // BudgetYear.
                    actualColumn["Label"] = (Convert.ToInt32(u.OverrideBlank(BudgetMonth, 0)) > 0 ? BudgetMonth.ToString() + "/" : "") + u.OverrideBlank(BudgetYear, DateTime.Now.Year) + " Actual";
                    budColumns.Add(actualColumn);


                    var budgetResults = (ASObject)target.getBudget(r);
                    ((ASObject)results["data"])["Transactions2"] = ((ASObject)budgetResults["data"])["Transactions"];

                    var budgetColumn = new ASObject();
                    // The budget column takes the budget's name, with Budget passed to
                    // u.OverrideBlank for the case where GetBudgetName finds nothing. A
                    // GLBudgetKey that is not a number makes Convert.ToInt64 throw
                    // FormatException.
                    budgetColumn["Label"] = u.OverrideBlank(GetBudgetName(Convert.ToInt64(GLBudgetKey)), "Budget");
                    budColumns.Add(budgetColumn);
                    columnList = budColumns.ToArray();
                    break;
                default:
                    var amountColumn = new ASObject();
                    // Default layout: one column labelled Amount, filled from the single plain
                    // Transactions table of getData.
                    amountColumn.Add("Label", "Amount");
                    columnList = new object[] { amountColumn };
                    results = target.getData(r);
                    break;
            }


            // The suffix of every DataTable in the reply is collected: Transactions3 gives the
            // number 3 and a plain Transactions gives an empty string. Numeric suffixes are stored
            // as doubles so Sort orders them numerically, putting 2 before 10.
            foreach (System.Collections.DictionaryEntry t in (ASObject)results["data"])
            {
                if (t.Value is System.Data.DataTable)
                {
                    string callKey = t.Key.ToString().Replace("Transactions", "");
                    if (APIBase.IsNumeric(t.Key.ToString().Replace("Transactions", "")))
                    {
                        listOfLines.Add(Convert.ToDouble(callKey));
                    }
                    else
                    {
                        listOfLines.Add(callKey);
                    }
                }

            }
            listOfLines.Sort();

            // Convert.ToString(3.0) is "3", so a numeric suffix matches column position i + 1, and
            // an empty suffix matches the first column. Because of the break each table fills at
            // most one column, and a suffix above the number of labels is ignored.
            foreach (object x in listOfLines.ToArray())
            {
                var callKey = Convert.ToString(x);
                for (int i = 0; i <= columnList.Length - 1; i++)
                {
                    if ("Transactions" + callKey == "Transactions" + (i + 1) || callKey.Length == 0)
                    {
                        // Each label becomes a Double column on the account table; a label added
                        // twice makes Columns.Add throw DuplicateNameException.
                        rpt.Columns.Add(new DataColumn(Convert.ToString(((ASObject)columnList.GetValue(i))["Label"]), System.Type.GetType("System.Double")));
                        htLines.Add(htLines.Count + 1, ((ASObject)columnList.GetValue(i))["Label"]);
                        foreach (System.Data.DataRow rptRow in ((System.Data.DataTable)((ASObject)results["data"])["Transactions" + callKey]).Rows)
                        {
                            // Each transaction row is placed on the first account row with the
                            // same GLAccountKey, found by a linear scan. Accounts without a
                            // transaction keep DBNull in that column.
                            foreach (System.Data.DataRow row in rpt.Rows)
                            {
                                if (Convert.ToInt64(row["GLAccountKey"]) == Convert.ToInt64(rptRow["GLAccountKey"]))
                                {
                                    row[Convert.ToString(((ASObject)columnList.GetValue(i))["Label"])] = rptRow["Amount"];
                                    break;
                                }

                            }

                        }
                        break;
                    }
                }
            }

            foreach (System.Data.DataRow r2 in rpt.Rows)
            {
                ASObject rptLine = new ASObject();
                line = "";
                // Zero test over the amount columns, positions 3 to htLines.Count. A non-zero
                // value sets i to -1 and breaks; if none is found the loop leaves i at Count + 1.
                // With two amount columns holding 0 and 0, i ends at 5 and the account is skipped;
                // with 0 and 12, i is -1 and it is kept.
                if (hideZeroAccounts)
                {
                    int i = 3;
                    for (; i <= htLines.Count; i++)
                    {
                        if (!(Convert.ToDouble(r2[Convert.ToString(htLines[i])]) == 0))
                        {
                            i = -1;
                            break;
                        }

                    }
                    if (i > 0)
                    {
                        continue;
                    }

                }
                if (lines.Length > 0) lines += "\r\n";
                for (int i = 1; i <= htLines.Count; i++)
                {
                    if (line.Length > 0) line += ", ";
                    if (i == 1 || i == 2) line += "\"";
                    line += r2[Convert.ToString(htLines[i])];
                    if (i == 1 || i == 2) line += "\"";
                    // rptLine gets its fields in htLines order: AccountNumber, AccountName, then
                    // the labels in the order their columns were added.
                    rptLine.Add(Convert.ToString(htLines[i]), r2[Convert.ToString(htLines[i])]);
                }
                lines += line;
                // DisplayOrder must be unique among the accounts, since a repeated value makes Add
                // throw.
                data.Add(Convert.ToString(r2["DisplayOrder"]), rptLine);

            }

            line = "";
            for (int i = 1; i <= htLines.Count; i++)
            {
                if (line.Length > 0) line += ", ";
                line += Convert.ToString(htLines[i]);

            }
            lines = line + "\r\n" + lines;
            return data;
        }


        /// <summary>
        /// Runs the client profit and loss listing from query values. layout names a saved report
        /// whose columns shape the output, and allocateBy is required. The optional filters (GL
        /// company, company type, salesperson, account manager, office, parent company, class,
        /// budget, budget month, subtract costs) are each mapped to a key through a dw call and
        /// stored in dynamicOptions. Every failure appends a message to errorList2, so the caller
        /// sees all problems at once. runListing runs only when none failed; otherwise the result
        /// is errors.message. The rows are then trimmed and relabelled to the layout.
        /// </summary>
        public ASObject getClientPandL()
        {
            // layout is read raw from the query string. When the key is absent it is null and
            // .Length below throws, which getHandler reports as an unknown error. An empty value
            // reaches the 'layout is required' branch instead.
            var selectedColumns = this.request.QueryString["layout"];
            var parmAllocateBy = u.OverrideBlank(this.request.QueryString["allocateBy"], string.Empty);
            var parmStartDate = u.OverrideBlank(this.request.QueryString["startDate"], "1900-01-02T00:00:00");
            var parmEndDate = u.OverrideBlank(this.request.QueryString["endDate"], "2079-01-01T00:00:00");
            var allocateKey = 0L;
            var parmGLCompany = u.OverrideBlank(this.request.QueryString["glCompany"], string.Empty);
            var glCompanyKey = 0L;
            var parmCompanyType = u.OverrideBlank(this.request.QueryString["companyType"], string.Empty);
            var companyTypeKey = 0L;
            var parmOffice = u.OverrideBlank(this.request.QueryString["office"], string.Empty);
            var officeKey = 0L;
            var parmAccountManager = u.OverrideBlank(this.request.QueryString["accountManager"], string.Empty);
            var accountManagerKey = 0L;
            var parmSalesPerson = u.OverrideBlank(this.request.QueryString["salesPerson"], string.Empty);
            var salesPersonKey = 0L;
            var parmParentCompany = u.OverrideBlank(this.request.QueryString["parentCompany"], string.Empty);
            var parentCompanyKey = 0L;
            var parmClass = u.OverrideBlank(this.request.QueryString["class"], string.Empty);
            var classKey = 0L;
            var parmBudget = u.OverrideBlank(this.request.QueryString["budget"], string.Empty);
            var budgetKey = 0L;
            var parmBudgetMonth = u.OverrideBlank(this.request.QueryString["budgetMonth"], string.Empty);
            var budgetMonthKey = 0;
            var parmSubtractCosts = u.OverrideBlank(this.request.QueryString["subtractCosts"], string.Empty);
            var reportKey = 0L;
            // errorList is only the separator; errorList2 collects the messages. A bad layout plus
            // a missing allocateBy gives "The value 'X' in field layout is not valid|The field
            // allocatedBy is required".
            var errorList = "|";

            var dynamicOptions = new ASObject();

            bool blnInvalidParms = false;
            string errorList2 = string.Empty;

            //layout
            if (selectedColumns.Length > 0)
            {
                // getReportKeyByName returns 0 both for an unknown name and for a report the user
                // may not view, so both get the same 'not valid' message.
                reportKey = getReportKeyByName(selectedColumns);
                if (reportKey > 0)
                {
                    dynamicOptions["reportKey"] = reportKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + selectedColumns + "' in field layout is not valid";
                    blnInvalidParms = true;
                }
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field layout is required";
                blnInvalidParms = true;
            }

            // The report definition is loaded even when the layout failed, with key 0. loadReport
            // copies its report, conditions, columns and groups entries to the top level, where
            // reformatTableToMatchLayout reads groups and columns.
            var rptMan = new GALTEVIO.Reports.Framework.Platinum.ReportingManager();
            var rptParms = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            rptParms.clearParams();
            rptParms.addParam("reportKey", reportKey);
            var myRpt = rptMan.loadReport(rptParms);
            loadReport(myRpt);

            //allocate by
            if (parmAllocateBy.Length > 0)
            {
                // allocateBy is mapped to a key by dw.GetAllocateOHKey; only keys above zero are
                // accepted.
                allocateKey = Convert.ToInt64(dw.GetAllocateOHKey(parmAllocateBy));
                if (allocateKey > 0)
                {
                    dynamicOptions["AllocateKey"] = allocateKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmAllocateBy + "' in field allocateBy is not valid";
                    blnInvalidParms = true;
                }
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field allocatedBy is required";
                blnInvalidParms = true;
            }

            //start date
            if (validDate(parmStartDate))
            {
                // validDate accepts an empty string, so only text that fails date conversion is
                // refused here.
                dynamicOptions["StartDate"] = parmStartDate;
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmStartDate + "' in field startDate is not valid";
                blnInvalidParms = true;
            }

            //end date
            if (validDate(parmEndDate))
            {
                dynamicOptions["EndDate"] = parmEndDate;
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmEndDate + "' in field endDate is not valid";
                blnInvalidParms = true;
            }


            // GL company
            if (parmGLCompany.Length > 0)
            {
                // Each pipe-separated GL company name is resolved on its own, but the error quotes
                // the whole input rather than the failing piece. The comma-separated key list is
                // stored only when no error has been recorded so far, from any field, not just
                // this one.
                List<long> glCompKeys = new List<long>();
                var glCompanyList = parmGLCompany.Split('|');
                for (int i = 0; i <= glCompanyList.Length - 1; i++)
                {
                    glCompanyKey = Convert.ToInt64(dw.ValidGLCompany(companyKey, glCompanyList[i]));
                    if (glCompanyKey > 0)
                    {
                        glCompKeys.Add(glCompanyKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmGLCompany + "' in field glCompany is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["GLCompanyKeys"] = getCommaSeparatedList(glCompKeys);
                }
            }

            //company type
            if (parmCompanyType.Length > 0)
            {
                companyTypeKey = Convert.ToInt64(dw.validCompanyType(companyKey, parmCompanyType));
                // The text 'all company types' (any case) is accepted whatever key it resolves to,
                // and that key is stored as given.
                if (companyTypeKey > 0 || parmCompanyType.ToLower() == "all company types")
                {
                    dynamicOptions["CompanyTypeKey"] = companyTypeKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmCompanyType + "' in field Company Type is not valid";
                    blnInvalidParms = true;
                }
            }


            //sales person
            if (parmSalesPerson.Length > 0)
            {
                // Salespeople and account managers are both resolved as employee users; only keys
                // above zero are accepted.
                salesPersonKey = Convert.ToInt64(dw.validUser(companyKey, request.QueryString["salesPerson"], GALTEVIO.Framework.UserType.Employee));
                if (salesPersonKey > 0)
                {
                    dynamicOptions["SalesPersonKey"] = salesPersonKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmSalesPerson + "' in field salesPerson is not valid";
                    blnInvalidParms = true;
                }
            }

            //account managers
            if (parmAccountManager.Length > 0)
            {
                accountManagerKey = Convert.ToInt64(dw.validUser(companyKey, parmAccountManager, GALTEVIO.Framework.UserType.Employee));
                if (accountManagerKey > 0)
                {
                    dynamicOptions["AccountManagerKey"] = accountManagerKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmAccountManager + "' in field accountManager is not valid";
                    blnInvalidParms = true;
                }
            }



            // office
            if (parmOffice.Length > 0)
            {
                // Offices follow the GL company pattern: pipe-separated names, one lookup each,
                // stored comma-separated only when no error exists yet.
                List<long> officeKeys = new List<long>();
                var officeList = parmOffice.Split('|');
                for (int i = 0; i <= officeList.Length - 1; i++)
                {
                    officeKey = Convert.ToInt64(dw.ValidOffice(companyKey, officeList[i]));
                    if (officeKey > 0)
                    {
                        officeKeys.Add(officeKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmOffice + "' in field office is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["OfficeKeys"] = getCommaSeparatedList(officeKeys);
                }
            }

            //parent company
            if (parmParentCompany.Length > 0)
            {
                // The parent company is resolved by name to a single key.
                parentCompanyKey = Convert.ToInt64(dw.validCompanyName(companyKey, parmParentCompany));
                if (parentCompanyKey > 0)
                {
                    dynamicOptions["ParentCompanyKey"] = parentCompanyKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmParentCompany + "' in field parentCompany is not valid";
                    blnInvalidParms = true;
                }
            }


            // class
            if (parmClass.Length > 0)
            {
                List<long> classKeys = new List<long>();
                var classList = parmClass.Split('|');
                for (int i = 0; i <= classList.Length - 1; i++)
                {
                    classKey = Convert.ToInt64(dw.ValidClassID(companyKey, classList[i]));
                    // The exact text Is Blank is accepted as a class, and the key it resolves to
                    // is added as is.
                    if (classKey > 0 || classList[i] == "Is Blank")
                    {
                        classKeys.Add(classKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmClass + "' in field class is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["ClassKeys"] = getCommaSeparatedList(classKeys);
                }
            }

            //budget name
            if (parmBudget.Length > 0)
            {
                // The budget is resolved by its name to a GL budget key.
                budgetKey = Convert.ToInt64(dw.GetGLBudgetKeyByName(companyKey, parmBudget));
                if (budgetKey > 0)
                {
                    dynamicOptions["GLBudgetKey"] = budgetKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmBudget + "' in field budget is not valid";
                    blnInvalidParms = true;
                }
            }

            // budget month
            if (parmBudgetMonth.Length > 0)
            {
                // Month names go through dw.getMonthNumberFromName; all (any case) is accepted and
                // stored as whatever number the lookup returned.
                budgetMonthKey = Convert.ToInt32(dw.getMonthNumberFromName(parmBudgetMonth));

                if (budgetMonthKey > 0 || (parmBudgetMonth.ToLower() == "all"))
                {
                    dynamicOptions["BudgetMonthKey"] = budgetMonthKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmBudgetMonth + "' in field budgetMonth is not valid";
                    blnInvalidParms = true;
                }
            }


            //subtract costs
            if (parmSubtractCosts.Length > 0)
            {
                // Stored as a bool from ValidBoolean, so any text other than true, 1 or yes means
                // false.
                dynamicOptions["SubtractCostsBeforeAllocation"] = ValidBoolean(parmSubtractCosts);
            }


            rptParms.addParam("dynamicOptions", dynamicOptions);
            rptParms.addParam("report", myRpt);

            var results = new ASObject();
            // No partial run: one invalid field keeps the listing from running, and the result
            // then carries only errors.message.
            if (!blnInvalidParms)
            {
                results = rptMan.runListing(rptParms);
            }
            else
            {
                var errorMessage = new ASObject();
                errorMessage["message"] = errorList2;
                results.Add("errors", errorMessage);
            }


            // Reformatting is skipped inside reformatTableToMatchLayout when data is absent, which
            // is the case for the errors result.
            if (selectedColumns.Length > 0)
            {
                reformatTableToMatchLayout(myRpt, results);
            }

            return results;
        }

        /// <summary>
        /// Trims the listing's rows table to the saved layout. The layout's group children and
        /// column children give the allowed names. Each result column whose name matches one is
        /// renamed to that entry's columnHeading, and every other column is removed. A result
        /// without data is left as is.
        /// </summary>
        private static void reformatTableToMatchLayout(ASObject myRpt, ASObject results)
        {
            System.Data.DataTable rpt;
            if (((System.Collections.Hashtable)results)["data"] != null)
            {
                rpt = (System.Data.DataTable)((System.Collections.Hashtable)((System.Collections.Hashtable)results)["data"])["rows"];
            }
            else
            {
                return;
            }



            var layoutColumns = new List<ASObject>();
            // Groups come first and columns second; when a name appears in both, Find returns the
            // group entry.
            foreach (ASObject lay in (System.Collections.IEnumerable)((System.Collections.Hashtable)((System.Collections.Hashtable)myRpt)["groups"])["children"])
            {
                layoutColumns.Add(lay);
            }
            foreach (ASObject lay in (System.Collections.IEnumerable)((System.Collections.Hashtable)((System.Collections.Hashtable)myRpt)["columns"])["children"])
            {
                layoutColumns.Add(lay);
            }

            // The loop enumerates a copy because removing from the collection being enumerated
            // would throw; all changes are made on the original table by name.
            var rptCopy = rpt.Copy();
            foreach (System.Data.DataColumn col in rptCopy.Columns)
            {
                var colName = col.ColumnName;
                // Matching here is exact and case-sensitive, unlike DataTable's own name lookups.
                var match = layoutColumns.Find(c => Convert.ToString(c["name"]) == colName);
                //Colums don't exist in results
                if (match == null)
                {
                    rpt.Columns.Remove(col.ColumnName);
                }
                else
                {
                    // Two layout entries sharing one heading make the second rename throw
                    // DuplicateNameException.
                    rpt.Columns[col.ColumnName].ColumnName = Convert.ToString(match["columnHeading"]);
                }
            }
        }

        /// <summary>
        /// Runs the client P&amp;L detail report. With valid query values it writes the JSON reply
        /// itself and returns an object without errors; otherwise it returns errors.message,
        /// pipe-joined, and writes nothing. runMode must be 1-4 or 6, and client is required.
        /// budget is required for modes 4 and 6, startingMonth and startingYear for 3 and 6, and
        /// startingYear for 4. Date lists are built per mode, getReport returns the tree, and
        /// buildClientPAndLDetailDataTable flattens it into the rows written out.
        /// </summary>
        public ASObject getClientPandLDetail()
        {
            var r = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            //Main report results
            var results = new ASObject();
            //Processing Params
            long cnt = 0;
            long limit = 0;
            //Parameter declarations
            Int32 parmRunMode = Convert.ToInt32(u.OverrideBlank(this.request.QueryString["runMode"], 1));
            String parmClient = u.OverrideBlank(this.request.QueryString["client"], string.Empty);
            Int64 clientKeyOut = 0;
            String parmAllocateBy = u.OverrideBlank(this.request.QueryString["allocatedBy"], "hours");
            Int32 allocateKeyOut = 0;
            String parmStartDate = u.OverrideBlank(this.request.QueryString["startDate"], "1900-01-02T00:00:00");
            String parmEndDate = u.OverrideBlank(this.request.QueryString["endDate"], "2079-01-01T00:00:00");
            String parmStartDateComp = u.OverrideBlank(this.request.QueryString["startDateComp"], "1900-01-02T00:00:00");
            String parmEndDateComp = u.OverrideBlank(this.request.QueryString["endDateComp"], "2079-01-01T00:00:00");
            String parmGLCompany = u.OverrideBlank(this.request.QueryString["glCompany"], string.Empty);
            Int64 glCompanyKeyOut = 0;
            String glCompanyKeyListOut = string.Empty;
            String parmDetail = u.OverrideBlank(this.request.QueryString["detail"], "gl account");
            Int32 detailKeyOut = 0;
            String parmIncludeChildren = System.Convert.ToString(u.OverrideBlank(this.request.QueryString["includeChildren"], 0));
            Boolean includeChildrenOut = false;
            Int32 parmStartingMonth = Convert.ToInt32(u.OverrideBlank(this.request.QueryString["startingMonth"], 0));
            Int32 parmStartingYear = Convert.ToInt32(u.OverrideBlank(this.request.QueryString["startingYear"], 1900));
            String parmBudget = u.OverrideBlank(this.request.QueryString["budget"],"");
            // -1 marks that no budget was given; a budget name found below replaces it with the
            // looked-up key.
            Int32 gLBudgetKey = Convert.ToInt32(u.OverrideBlank(this.request.QueryString["glBudgetKey"], -1));
            String parmSumSubTotals = u.OverrideBlank(this.request.QueryString["sumSubTotals"], string.Empty);
            Boolean sumSubTotals = false;
            String parmSubtractCosts = u.OverrideBlank(this.request.QueryString["subtractCosts"], string.Empty);
            Boolean parmSubtractCostsBeforeAllocationOut = false;
            String parmPctCalc = u.OverrideBlank(this.request.QueryString["pctCalc"], "revenue");
            Int32 pctCalcKeyOut = 0;

            //Processing variables
            String startDateListOut = string.Empty; //Built off parmStartDate and parmStartDateComp for runmode 2 or indepedently from parmStartingMonth and parmStartingYear for runmode 3
            String endDateListOut = string.Empty; ////Built off parmEndDate and parmEndDateComp for runmode 2 or indepedently from parmStartingMonth and parmStartingYear for runmode 3
            Int32 periodsToPass;
            String errorList = "|";
            bool blnInvalidParms = false;
            String errorList2 = string.Empty;

            //Check Run Mode for  proper range
            if (!((parmRunMode > 0 && parmRunMode < 5) || parmRunMode == 6))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "Valid runMode values are 1-4 and 6";
                blnInvalidParms = true;
            }

            //Build out the allocationKeyOut
            if (parmAllocateBy.Length > 0)
            {
                // The allocation key defaults to hours when allocatedBy is absent; note this
                // report reads allocatedBy, not allocateBy.
                allocateKeyOut = Convert.ToInt32(dw.GetAllocateOHKey(parmAllocateBy));
                if (allocateKeyOut > 0)
                {
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmAllocateBy + "' in field allocateBy is not valid";
                    blnInvalidParms = true;
                }
            }

            // GL company
            if (parmGLCompany.Length > 0)
            {
                List<long> glCompKeys = new List<long>();
                var glCompanyList = parmGLCompany.Split('|');
                for (int i = 0; i <= glCompanyList.Length - 1; i++)
                {
                    // Each pipe-separated GL company name is resolved separately, and the key list
                    // is kept only when no error exists yet.
                    glCompanyKeyOut = Convert.ToInt64(dw.ValidGLCompany(companyKey, glCompanyList[i]));
                    if (glCompanyKeyOut > 0)
                    {
                        glCompKeys.Add(glCompanyKeyOut);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmGLCompany + "' in field glCompany is not valid";
                        blnInvalidParms = true;
                    }
                }
                if (!blnInvalidParms)
                {
                    glCompanyKeyListOut = getCommaSeparatedList(glCompKeys);
                }
            }

            //Client Name
            if (parmClient.Length > 0)
            {
                // client is required and must resolve to a key above zero.
                clientKeyOut = Convert.ToInt64(dw.ValidClient(companyKey, parmClient));
                if (clientKeyOut > 0)
                {
                    //Legit client key
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmClient + "' in field client is not valid";
                    blnInvalidParms = true;
                }
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field client is required";
                blnInvalidParms = true;
            }

            //Budget Name
            if (parmBudget.Length > 0)
            {
                // A budget name must resolve to a key above zero; that key replaces any
                // glBudgetKey passed directly.
                gLBudgetKey = Convert.ToInt32(dw.ValidGLBudget(companyKey, parmBudget));
                if (gLBudgetKey > 0)
                {
                    // Legit budget key
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmBudget + "' in field budget is not valid";
                    blnInvalidParms = true;

                }
            }
            else
            {
                if (parmRunMode == 4 || parmRunMode == 6)
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The field budget is required when using runMode 4 or runMode 6";
                    blnInvalidParms = true;
                }
            }

            //sumSubTotals - skip vbbool not going to check on this, but if its provided should be a boolean
            if (parmSumSubTotals.Length > 0)
            {
                // Flags are read with ValidBoolean, so only true, 1 or yes switch them on.
                sumSubTotals = ValidBoolean(parmSumSubTotals);
            }

            // subtractCost - skip vbbool not going to check on this, but if its provided should be a boolean
            if (parmSubtractCosts.Length > 0)
            {
                parmSubtractCostsBeforeAllocationOut = ValidBoolean(parmSubtractCosts);
            }

            //includeChildren do not check and if its provided should be a boolean
            if (parmIncludeChildren.Length > 0)
            {
                includeChildrenOut = ValidBoolean(parmIncludeChildren);
            }

            //Calculate Percentage only runmode 1
            if (parmPctCalc.Length > 0)
            {
                // pctCalc accepts two values, ignoring case: revenue gives 1 and the second
                // accepted value gives 2; anything else is an error.
                if (parmPctCalc.ToLower() == "revenue")
                {
                    pctCalcKeyOut = 1;
                }
                else if (parmPctCalc.ToLower() == "vallelor")
                {
                    pctCalcKeyOut = 2;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmPctCalc + "' in field pctCalc is not valid";
                    blnInvalidParms = true;
                }
            }

            // detail key out
            if (parmDetail.Length > 0)
            {
                // detail: gl account gives 1, project type gives 2, anything else is an error.
                if (parmDetail.ToLower() == "gl account")
                {
                    detailKeyOut = 1;
                }
                else if (parmDetail.ToLower() == "project type")
                {
                    detailKeyOut = 2;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmDetail + "' in field detail is not valid";
                    blnInvalidParms = true;
                }
            }

            //No null handlers so just making sure each value is provided and is valid
            if (!validDate(parmStartDate))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmStartDate + "' in field startDate is not valid";
                blnInvalidParms = true;
            }
            if (!validDate(parmEndDate))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmEndDate + "' in field endDate is not valid";
                blnInvalidParms = true;
            }
            if (!validDate(parmStartDateComp))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmStartDateComp + "' in field startDateComp is not valid";
                blnInvalidParms = true;
            }
            if (!validDate(parmEndDateComp))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmEndDateComp + "' in field endendDateCompate is not valid";
                blnInvalidParms = true;
            }
            // startingMonth 0 and startingYear 1900 are the query fallbacks above, so here they
            // mean the value was not given.
            if (parmRunMode == 3 && (parmStartingMonth == 0 || parmStartingYear == 1900))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field startingMonth and startingYear are required when using runMode 3 (1 Year Monthly Actuals).";
                blnInvalidParms = true;

            }

            if (parmRunMode == 4 && (parmStartingYear == 1900))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field startingYear is required when using runMode 4 (Budget Comparison Summary).";
                blnInvalidParms = true;
            }

            if (parmRunMode == 6 && (parmStartingMonth == 0 || parmStartingYear == 1900))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field startingMonth and startingYear are required when using runMode 6 (1 Year Monthly Budget Comparison).";
                blnInvalidParms = true;

            }

            // A mode 4 or 6 call without budget gets both this message and the one above, unless
            // glBudgetKey was passed directly.
            if ((parmRunMode == 4 || parmRunMode == 6) && gLBudgetKey == -1)
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field budget is required when using runMode 4 (Budget Comparison Summary) or 6 (1 Year Monthly Budget Comparison).";
                blnInvalidParms = true;
            }

            //Build out the return object

            var outcome = new ASObject();

            // On any failure the method returns before writing, and getHandler wraps
            // errors.message into the reply.
            if (blnInvalidParms)
            {
                ASObject err = new ASObject();
                err.Add("message", errorList2);
                outcome.Add("errors", err);
                return outcome;
            }


            if (parmRunMode == 2)
            {


                // Mode 2 compares two ranges, so the lists are start,startComp and end,endComp.
                startDateListOut = parmStartDate + "," + parmStartDateComp;
                endDateListOut = parmEndDate + "," + parmEndDateComp;
            }
            else if (parmRunMode == 3 || parmRunMode == 6)
            {
                periodsToPass = 12;
                if (startDateListOut.Length == 0)
                {
                    // Twelve monthly ranges starting at startingMonth of startingYear, each
                    // running from the first day to the day returned by u.LastDayOfMonth, and
                    // rolling into January of the next year after December. For startingMonth 11
                    // of year Y the starts are Y-11-01, Y-12-01, (Y+1)-01-01 and so on. Months are
                    // zero-padded to two digits.
                    for (byte i = 1; i <= periodsToPass; i++)
                    {
                        if (startDateListOut.Length > 0)
                        {
                            startDateListOut += ",";
                            endDateListOut += ",";
                        }
                        startDateListOut += parmStartingYear + "-" + (parmStartingMonth.ToString().Length == 1 ? "0" + parmStartingMonth.ToString() : parmStartingMonth.ToString()) + "-01";
                        endDateListOut += parmStartingYear + "-" + (parmStartingMonth.ToString().Length == 1 ? "0" + parmStartingMonth.ToString() : parmStartingMonth.ToString()) + "-" + u.LastDayOfMonth(parmStartingMonth, ref parmStartingYear);
                        // Twelve steps bring the month back to its starting value, so
                        // BudgetMonthKey below still receives the requested startingMonth.
                        parmStartingMonth += 1;
                        if (parmStartingMonth > 12)
                        {
                            parmStartingMonth = 1;
                            parmStartingYear += 1;
                        }
                    }
                }
            }
            else if (parmRunMode == 4)
            {
                // Mode 4 replaces startDate with the first day of startingYear, or of
                // startingMonth in that year when a month is given. endDate is left as supplied.
                if (parmStartingMonth == 0)
                {
                    parmStartDate = parmStartingYear + "-01-01";
                }
                else
                {
                    parmStartDate = parmStartingYear + "-" + (parmStartingMonth.ToString().Length == 1 ? "0" + parmStartingMonth.ToString() : parmStartingMonth.ToString()) + "-01";
                }
            }


            //Make the system call
            var target = new GALTEVIO.Reports.StandardReports.FinancialProfitByClientDetail();
            // The report receives every parsed value, including the comma-separated GL company
            // keys and both date lists. The lists stay empty in modes 1 and 4.
            r.addParam("RunMode", parmRunMode);
            r.addParam("GLCompanyKeys", glCompanyKeyListOut);
            r.addParam("GLCompanyNames", "");
            r.addParam("ClientKey", clientKeyOut);
            r.addParam("StartDate", parmStartDate);
            r.addParam("EndDate", parmEndDate);
            r.addParam("StartDateList", startDateListOut);
            r.addParam("EndDateList", endDateListOut);
            r.addParam("Allocate", allocateKeyOut);
            r.addParam("Detail", detailKeyOut);
            r.addParam("IncludeChildren", includeChildrenOut);
            r.addParam("BudgetMonthKey", parmStartingMonth);
            r.addParam("SubtractCostsBeforeAllocation", parmSubtractCostsBeforeAllocationOut);
            r.addParam("PctCalc", pctCalcKeyOut);
            r.addParam("GLBudgetKey", gLBudgetKey);
            r.addParam("sumSubTotals", sumSubTotals);

            //Run the report 
            results = target.getReport(r);

            //Build out Data table for the data and go back and forth
            System.Data.DataTable rpt = new System.Data.DataTable();


            ASObject reportData = (ASObject)results["data"];

            // columnDefinitions, PLTree and numColumns from the report data shape the table; the
            // first row written is the builder's header row of labels.
            rpt = buildClientPAndLDetailDataTable((ArrayList)reportData["columnDefinitions"], (Array)reportData["PLTree"], Convert.ToInt32(reportData["numColumns"]), parmRunMode, sumSubTotals);

            // The reply is written here, so getHandler only handles the errors case for this
            // report.
            APIBase.setupResponse(context, APIBase.StatusCodes.OK, 0, "application/json");

            response.Write("{\"event\": \"\",");
            response.Write("\"logid\":\"" + guid + "\",");
            response.Write("\"data\": {");
            response.Write("\"report\":[");
            foreach (System.Data.DataRow r1 in rpt.Rows)
            {
                if (cnt > 0)
                {
                    response.Write(",");
                }
                // Each DataRow becomes an ASObject so the shared serializer and its date format
                // apply to every value.
                response.Write(jsonSer.SerializeASObject(u.getASObjectFromDataRow(r1), "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));

                cnt++;
                if (cnt == limit)
                {
                    break;
                }
            }
            response.Write("]}}");
            response.Flush();

            return outcome;
        }
        /// <summary>
        /// Runs the project P&amp;L detail report with the same contract as the client detail: on
        /// valid input it writes the JSON rows itself and returns an object without errors,
        /// otherwise it returns errors.message. runMode is 1-3. projectMode picks the scope: 0 one
        /// project, 1 listed projects of one campaign, 2 listed campaigns. Run mode 1 can add a
        /// year-to-date range starting at the fiscal year's first month, and run mode 3 builds
        /// twelve months starting there.
        /// </summary>
        public ASObject getProjectPandLDetail()
        {
            var r = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            //Main report results
            var results = new ASObject();
            //Processing Params
            long cnt = 0;
            long limit = 0;
            //Parameter declarations
            Int32 parmRunMode = Convert.ToInt32(u.OverrideBlank(this.request.QueryString["runMode"], 1));
            String parmIncludeYTD = Convert.ToString(u.OverrideBlank(this.request.QueryString["includeYTD"], 0));
            Int32 IncludeYTDInt = 0;
            String parmStartDate = u.OverrideBlank(this.request.QueryString["startDate"], "1900-01-02T00:00:00");
            String parmEndDate = u.OverrideBlank(this.request.QueryString["endDate"], "2079-01-01T00:00:00");
            String parmStartDateComp = u.OverrideBlank(this.request.QueryString["startDateComp"], "1900-01-02T00:00:00");
            String parmEndDateComp = u.OverrideBlank(this.request.QueryString["endDateComp"], "2079-01-01T00:00:00");
            Int32 parmYear = Convert.ToInt32(u.OverrideBlank(this.request.QueryString["year"], 1900));
            Int32 parmProjectMode = Convert.ToInt32((u.OverrideBlank(this.request.QueryString["projectMode"], 0)));
            String parmProject = u.OverrideBlank(this.request.QueryString["project"]);
            Int32 projectKeyOut = 0;
            String projectKeysOut = null;
            String parmCampaign = u.OverrideBlank(this.request.QueryString["campaign"]);
            Int64 campaignKeyOut = 0;
            String parmCampaignProjects = u.OverrideBlank(this.request.QueryString["campaignProjects"]);
            String parmCampaigns = u.OverrideBlank(this.request.QueryString["campaigns"]);
            String campaignKeysOut = null;
            String parmGLCompany = u.OverrideBlank(this.request.QueryString["glCompany"], string.Empty);
            Int64 glCompanyKeyOut = 0;
            String glCompanyKeyListOut = string.Empty;
            String parmAllocate = u.OverrideBlank(this.request.QueryString["allocate"], "hours");
            Int32 allocateKeyOut = 0;
            String parmSumSubTotals = u.OverrideBlank(this.request.QueryString["sumSubTotals"], string.Empty);
            Boolean sumSubTotals = false;
            String parmSubtractCosts = u.OverrideBlank(this.request.QueryString["subtractCosts"], string.Empty);
            Boolean parmSubtractCostsBeforeAllocationOut = false;
            String parmIncludeBudget = Convert.ToString(u.OverrideBlank(this.request.QueryString["includeBudget"], 0));
            int intIncludeBudget = 0;

            //Processing variables
            String startDateListOut = string.Empty; //Built off parmStartDate and parmStartDateComp for runmode 2 or from the year parameter for runmode 3
            String endDateListOut = string.Empty; //Built off parmEndDate and parmEndDateComp for runmode 2 or from the year parameter for runmode 3
            Int32 monthCounted;

            Int32 monthLoop;

            String errorList = "|";
            bool blnInvalidParms = false;
            String errorList2 = string.Empty;

            // The fiscal year's first month comes from the company preference FirstMonth, which
            // the rights property loads.
            Int32 firstCalMonth = Convert.ToInt32(u.OverrideBlank(rights.Pref["FirstMonth"], 1));
            String oneYearEnd = "";
            DateTime stdate;
            //Check Run Mode for  proper range
            if (!(parmRunMode > 0 && parmRunMode <= 3))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "Valid runMode values are 1-3";
                blnInvalidParms = true;
            }

            //Include YTD
            if (parmIncludeYTD.Length > 0)
            {
                // IncludeYTDInt is fixed here from the raw query value, before the run-mode logic
                // below can reset parmIncludeYTD.
                IncludeYTDInt = ValidBoolean(parmIncludeYTD, 0);
            }

            //Check start dates and enddates
            if (!validDate(parmStartDate))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmStartDate + "' in field startDate is not valid";
                blnInvalidParms = true;
            }
            if (!validDate(parmEndDate))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmEndDate + "' in field endDate is not valid";
                blnInvalidParms = true;
            }
            if (!validDate(parmStartDateComp))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmStartDateComp + "' in field startDateComp is not valid";
                blnInvalidParms = true;
            }
            if (!validDate(parmEndDateComp))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmEndDateComp + "' in field endendDateCompate is not valid";
                blnInvalidParms = true;
            }
            // year is required for mode 3; 1900 is its query fallback and means not given.
            if (parmRunMode == 3 && (parmYear == 1900))
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field year is required when using runMode 3 (1 Year Monthly).";
                blnInvalidParms = true;

            }

            //adjust the start date for year in code - for one time entries could have the start date = 2013-12-01 for example
            if (parmRunMode == 1)
            {
                // vbCBool accepts true/false words and numbers, so includeYTD=1 or true turns
                // year-to-date on, while yes does not.
                if (vbCBool(parmIncludeYTD))
                {
                    // Year-to-date turns the budget off: includeBudget is set to 0 before it is
                    // parsed further down.
                    parmIncludeBudget = "0";
                    stdate = Convert.ToDateTime(parmStartDate);

                    // The second range starts on the first day of the fiscal year that holds
                    // startDate. With FirstMonth 7, a start in March of year Y gives (Y-1)-07-01
                    // and a start in August gives Y-07-01. Both ranges end at endDate.
                    monthCounted = stdate.Year;
                    if (stdate.Month < firstCalMonth)
                    {
                        monthCounted -= 1;
                    }
                    oneYearEnd = monthCounted + "-" + (firstCalMonth < 10 ? "0" + firstCalMonth : firstCalMonth.ToString()) + "-01";
                    startDateListOut = parmStartDate + "," + oneYearEnd;
                    endDateListOut = parmEndDate + "," + parmEndDate;
                }
                else
                {
                    // Without year-to-date, mode 1 sends the same range twice.
                    startDateListOut = parmStartDate + "," + parmStartDate;
                    endDateListOut = parmEndDate + "," + parmEndDate;
                }
            }
            else
            {
                // Other run modes set the text to False, so the vbCBool call passed to the table
                // builder is false for them; only that later call sees this change.
                parmIncludeYTD = "False";
            }

            //Check project mode
            if (parmProjectMode < 0 || parmProjectMode > 2)
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "Valid projectMode values are 0-2";
                blnInvalidParms = true;
            }

            //Project Mode 0 or Single 
            if (parmProjectMode == 0)
            {
                // The lookup below runs even for an empty project, and a result of 0 adds the 'not
                // valid' message as well.
                if (parmProject == "")
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The field project is required when using runMode 1 (Single Project)";
                    blnInvalidParms = true;
                }
                // Keys go through Convert.ToInt32, so a project key beyond the Int32 range throws.
                projectKeyOut = Convert.ToInt32(dw.ValidProjectNumber(companyKey, parmProject));
                if (projectKeyOut == 0)
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmProject + "' in field project is not valid";
                    blnInvalidParms = true;
                }

            }

            //Build out projectKeyOut or projectKeysOut & campaignKeyOut or campaignKeysOut
            if (parmProjectMode == 1)
            {
                if (parmCampaignProjects.Length > 0)
                {
                    if (parmCampaign.Length == 0)
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "A campaign is required when using projectMode 1.";
                        blnInvalidParms = true;
                    }
                    else
                    {
                        List<long> projectKeys = new List<long>();
                        var strProjects = parmCampaignProjects.Split('|');
                        system.RemoveParameters(false);
                        system.AddParameter("@CompanyKey", companyKey, 0, 0);
                        system.AddParameter("@CampaignID", parmCampaign, 0, 0);
                        // The campaign is looked up by its ID; campaignKeyOut stays 0 when the
                        // converted row is null.
                        var campRow = u.getASObjectFromDataRow(system.ExecuteDataRow("sptCampaignGetByID"));

                        if (campRow != null)
                        {
                            campaignKeyOut = Convert.ToInt64(campRow["CampaignKey"]);
                        }
                        for (int i = 0; i <= strProjects.Length - 1; i++)
                        {
                            projectKeyOut = Convert.ToInt32(dw.ValidProjectNumber(companyKey, strProjects[i]));
                            if (projectKeyOut > 0)
                            {

                                // A listed project counts only when its CampaignKey equals the
                                // campaign's key; otherwise its number is reported with the
                                // campaign name.
                                if (u.OverrideBlank(u.getASObjectFromDataRow(dw.GetProjectRow(projectKeyOut))["CampaignKey"], 0) == campaignKeyOut)
                                {

                                    projectKeys.Add(projectKeyOut);

                                }
                                else
                                {
                                    if (errorList2.Length > 0)
                                        errorList2 += errorList;
                                    errorList2 += "The value '" + strProjects[i] + "' is not a valid project within the campaign '" + parmCampaign;
                                    blnInvalidParms = true;
                                }
                            }
                            else
                            {
                                if (errorList2.Length > 0)
                                    errorList2 += errorList;
                                errorList2 += "The value '" + strProjects[i] + "' in field campaignProjects is not valid";
                                blnInvalidParms = true;
                            }
                        }
                        // The project list is stored comma-separated only when no error has been
                        // recorded so far.
                        if (!blnInvalidParms)
                        {
                            projectKeysOut = getCommaSeparatedList(projectKeys);
                        }
                    }
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "At least 1 campaign project is required when using projectMode 1.";
                    blnInvalidParms = true;
                }
            }


            //Build out projectKeyOut or projectKeysOut & campaignKeyOut or campaignKeysOut
            if (parmProjectMode == 2)
            {
                if (parmCampaigns.Length > 0)
                {
                    // Each pipe-separated campaign ID is looked up by sptCampaignGetByID; a null
                    // row or a key of zero or less is an error.
                    var strCampaigns = parmCampaigns.Split('|');
                    List<long> campKeys = new List<long>();
                    for (int i = 0; i <= strCampaigns.Length - 1; i++)
                    {
                        ASObject entity;
                        Int64 valid = 0;
                        system.RemoveParameters(false);
                        system.AddParameter("@CompanyKey", companyKey, 0, 0);
                        system.AddParameter("@CampaignID", strCampaigns[i], 0, 0);
                        entity = u.getASObjectFromDataRow(system.ExecuteDataRow("sptCampaignGetByID"));
                        if (entity != null)
                        {
                            valid = Convert.ToInt64(entity["CampaignKey"]);
                        }
                        if (valid > 0)
                        {
                            campKeys.Add(valid);

                        }
                        else
                        {
                            if (errorList2.Length > 0)
                                errorList2 += errorList;
                            errorList2 += "The value '" + strCampaigns[i] + "' in field campaigns is not valid";
                            blnInvalidParms = true;
                        }

                    }
                    if (!blnInvalidParms)
                    {
                        campaignKeysOut = getCommaSeparatedList(campKeys);
                    }
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "At least 1 campaign is required when using projectMode 2.";
                    blnInvalidParms = true;
                }
            }


            //Build out glCompanyKeyOut
            if (parmGLCompany.Length > 0)
            {
                List<long> glCompKeys = new List<long>();
                var glCompanyList = parmGLCompany.Split('|');
                for (int i = 0; i <= glCompanyList.Length - 1; i++)
                {
                    // GL companies follow the same per-name lookup as the other reports, kept only
                    // when no error exists yet.
                    glCompanyKeyOut = Convert.ToInt64(dw.ValidGLCompany(companyKey, glCompanyList[i]));
                    if (glCompanyKeyOut > 0)
                    {
                        glCompKeys.Add(glCompanyKeyOut);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmGLCompany + "' in field glCompany is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    glCompanyKeyListOut = getCommaSeparatedList(glCompKeys);
                }
            }

            //Allocate
            if (parmAllocate.Length > 0)
            {
                // allocate defaults to hours; its error message names the field allocateBy
                // although the query key read is allocate.
                allocateKeyOut = Convert.ToInt32(dw.GetAllocateOHKey(parmAllocate));
                if (allocateKeyOut > 0)
                {
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmAllocate + "' in field allocateBy is not valid";
                    blnInvalidParms = true;
                }
            }

            //sumSubTotals - skip vbbool not going to check on this, but if its provided should be a boolean
            if (parmSumSubTotals.Length > 0)
            {
                sumSubTotals = ValidBoolean(parmSumSubTotals);
            }

            // subtractCost - skip vbbool not going to check on this, but if its provided should be a boolean
            if (parmSubtractCosts.Length > 0)
            {
                parmSubtractCostsBeforeAllocationOut = ValidBoolean(parmSubtractCosts);
            }

            //Include Budget
            if (parmIncludeBudget.Length > 0)
            {
                // Read after the year-to-date step above, so a forced 0 wins over the query value.
                intIncludeBudget = ValidBoolean(parmIncludeBudget, 0);
            }

            //Build out the return object

            var outcome = new ASObject();

            // On any failure the method returns before writing anything.
            if (blnInvalidParms)
            {
                ASObject err = new ASObject();
                err.Add("message", errorList2);
                outcome.Add("errors", err);
                return outcome;
            }


            if (parmRunMode == 2) //Only cares about start and end
            {
                // Mode 2 sends start,startComp and end,endComp, as in the client detail.
                startDateListOut = parmStartDate + "," + parmStartDateComp;
                endDateListOut = parmEndDate + "," + parmEndDateComp;
            }
            else if (parmRunMode == 3) //Builds out month's from the year parameter and the start month determined at top of this api for 12 months
            {
                // Twelve months starting from firstCalMonth in parmYear; the year goes up once,
                // the first time the month passes 12. With FirstMonth 4 and year Y the months are
                // Y-04 to Y-12, then (Y+1)-01 to (Y+1)-03. FirstMonth 1 stays within one year.
                monthLoop = 12;
                bool yearRolled = false;
                if (startDateListOut.Length == 0)
                {
                    for (byte i = 1; i <= monthLoop; i++)
                    {
                        monthCounted = (firstCalMonth + (i - 1));
                        if (monthCounted > 12)
                        {
                            if (!yearRolled)
                            {
                                parmYear += 1;
                                yearRolled = true;
                            }
                            monthCounted -= 12;
                        }
                        if (startDateListOut.Length > 0)
                        {
                            startDateListOut += ",";
                            endDateListOut += ",";
                        }
                        startDateListOut += parmYear + "-" + (monthCounted < 10 ? "0" + monthCounted : monthCounted.ToString()) + "-01";
                        endDateListOut += parmYear + "-" + (monthCounted < 10 ? "0" + monthCounted : monthCounted.ToString()) + "-" + u.LastDayOfMonth(monthCounted, ref parmYear);

                    }
                }
            }

            var target = new GALTEVIO.Reports.StandardReports.FinancialProfitByProjectDetail();
            // Both the single project key and the key list are sent, along with both campaign
            // forms; the unused ones keep 0 or null for the chosen projectMode.
            r.addParam("RunMode", parmRunMode);
            r.addParam("GLCompanyKeys", glCompanyKeyListOut);
            r.addParam("GLCompanyNames", "");
            r.addParam("StartDate", parmStartDate);
            r.addParam("EndDate", parmEndDate);
            r.addParam("StartDateList", startDateListOut);
            r.addParam("EndDateList", endDateListOut);
            r.addParam("Allocate", allocateKeyOut);
            r.addParam("SubtractCostsBeforeAllocation", parmSubtractCostsBeforeAllocationOut);
            r.addParam("IncludeYTD", IncludeYTDInt);
            r.addParam("ProjectMode", parmProjectMode);
            r.addParam("ProjectKey", projectKeyOut);
            r.addParam("ProjectKeys", projectKeysOut);
            r.addParam("CampaignKey", campaignKeyOut);
            r.addParam("CampaignKeys", campaignKeysOut);
            r.addParam("sumSubTotals", sumSubTotals);
            r.addParam("IncludeBudget", intIncludeBudget);

            //Run the report 
            results = target.getReport(r);

            //Build out Data table for the data and go back and forth
            System.Data.DataTable rpt = new System.Data.DataTable();


            ASObject reportData = (ASObject)results["data"];



            // vbCBool(parmIncludeYTD) is true only for run mode 1 with year-to-date, which makes
            // getNode fill the two-range columns.
            rpt = buildProjectPAndLDetailDataTable((ArrayList)reportData["columnDefinitions"], (Array)reportData["PLTree"], Convert.ToInt32(reportData["numColumns"]), parmRunMode, sumSubTotals, vbCBool(parmIncludeYTD));

            // The reply is written here; getHandler only handles the errors case for this report.
            APIBase.setupResponse(context, APIBase.StatusCodes.OK, 0, "application/json");

            response.Write("{\"event\": \"\",");
            response.Write("\"logid\":\"" + guid + "\",");
            response.Write("\"data\": {");
            response.Write("\"report\":[");
            foreach (System.Data.DataRow r1 in rpt.Rows)
            {
                if (cnt > 0)
                {
                    response.Write(",");
                }
                response.Write(jsonSer.SerializeASObject(u.getASObjectFromDataRow(r1), "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));

                cnt++;
                if (cnt == limit)
                {
                    break;
                }
            }
            response.Write("]}}");
            response.Flush();

            return outcome;
        }
        /// <summary>
        /// Runs the project profit and loss listing with the same flow as getClientPandL: layout
        /// and allocateBy are required, then optional filters are each resolved to a key and stored
        /// in dynamicOptions. The filters cover project type, project status, GL company, company
        /// type, client, campaign, client division, client product, salesperson, account manager,
        /// office, parent company, subtract costs and project closed. Campaign, division and
        /// product lookups use the client key (and products also the division key) resolved
        /// earlier, so those blocks must stay after client. Messages are pipe-joined and the
        /// listing runs only when none failed.
        /// </summary>
        public ASObject getProjectPandL()
        {
            var selectedColumns = this.request.QueryString["layout"];
            var parmAllocateBy = u.OverrideBlank(this.request.QueryString["allocateBy"], string.Empty);
            var parmStartDate = u.OverrideBlank(this.request.QueryString["startDate"], "1900-01-02T00:00:00");
            var parmEndDate = u.OverrideBlank(this.request.QueryString["endDate"], "2079-01-01T00:00:00");
            var allocateKey = 0L;
            var parmGLCompany = u.OverrideBlank(this.request.QueryString["glCompany"], string.Empty);
            var glCompanyKey = 0L;
            var parmCompanyType = u.OverrideBlank(this.request.QueryString["companyType"], string.Empty);
            var companyTypeKey = 0L;
            var parmOffice = u.OverrideBlank(this.request.QueryString["office"], string.Empty);
            var officeKey = 0L;
            var parmProjectType = u.OverrideBlank(this.request.QueryString["projectType"], string.Empty);
            var projectTypeKey = 0L;
            var parmProjectStatus = u.OverrideBlank(this.request.QueryString["projectStatus"], string.Empty);
            var projectStatusKey = 0L;
            var parmClient = u.OverrideBlank(this.request.QueryString["client"], string.Empty);
            var clientKey = 0L;
            var parmCampaignID = u.OverrideBlank(this.request.QueryString["campaignID"], string.Empty);
            var campaignKey = 0L;
            // The query keys clientDivion and clientPrducts are read with exactly this spelling.
            var parmClientDivision = u.OverrideBlank(this.request.QueryString["clientDivion"], string.Empty);
            var clientDivisionKey = 0L;
            var parmClientProducts = u.OverrideBlank(this.request.QueryString["clientPrducts"], string.Empty);
            var clientProductKey = 0L;
            var parmAccountManager = u.OverrideBlank(this.request.QueryString["accountManager"], string.Empty);
            var accountManagerKey = 0L;
            var parmSalesPerson = u.OverrideBlank(this.request.QueryString["salesPerson"], string.Empty);
            var salesPersonKey = 0L;
            var parmParentCompany = u.OverrideBlank(this.request.QueryString["parentCompany"], string.Empty);
            var parentCompanyKey = 0L;
            var parmSubtractCosts = u.OverrideBlank(this.request.QueryString["subtractCosts"], string.Empty);
            var parmProjectClosed = u.OverrideBlank(this.request.QueryString["projectClosed"], string.Empty);
            var projectClosedKey = Convert.ToInt16(0);
            var reportKey = 0L;
            var errorList = "|";

            var dynamicOptions = new ASObject();

            bool blnInvalidParms = false;
            string errorList2 = string.Empty;

            //layout
            if (selectedColumns.Length > 0)
            {
                // As in the client listing, an unknown name and a report without view rights both
                // give key 0.
                reportKey = getReportKeyByName(selectedColumns);
                if (reportKey > 0)
                {
                    dynamicOptions["reportKey"] = reportKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + selectedColumns + "' in field layout is not valid";
                    blnInvalidParms = true;
                }
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field layout is required";
                blnInvalidParms = true;
            }

            // The definition is loaded before the filters so myRpt holds groups and columns for
            // the final reformat, even when the layout failed.
            var rptMan = new GALTEVIO.Reports.Framework.Platinum.ReportingManager();
            var rptParms = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            rptParms.clearParams();
            rptParms.addParam("reportKey", reportKey);
            var myRpt = rptMan.loadReport(rptParms);
            loadReport(myRpt);

            //allocate by
            if (parmAllocateBy.Length > 0)
            {
                allocateKey = Convert.ToInt64(dw.GetAllocateOHKey(parmAllocateBy));
                if (allocateKey > 0)
                {
                    dynamicOptions["AllocateKey"] = allocateKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmAllocateBy + "' in field allocateBy is not valid";
                    blnInvalidParms = true;
                }
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field allocatedBy is required";
                blnInvalidParms = true;
            }

            //start date
            if (validDate(parmStartDate))
            {
                dynamicOptions["StartDate"] = parmStartDate;
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmStartDate + "' in field startDate is not valid";
                blnInvalidParms = true;
            }

            //end date
            if (validDate(parmEndDate))
            {
                dynamicOptions["EndDate"] = parmEndDate;
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmEndDate + "' in field endDate is not valid";
                blnInvalidParms = true;
            }

            //project type
            if (parmProjectType.Length > 0)
            {
                // Project types are pipe-separated names resolved one by one and stored
                // comma-separated under ProjectTypeKey when no error exists yet.
                List<long> projectTypeKeys = new List<long>();
                var strProjectType = parmProjectType.Split('|');

                for (int i = 0; i <= strProjectType.Length - 1; i++)
                {
                    projectTypeKey = Convert.ToInt64(dw.validProjectType(companyKey, strProjectType[i]));
                    if (projectTypeKey > 0)
                    {
                        projectTypeKeys.Add(projectTypeKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmProjectType + "' in field Project Type is not valid";
                        blnInvalidParms = true;
                    }
                }
                if (!blnInvalidParms)
                {
                    dynamicOptions["ProjectTypeKey"] = getCommaSeparatedList(projectTypeKeys);
                }
            }

            //project status
            if (parmProjectStatus.Length > 0)
            {
                // Statuses follow the same pattern under ProjectStatusKey.
                List<long> statusTypeKeys = new List<long>();
                var strProjectStatus = parmProjectStatus.Split('|');
                for (int i = 0; i <= strProjectStatus.Length - 1; i++)
                {
                    projectStatusKey = Convert.ToInt64(dw.validProjectStatus(companyKey, strProjectStatus[i]));
                    if (projectStatusKey > 0)
                    {
                        statusTypeKeys.Add(projectStatusKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmProjectStatus + "' in field Project Status is not valid";
                        blnInvalidParms = true;
                    }
                }
                if (!blnInvalidParms)
                {
                    dynamicOptions["ProjectStatusKey"] = getCommaSeparatedList(statusTypeKeys);
                }
            }

            // GL company
            if (parmGLCompany.Length > 0)
            {
                List<long> glCompKeys = new List<long>();
                var glCompanyList = parmGLCompany.Split('|');
                for (int i = 0; i <= glCompanyList.Length - 1; i++)
                {
                    glCompanyKey = Convert.ToInt64(dw.ValidGLCompany(companyKey, glCompanyList[i]));
                    if (glCompanyKey > 0)
                    {
                        glCompKeys.Add(glCompanyKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmGLCompany + "' in field glCompany is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["GLCompanyKeys"] = getCommaSeparatedList(glCompKeys);
                }
            }

            //company type
            if (parmCompanyType.Length > 0)
            {
                companyTypeKey = Convert.ToInt64(dw.validCompanyType(companyKey, parmCompanyType));
                // 'all company types' (any case) is accepted whatever key it resolves to.
                if (companyTypeKey > 0 || parmCompanyType.ToLower() == "all company types")
                {
                    dynamicOptions["CompanyTypeKey"] = companyTypeKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmCompanyType + "' in field Company Type is not valid";
                    blnInvalidParms = true;
                }
            }

            // client
            if (parmClient.Length > 0)
            {
                // A client must resolve to a key above zero; the key stays 0 when no client was
                // given.
                clientKey = Convert.ToInt64(dw.ValidClient(companyKey, parmClient));
                if (clientKey > 0)
                {
                    dynamicOptions["ClientKey"] = clientKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmClient + "' in field Client is not valid";
                    blnInvalidParms = true;
                }

            }

            // campaign 
            if (parmCampaignID.Length > 0)
            {
                // The campaign lookup takes the client key from above, which is 0 when no client
                // was given. 'all campaigns' (any case) is accepted regardless of the result.
                campaignKey = Convert.ToInt64(dw.ValidCampaign(companyKey, clientKey, parmCampaignID, 0));
                if (campaignKey > 0 || parmCampaignID.ToLower() == "all campaigns")
                {
                    dynamicOptions["CampaignKey"] = campaignKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmCampaignID + "' in field Campaign ID is not valid";
                    blnInvalidParms = true;
                }

            }

            // client division
            if (parmClientDivision.Length > 0)
            {
                // The division lookup is scoped by the client key from above.
                clientDivisionKey = Convert.ToInt64(dw.validClientDivision(companyKey, clientKey, parmClientDivision));
                if (clientDivisionKey > 0)
                {
                    dynamicOptions["ClientDivisionKey"] = clientDivisionKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmClientDivision + "' in field Client Division is not valid";
                    blnInvalidParms = true;
                }

            }

            // client products
            if (parmClientProducts.Length > 0)
            {
                // The product lookup is scoped by both the client key and the division key from
                // above.
                clientProductKey = Convert.ToInt64(dw.validClientProduct(companyKey, clientKey, clientDivisionKey, parmClientProducts));
                if (clientProductKey > 0)
                {
                    dynamicOptions["ClientProductsKey"] = clientProductKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmClientProducts + "' in field Client Products is not valid";
                    blnInvalidParms = true;
                }

            }

            //sales person
            if (parmSalesPerson.Length > 0)
            {
                // Salesperson and account manager are resolved as employee users.
                salesPersonKey = Convert.ToInt64(dw.validUser(companyKey, request.QueryString["salesPerson"], GALTEVIO.Framework.UserType.Employee));
                if (salesPersonKey > 0)
                {
                    dynamicOptions["SalesPersonKey"] = salesPersonKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmSalesPerson + "' in field salesPerson is not valid";
                    blnInvalidParms = true;
                }
            }

            //account managers
            if (parmAccountManager.Length > 0)
            {
                accountManagerKey = Convert.ToInt64(dw.validUser(companyKey, parmAccountManager, GALTEVIO.Framework.UserType.Employee));
                if (accountManagerKey > 0)
                {
                    dynamicOptions["AccountManagerKey"] = accountManagerKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmAccountManager + "' in field accountManager is not valid";
                    blnInvalidParms = true;
                }
            }

            // office
            if (parmOffice.Length > 0)
            {
                // Offices are pipe-separated and stored comma-separated when no error exists yet.
                List<long> officeKeys = new List<long>();
                var officeList = parmOffice.Split('|');
                for (int i = 0; i <= officeList.Length - 1; i++)
                {
                    officeKey = Convert.ToInt64(dw.ValidOffice(companyKey, officeList[i]));
                    if (officeKey > 0)
                    {
                        officeKeys.Add(officeKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmOffice + "' in field office is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["OfficeKeys"] = getCommaSeparatedList(officeKeys);
                }
            }



            //parent company
            if (parmParentCompany.Length > 0)
            {
                parentCompanyKey = Convert.ToInt64(dw.validCompanyName(companyKey, parmParentCompany));
                if (parentCompanyKey > 0)
                {
                    dynamicOptions["ParentCompanyKey"] = parentCompanyKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmParentCompany + "' in field parentCompany is not valid";
                    blnInvalidParms = true;
                }
            }

            //subtract costs
            if (parmSubtractCosts.Length > 0)
            {
                // Stored as a bool from ValidBoolean.
                dynamicOptions["SubtractCostsBeforeAllocation"] = ValidBoolean(parmSubtractCosts);
            }


            //Project closed - no key id
            if (parmProjectClosed.Length > 0)
            {
                // validProjectClosed maps all to -1, yes to 1 and no to 0, and other text through
                // ValidBoolean to -1 or 0.
                projectClosedKey = validProjectClosed(parmProjectClosed);
                if (projectClosedKey >= -1)
                {
                    dynamicOptions["ProjectClosed"] = projectClosedKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmProjectClosed + "' in field Project Closed is not valid";
                    blnInvalidParms = true;
                }

            }

            rptParms.addParam("dynamicOptions", dynamicOptions);
            rptParms.addParam("report", myRpt);

            var results = new ASObject();
            if (!blnInvalidParms)
            {
                // The listing runs only when every filter resolved; otherwise the result carries
                // errors.message.
                results = rptMan.runListing(rptParms);
            }
            else
            {
                var errorMessage = new ASObject();
                errorMessage["message"] = errorList2;
                results.Add("errors", errorMessage);
            }


            if (selectedColumns.Length > 0)
            {
                // The rows are trimmed and relabelled to the layout; a result without data is
                // skipped inside.
                reformatTableToMatchLayout(myRpt, results);
            }
            return results;
        }

        /// <summary>
        /// Runs the project budget analysis listing from query values, with the same layout,
        /// validation and error flow as the other listings. Filters cover project, date range name,
        /// dates, GL company, offices, planning project, project types, team, statuses, billing
        /// statuses, billing group, several flags, parent company, clients, campaign, client
        /// division, client product and the account, project and billing managers. Multi-valued
        /// fields are pipe-separated and stored comma-separated. Flags are stored as 1 or 0. The
        /// listing runs only when nothing failed, and the rows are then fitted to the layout.
        /// </summary>
        public ASObject getProjectBudgetAnalysis()
        {
            var selectedColumns = this.request.QueryString["layout"];
            var parmProjectNumber = u.OverrideBlank(this.request.QueryString["projectNumber"], string.Empty);
            var parmDateRangeName = u.OverrideBlank(this.request.QueryString["dateRangeName"], string.Empty);
            var parmStartDate = u.OverrideBlank(this.request.QueryString["startDate"], "1900-01-02T00:00:00");
            var parmEndDate = u.OverrideBlank(this.request.QueryString["endDate"], "2079-01-01T00:00:00");
            var projectKey = 0L;
            var dateRangeKey = 0L;
            var firstCalMonth = Convert.ToInt32(u.OverrideBlank(rights.Pref["FirstMonth"], 1));
            var parmLimitPOA = u.OverrideBlank(this.request.QueryString["limitPOA"], string.Empty);
            var parmGLCompany = u.OverrideBlank(this.request.QueryString["glCompany"], string.Empty);
            var glCompanyKeyLocal = Convert.ToInt64(0);
            var parmCompanyType = u.OverrideBlank(this.request.QueryString["companyType"], string.Empty);
            var parmOffices = u.OverrideBlank(this.request.QueryString["offices"], string.Empty);
            var officeKey = 0L;
            var parmPlanningNumber = u.OverrideBlank(this.request.QueryString["planningNumber"], string.Empty);
            var planningProjectKey = 0L;
            var parmProjectTypes = u.OverrideBlank(this.request.QueryString["projectTypes"], string.Empty);
            var projectTypeKey = 0L;
            var parmTeamName = u.OverrideBlank(this.request.QueryString["teamName"], string.Empty);
            var teamKey = 0L;
            var parmProjectStatuss = u.OverrideBlank(this.request.QueryString["projectStatuss"], string.Empty);
            var projectStatusKey = 0L;
            var parmProjectBillings = u.OverrideBlank(this.request.QueryString["projectBillings"], string.Empty);
            var projectBillingsKey = 0L;
            var parmBillingGroup = u.OverrideBlank(this.request.QueryString["billingGroup"], string.Empty);
            var parmBillingGroupName = u.OverrideBlank(this.request.QueryString["billingGroupName"], string.Empty);
            var billingGroupKey = 0L;
            var parmProjectHasBW = u.OverrideBlank(this.request.QueryString["projectHasBW"], string.Empty);
            var boolProjectHasBW = 0;
            var parmActive = u.OverrideBlank(this.request.QueryString["active"], "-1");
            var Active = -1;
            var parmClosed = u.OverrideBlank(this.request.QueryString["closed"], "0");
            var parmNotClosedBefore = u.OverrideBlank(this.request.QueryString["notClosedBefore"], string.Empty);
            var parmCurrencyID = u.OverrideBlank(this.request.QueryString["CurrencyID"], string.Empty);
            var currencyKey = 0L;
            var parmParentCompany = u.OverrideBlank(this.request.QueryString["parentCompany"], string.Empty);
            var parentClientKey = 0L;
            var parmClientNames = u.OverrideBlank(this.request.QueryString["clientNames"], string.Empty);
            var clientKeyLocal = 0L;
            var parmCampaignID = u.OverrideBlank(this.request.QueryString["campaignID"], string.Empty);
            var campaignKeyLocal = 0L;
            var parmActiveCO = u.OverrideBlank(this.request.QueryString["activeCO"], "0");
            var activeCampaignsOnlyBool = 0;
            var parmAccountManagers = u.OverrideBlank(this.request.QueryString["accountManagers"], string.Empty);
            var accountManagerKeyLocal = 0L;
            var parmProjectManagers = u.OverrideBlank(this.request.QueryString["projectManagers"], string.Empty);
            var projectManagerKeyLocal = 0L;
            var sBillingManagerName = u.OverrideBlank(this.request.QueryString["sBillingManagerName"], string.Empty);
            var billingManagerKey = 0L;
            var parmDivisionName = u.OverrideBlank(this.request.QueryString["divisionName"], string.Empty);
            var divisionKeyLocal = 0L;
            var parmProductName = u.OverrideBlank(this.request.QueryString["productName"], string.Empty);
            var productKeyLocal = 0L;
            var reportKey = 0L;
            var errorList = "|";

            var dynamicOptions = new ASObject();

            bool blnInvalidParms = false;
            string errorList2 = string.Empty;


            //layout
            if (selectedColumns.Length > 0)
            {
                // Unknown names and reports without view rights both give 0.
                reportKey = getReportKeyByName(selectedColumns);
                if (reportKey > 0)
                {
                    dynamicOptions["reportKey"] = reportKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + selectedColumns + "' in field layout is not valid";
                    blnInvalidParms = true;
                }
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The field layout is required";
                blnInvalidParms = true;
            }

            //report man
            var rptMan = new GALTEVIO.Reports.Framework.Platinum.ReportingManager();
            var rptParms = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            rptParms.clearParams();
            rptParms.addParam("reportKey", reportKey);
            var myRpt = rptMan.loadReport(rptParms);

            loadReport(myRpt);

            // project number
            if (parmProjectNumber.Length > 0)
            {
                // The project number is resolved to a single key; only keys above zero are
                // accepted.
                projectKey = Convert.ToInt64(dw.ValidProjectNumber(companyKey, parmProjectNumber, -1, 0));
                if (projectKey > 0)
                {
                    dynamicOptions["ProjectKey"] = projectKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmProjectNumber + "' in field Project Number is not valid";
                    blnInvalidParms = true;
                }
            }

            //date range
            if (parmDateRangeName.Length > 0)
            {
                // validDateRangeName returns -2 for an unknown name, so anything above -2 is
                // accepted: custom is -1 and all is 0.
                dateRangeKey = validDateRangeName(parmDateRangeName);
                if (dateRangeKey > -2)
                {
                    dynamicOptions["DateRangeKey"] = dateRangeKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmDateRangeName + "' in field Date Range Name is not valid";
                    blnInvalidParms = true;
                }

            }

            //start date
            if (validDate(parmStartDate))
            {
                dynamicOptions["StartDate"] = parmStartDate;
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmStartDate + "' in field startDate is not valid";
                blnInvalidParms = true;
            }

            //end date
            if (validDate(parmEndDate))
            {
                dynamicOptions["EndDate"] = parmEndDate;
            }
            else
            {
                if (errorList2.Length > 0)
                    errorList2 += errorList;
                errorList2 += "The value '" + parmEndDate + "' in field endDate is not valid";
                blnInvalidParms = true;
            }

            //project has budget warning
            if (parmProjectHasBW.Length > 0)
            {
                // The flags here (projectHasBW, limitPOA, activeCO) are stored as 1 for true, 1 or
                // yes and as 0 for anything else.
                dynamicOptions["ProjectHasBudgetWarning"] = ValidBoolean(parmProjectHasBW, 0);
            }



            //glcompany
            if (parmGLCompany.Length > 0)
            {
                // Unlike the other reports, a single GL company name is resolved here, stored
                // under GLCompanyKey.
                glCompanyKeyLocal = Convert.ToInt64(dw.ValidGLCompanyName(companyKey, parmGLCompany, -1));
                if (glCompanyKeyLocal > 0)
                {
                    dynamicOptions["GLCompanyKey"] = glCompanyKeyLocal;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmGLCompany + "' in field Gl Company Name is not valid";
                    blnInvalidParms = true;

                }
            }

            //offices
            if (parmOffices.Length > 0)
            {
                List<long> officeKeys = new List<long>();
                var officeList = parmOffices.Split('|');
                for (int i = 0; i <= officeList.Length - 1; i++)
                {
                    officeKey = Convert.ToInt64(dw.ValidOffice(companyKey, officeList[i]));
                    if (officeKey > 0)
                    {
                        officeKeys.Add(officeKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmOffices + "' in field office is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["OfficeKeys"] = getCommaSeparatedList(officeKeys);
                }
            }

            //planning Number
            if (parmPlanningNumber.Length > 0)
            {
                // The planning project uses the same project-number lookup; its error message
                // names the Project Number field.
                planningProjectKey = Convert.ToInt64(dw.ValidProjectNumber(companyKey, parmPlanningNumber, -1, 0));
                if (planningProjectKey > 0)
                {
                    dynamicOptions["PlanningProjectKey"] = planningProjectKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmPlanningNumber + "' in field Project Number is not valid";
                    blnInvalidParms = true;
                }

            }

            //project type
            if (parmProjectTypes.Length > 0)
            {
                List<long> projectTypeKeys = new List<long>();
                var strProjectType = parmProjectTypes.Split('|');

                for (int i = 0; i <= strProjectType.Length - 1; i++)
                {
                    projectTypeKey = Convert.ToInt64(dw.validProjectType(companyKey, strProjectType[i]));
                    if (projectTypeKey > 0)
                    {
                        projectTypeKeys.Add(projectTypeKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmProjectTypes + "' in field Project Type is not valid";
                        blnInvalidParms = true;
                    }
                }
                if (!blnInvalidParms)
                {
                    dynamicOptions["ProjectTypeKey"] = getCommaSeparatedList(projectTypeKeys);
                }
            }

            //team Name
            if (parmTeamName.Length > 0)
            {
                // The team name is resolved to a single key.
                teamKey = Convert.ToInt64(dw.ValidTeamName(companyKey, parmTeamName));
                if (teamKey > 0)
                {
                    dynamicOptions["TeamKey"] = teamKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmTeamName + "' in field Team Name is not valid";
                    blnInvalidParms = true;
                }

            }

            //project status
            if (parmProjectStatuss.Length > 0)
            {
                List<long> statusTypeKeys = new List<long>();
                var strProjectStatus = parmProjectStatuss.Split('|');
                for (int i = 0; i <= strProjectStatus.Length - 1; i++)
                {
                    // Statuses are stored under ProjectStatusKeys here, plural, unlike the project
                    // P&L's ProjectStatusKey.
                    projectStatusKey = Convert.ToInt64(dw.validProjectStatus(companyKey, strProjectStatus[i]));
                    if (projectStatusKey > 0)
                    {
                        statusTypeKeys.Add(projectStatusKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmProjectStatuss + "' in field Project Status is not valid";
                        blnInvalidParms = true;
                    }
                }
                if (!blnInvalidParms)
                {
                    dynamicOptions["ProjectStatusKeys"] = getCommaSeparatedList(statusTypeKeys);
                }
            }

            //projectBillings
            if (parmProjectBillings.Length > 0)
            {
                List<long> projectBillings = new List<long>();
                var strprojectBillings = parmProjectBillings.Split('|');
                for (int i = 0; i <= strprojectBillings.Length - 1; i++)
                {
                    // Billing statuses follow the same pipe-separated pattern.
                    projectBillingsKey = Convert.ToInt64(dw.validProjectBillingStatus(companyKey, strprojectBillings[i]));
                    if (projectBillingsKey > 0)
                    {
                        projectBillings.Add(projectBillingsKey);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmProjectBillings + "' in field Project Billing Status is not valid";
                        blnInvalidParms = true;
                    }
                }
                if (!blnInvalidParms)
                {
                    dynamicOptions["ProjectBillingStatusKeys"] = getCommaSeparatedList(projectBillings);
                }
            }

            //billing group
            if (parmBillingGroup.Length > 0)
            {
                // The billing group is resolved with fixed extra arguments; billingGroupName is
                // stored beside the key without its own check.
                billingGroupKey = Convert.ToInt64(dw.ValidBillingGroup(companyKey, parmBillingGroup, 1, -1, 0, 0, "transactions"));
                if (billingGroupKey > 0)
                {
                    dynamicOptions["BillingGroupKey"] = billingGroupKey;
                    dynamicOptions["BillingGroupName"] = parmBillingGroupName;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmBillingGroup + "' in field Billing Group Name is not valid";
                    blnInvalidParms = true;
                }

            }


            //Limit Projects on Activity
            if (parmLimitPOA.Length > 0)
            {
                dynamicOptions["LimitProjectsOnActivty"] = ValidBoolean(parmLimitPOA, 0);
            }


            //Active = not zero
            if (parmActive.Length > 0)
            {
                // active and closed go through validActive: -1, 1 and 0 are kept, and other text
                // becomes -1 when ValidBoolean accepts it and 0 otherwise. Their query fallbacks
                // are -1 for active and 0 for closed.
                dynamicOptions["Active"] = validActive(parmActive);
            }
            //closed - not zero
            if (parmClosed.Length > 0)
            {
                dynamicOptions["Closed"] = validActive(parmClosed);
            }

            //notclosedbefore
            if (parmNotClosedBefore.Length > 0)
            {
                // An optional date; a value that fails validDate is an error.
                if (validDate(parmNotClosedBefore))
                {
                    dynamicOptions["NotClosedBefore"] = parmNotClosedBefore;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmNotClosedBefore + "' in field Not Closed Before Date is not valid";
                    blnInvalidParms = true;
                }
            }

            //currencyID
            if (parmCurrencyID.Length > 0)
            {
                dynamicOptions["CurrencyID"] = currencyKey;
            }
            //parentCompany
            if (parmParentCompany.Length > 0)
            {
                // The parent company is resolved with the client lookup and stored as
                // ParentClientKey.
                parentClientKey = Convert.ToInt64(dw.ValidClient(companyKey, parmParentCompany));
                if (parentClientKey > 0)
                {
                    dynamicOptions["ParentClientKey"] = parentClientKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmParentCompany + "' in field Parent Company Name is not valid";
                    blnInvalidParms = true;
                }

            }

            // client Names
            if (parmClientNames.Length > 0)
            {
                List<long> clientKeys = new List<long>();
                var clientNameList = parmClientNames.Split('|');
                for (int i = 0; i <= clientNameList.Length - 1; i++)
                {
                    // Client names are pipe-separated and stored comma-separated under ClientKeys
                    // when no error exists yet.
                    clientKeyLocal = Convert.ToInt64(dw.ValidClient(companyKey, clientNameList[i]));
                    if (clientKeyLocal > 0)
                    {
                        clientKeys.Add(clientKeyLocal);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmClientNames + "' in field Client Names is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["ClientKeys"] = getCommaSeparatedList(clientKeys);
                }
            }


            //campaignID
            if (parmCampaignID.Length > 0)
            {
                // The campaign lookup uses client key 0 here, so it is not tied to any chosen
                // client. 'all campaigns' (any case) is accepted regardless of the result.
                campaignKeyLocal = Convert.ToInt64(dw.ValidCampaign(companyKey, 0, parmCampaignID, 0, -1));
                if (campaignKeyLocal > 0 || parmCampaignID.ToLower() == "all campaigns")
                {
                    dynamicOptions["CampaignKey"] = campaignKeyLocal;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmCampaignID + "' in field Campaign ID is not valid";
                    blnInvalidParms = true;
                }
            }

            //active campaigns only
            if (parmActiveCO.Length > 0)
            {
                dynamicOptions["ActiveCampaignsOnly"] = ValidBoolean(parmActiveCO, 0);
            }

            //division Name
            if (parmDivisionName.Length > 0)
            {
                // Division and product are resolved by name alone, not scoped by a client as in
                // the project P&L.
                divisionKeyLocal = Convert.ToInt64(dw.validClientDivisionName(companyKey, parmDivisionName, -1));
                if (divisionKeyLocal > 0)
                {
                    dynamicOptions["ClientDivisionKey"] = divisionKeyLocal;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmDivisionName + "' in field Client Division is not valid";
                    blnInvalidParms = true;
                }
            }

            // product Name
            if (parmProductName.Length > 0)
            {
                productKeyLocal = Convert.ToInt64(dw.validClientProductName(companyKey, parmProductName, -1));
                if (productKeyLocal > 0)
                {
                    dynamicOptions["ClientProductKey"] = productKeyLocal;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + parmProductName + "' in field Client Products is not valid";
                    blnInvalidParms = true;
                }
            }

            //account managers
            if (parmAccountManagers.Length > 0)
            {
                List<long> accountManagerKeys = new List<long>();
                var accountManagersList = parmAccountManagers.Split('|');
                for (int i = 0; i <= accountManagersList.Length - 1; i++)
                {
                    // Account and project managers are pipe-separated lists of employee users,
                    // stored comma-separated.
                    accountManagerKeyLocal = Convert.ToInt64(dw.validUser(companyKey, accountManagersList[i], GALTEVIO.Framework.UserType.Employee, -1, 0));
                    if (accountManagerKeyLocal > 0)
                    {
                        accountManagerKeys.Add(accountManagerKeyLocal);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmAccountManagers + "' in field Account Manager Names is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["AccountManagerKeys"] = getCommaSeparatedList(accountManagerKeys);
                }
            }

            // project managers
            if (parmProjectManagers.Length > 0)
            {
                List<long> projectManagerKeys = new List<long>();
                var projectManagersList = parmProjectManagers.Split('|');
                for (int i = 0; i <= projectManagersList.Length - 1; i++)
                {
                    projectManagerKeyLocal = Convert.ToInt64(dw.validUser(companyKey, projectManagersList[i], GALTEVIO.Framework.UserType.Employee, -1, 0));
                    if (projectManagerKeyLocal > 0)
                    {
                        projectManagerKeys.Add(projectManagerKeyLocal);
                    }
                    else
                    {
                        if (errorList2.Length > 0)
                            errorList2 += errorList;
                        errorList2 += "The value '" + parmProjectManagers + "' in field Project Manager Names is not valid";
                        blnInvalidParms = true;
                    }
                }

                if (!blnInvalidParms)
                {
                    dynamicOptions["ProjectManagerKeys"] = getCommaSeparatedList(projectManagerKeys);
                }
            }

            // billing manager
            if (sBillingManagerName.Length > 0)
            {
                // The billing manager is a single employee user.
                billingManagerKey = Convert.ToInt64(dw.validUser(companyKey, sBillingManagerName, GALTEVIO.Framework.UserType.Employee, -1, 0));
                if (billingManagerKey > 0)
                {
                    dynamicOptions["BillingManagerKey"] = billingManagerKey;
                }
                else
                {
                    if (errorList2.Length > 0)
                        errorList2 += errorList;
                    errorList2 += "The value '" + sBillingManagerName + "' in field Billing Manager Name is not valid";
                    blnInvalidParms = true;
                }
            }

            rptParms.addParam("dynamicOptions", dynamicOptions);
            rptParms.addParam("report", myRpt);

            var results = new ASObject();
            if (!blnInvalidParms)
            {
                // runListing receives the loaded report and the dynamicOptions built above.
                results = rptMan.runListing(rptParms);
            }
            else
            {
                var errorMessage = new ASObject();
                errorMessage["message"] = errorList2;
                results.Add("errors", errorMessage);
            }


            if (selectedColumns.Length > 0)
            {
                reformatTableToMatchLayout(myRpt, results);
            }

            return results;
        }

        #region Parse Utilities
        /// <summary>
        /// Reads a flag: true, 1 or yes in any case give true; anything else gives false.
        /// </summary>
        private Boolean ValidBoolean(string UserInput)
        {
            switch (u.OverrideBlank((String)UserInput).ToString().ToLower())
            {
                case "true":
                case "1":
                case "yes":
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Integer form of the flag: true, 1 or yes give 1, and anything else returns Override
        /// converted to Int32. For example, ValidBoolean("no", 0) is 0 and ValidBoolean("x", -1) is
        /// -1.
        /// </summary>
        private Int32 ValidBoolean(string UserInput, object Override)
        {
            switch (u.OverrideBlank((String)UserInput).ToString().ToLower())
            {
                case "true":
                case "1":
                case "yes":
                    return 1;
                default:
                    return Convert.ToInt32(Override);
            }
        }
        /// <summary>
        /// A looser boolean parse than ValidBoolean. Null or empty is false, the words true and
        /// false in any case parse directly, and any number is true unless it is zero. Everything
        /// else, yes included, is false. So 2 and -1 give true and 0 gives false.
        /// </summary>
        private Boolean vbCBool(string s)
        {
            if (string.IsNullOrEmpty(s)) return false;

            //booleans
            bool b;
            if (Boolean.TryParse(s, out b)) return b;

            //number
            double d;
            if (Double.TryParse(s, out d)) return (d != 0);

            //everything else
            return false;
        }
        /// <summary>
        /// Checks a date string, treating an empty string as valid. Otherwise the text is converted
        /// by u.ToSystemDate under the user's culture and rejected if u.ErrorCount rose during the
        /// conversion or u.ValidateDate refuses the result. An exception, such as .Length on a null
        /// input, is recorded with appendError and counts as invalid.
        /// </summary>
        public Boolean validDate(String UserInput)
        {
            try
            {
                var errorCount = Convert.ToInt32(u.ErrorCount);
                String newDate;
                if (UserInput.Length > 0)
                {
                    newDate = u.ToSystemDate(UserInput, "Error", rights.Culture);
                    //Errors
                    if ((Convert.ToInt32(u.ErrorCount) > errorCount) || (!u.ValidateDate(ref newDate)))
                    {
                        return false;
                    }
                    //No errors
                    else
                    {
                        return true;
                    }
                }
                //Nothing to validate should be null value
                else
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                appendError("validDate: " + ex.Message);
                return false;
            }


        }
        /// <summary>
        /// Maps the projectClosed text, ignoring case: all gives -1, yes 1, no 0. Other text gives
        /// -1 when ValidBoolean accepts it, so true or 1 behaves like all, and 0 otherwise. The
        /// result is always -1, 0 or 1.
        /// </summary>
        private Int16 validProjectClosed(String UserInput)
        {
            Int16 projectClosed;
            switch (UserInput.ToLower())
            {
                case "all":
                    projectClosed = -1;
                    break;
                case "yes":
                    projectClosed = 1;
                    break;
                case "no":
                    projectClosed = 0;
                    break;
                default:
                    projectClosed = ValidBoolean(UserInput) ? (Int16)(-1) : (Int16)0;
                    break;
            }
            return projectClosed;


        }
        /// <summary>
        /// Maps active or closed text: -1, 1 and 0 are kept as numbers. Other text gives -1 when
        /// ValidBoolean accepts it (true or yes) and 0 otherwise, so the result is always -1, 0 or
        /// 1.
        /// </summary>
        private Int16 validActive(String UserInput)
        {

            Int16 activeStatus;
            switch (UserInput.ToLower())
            {
                case "-1":
                    activeStatus = -1;
                    break;
                case "1":
                    activeStatus = 1;
                    break;
                case "0":
                    activeStatus = 0;
                    break;
                default:
                    activeStatus = ValidBoolean(UserInput) ? (Int16)(-1) : (Int16)0;
                    break;
            }

            return activeStatus;


        }
        /// <summary>
        /// Maps a date range name, ignoring case, to its numeric code; the codes do not follow name
        /// order, for example this year is 27 and last year 25. Unknown names give -2, which the
        /// caller treats as invalid.
        /// </summary>
        private Int16 validDateRangeName(String UserInput)
        {
            Int16 result = -2;
            switch (UserInput.ToLower())
            {
                case "custom":
                    result = -1;
                    break;
                case "all":
                    result = 0;
                    break;
                case "today":
                    result = 1;
                    break;
                case "on or before today":
                    result = 24;
                    break;
                case "this week":
                    result = 2;
                    break;
                case "this week-to-date":
                    result = 3;
                    break;
                case "this month":
                    result = 4;
                    break;
                case "this month-to-date":
                    result = 5;
                    break;
                case "this fiscal quarter":
                    result = 6;
                    break;
                case "this fiscal quarter-to-date":
                    result = 7;
                    break;
                case "this fiscal year":
                    result = 8;
                    break;
                case "this fiscal year-to-date":
                    result = 9;
                    break;
                case "this year":
                    result = 27;
                    break;
                case "yesterday":
                    result = 10;
                    break;
                case "last week":
                    result = 11;
                    break;
                case "last month":
                    result = 13;
                    break;
                case "last year":
                    result = 25;
                    break;
                case "last month-to-date":
                    result = 14;
                    break;
                case "last fiscal quarter":
                    result = 15;
                    break;
                case "last fiscal quarter-to-date":
                    result = 16;
                    break;
                case "last fiscal year":
                    result = 17;
                    break;
                case "last fiscal year-to-date":
                    result = 18;
                    break;
                case "last month year-to-date":
                    result = 44;
                    break;
                case "next week":
                    result = 19;
                    break;
                case "next 4 weeks":
                    result=20;
                    break;
                case "next month":
                    result = 21;
                    break;
                case "next fiscal quarter":
                    result = 22;
                    break;
                case "next fiscal year":
                    result = 23;
                    break;
                case "next year":
                    result = 26;
                    break;
                default:
                    result = -2;
                    break;
            }
            return result;

        }
        #endregion

        #region Manipulate Search data for API
        /// <summary>
        /// Appends to a pipe-separated key list the keys of comma-separated GL company names. Names
        /// resolving to 0 or less are skipped unless the name is is blank (any case), and keys
        /// already in the list are not added again. For keys 3|5 and names A,B resolving to 5 and
        /// 8, the result is 3|5|8. An empty name string still makes one lookup, since Split returns
        /// one empty piece.
        /// </summary>
        private void SetGLCompanyKeys(String GLCompanyIDs, ref String GLCompanyKeys)
        {
            String[] strGLCompanyIDs = GLCompanyIDs.Split(',');
            Int64 intGLCompanyIDsKey;
            for (int i = 0; i <= strGLCompanyIDs.Length - 1; i++)
            {
                intGLCompanyIDsKey = Convert.ToInt64(dw.ValidGLCompany(companyKey, (String)strGLCompanyIDs[i]));
                if (intGLCompanyIDsKey <= 0 && (strGLCompanyIDs[i].ToLower() != "is blank"))
                {
                    continue;
                }
                // The duplicate test splits the list as it grows, so keys added earlier in this
                // loop are also caught.
                if (Array.IndexOf(GLCompanyKeys.Split('|'), intGLCompanyIDsKey.ToString()) >= 0)
                {
                    continue;
                }
                
                if (GLCompanyKeys.Length > 0)
                    GLCompanyKeys += "|";
                GLCompanyKeys += intGLCompanyIDsKey;
            }
        }
        /// <summary>
        /// Class counterpart of SetGLCompanyKeys: comma-separated names in, pipe-separated keys
        /// appended once each, with is blank accepted whatever key it resolves to.
        /// </summary>
        private void SetClassKeys(String ClassIDs, ref String ClassKeys)
        {
            String[] strClassIDs = ClassIDs.Split(','); 
            Int64 intClassIDKey; 
            for (int i = 0; i <= strClassIDs.Length - 1 ; i++) {     
                intClassIDKey = Convert.ToInt64(dw.ValidClassID(companyKey, strClassIDs[i])); 
                if (intClassIDKey <= 0 && strClassIDs[i].ToLower() != "is blank") {         
                    continue; 
                } 
                if (Array.IndexOf(ClassKeys.Split('|'), intClassIDKey.ToString()) >= 0) {      
                    continue; 
                } 
                if (ClassKeys.Length > 0) ClassKeys += "|"; 
                ClassKeys += intClassIDKey; 
            }
        }
        /// <summary>
        /// Office counterpart of SetGLCompanyKeys, with the same skip, is blank and duplicate
        /// rules.
        /// </summary>
        private void SetOfficeKeys(String OfficeIDs, ref String OfficeKeys)
        {
            String[] strOfficeIDs = OfficeIDs.Split(',');
            Int64 intOfficeIDKey;
            for (int i = 0; i <= strOfficeIDs.Length - 1; i++)
            {
                intOfficeIDKey = Convert.ToInt64(dw.ValidOffice(companyKey, (String)strOfficeIDs[i]));
                if (intOfficeIDKey <= 0 && strOfficeIDs[i].ToLower() != "is blank")
                {
                    continue;
                }

                if (Array.IndexOf(OfficeKeys.Split('|'), intOfficeIDKey.ToString()) >= 0)
                {
                    continue;
                }

                if (OfficeKeys.Length > 0) OfficeKeys += "|";

                OfficeKeys += intOfficeIDKey;
            }
        }
        /// <summary>
        /// Department counterpart of SetGLCompanyKeys, with the same skip, is blank and duplicate
        /// rules.
        /// </summary>
        private void SetDepartmentKeys(String DepartmentIDs, ref String DepartmentKeys)
        {
            String[] strDepartmentIDs = DepartmentIDs.Split(',');
            Int64 intDepartmentIDKey;
            for (int i = 0; i <= strDepartmentIDs.Length - 1; i++)
            {
                intDepartmentIDKey = Convert.ToInt64(dw.ValidDepartment(companyKey, strDepartmentIDs[i]));
                if (intDepartmentIDKey <= 0 && strDepartmentIDs[i].ToLower() != "is blank")
                {
                    continue;
                }

                if (Array.IndexOf(DepartmentKeys.Split('|'), intDepartmentIDKey.ToString()) >= 0)
                {
                    continue;
                }


                if (DepartmentKeys.Length > 0) DepartmentKeys += "|";

                DepartmentKeys += intDepartmentIDKey;
            }
        }


        /// <summary>
        /// Rolls amounts up one level, in place. A top-level row (parent key 0) adds its own amount
        /// to its key's total, and every other row adds its amount to its direct parent's total.
        /// Rows whose key has a total then take it. Parent P with 100 and children of 30 and 20
        /// ends at 150. Keys compare as boxed values in the hashtable, so the key and parent-key
        /// columns must hold the same numeric type.
        /// </summary>
        private void TotalParent(ref System.Data.DataTable Results, String KeyField = "GLAccountKey", String ParentKeyField = "ParentAccountKey", String AmountField = "Amount")
        {
            System.Collections.Hashtable perKeyList = new System.Collections.Hashtable();

            foreach (System.Data.DataRow r in Results.Rows)
            {
                if (Convert.ToInt64(r[ParentKeyField]) == 0)
                {
                    if (!(perKeyList.ContainsKey(r[KeyField])))
                        perKeyList[r[KeyField]] = 0;
                    perKeyList[r[KeyField]] = Convert.ToDouble(perKeyList[r[KeyField]]) + Convert.ToDouble(r[AmountField]);
                }
                else
                {
                    if (!(perKeyList.ContainsKey(r[ParentKeyField])))
                        perKeyList[r[ParentKeyField]] = 0;
                    perKeyList[r[ParentKeyField]] = Convert.ToDouble(perKeyList[r[ParentKeyField]]) + Convert.ToDouble(r[AmountField]);
                }
            }
            foreach (System.Data.DataRow r in Results.Rows)
            {
                if (perKeyList.ContainsKey(r[KeyField]))
                {
                    // A child row's amount is replaced only when it has its own children, and then
                    // by their sum alone.
                    r[AmountField] = perKeyList[r[KeyField]];
                }
            }
        }
        /// <summary>
        /// Builds the column list for the one-column-per P&amp;L. Company, Office, Class and
        /// Department each pick a list procedure and the name and key columns to read, and each row
        /// becomes {Label, Key}. A final 'No &lt;Entity&gt; Specified' entry with key 0 is always
        /// appended. Any other entity name returns an empty array without a database call.
        /// </summary>
        private Array GetEntityList(String Entity)
        {
            var arEntityList = new ArrayList();

            String sptEntityList = "";
            String fNEntity = "";
            String fKEntity = "";
            System.Data.DataTable dtEntityList;
            ASObject entity;

            switch (Entity)
            {
                case "Company":
                    sptEntityList = "sptGLCompanyGetActiveList";
                    fNEntity = "GLCompanyName";
                    fKEntity = "GLCompanyKey";
                    break;
                case "Office":
                    sptEntityList = "sptOfficeGetList";
                    fNEntity = "OfficeName";
                    fKEntity = "OfficeKey";
                    break;
                case "Class":
                    sptEntityList = "sptClassGetList";
                    fNEntity = "ClassName";
                    fKEntity = "ClassKey";
                    break;
                case "Department":
                    sptEntityList = "sptDepartmentGetList";
                    fNEntity = "DepartmentName";
                    fKEntity = "DepartmentKey";
                    break;
                default:
                    return new object[] { };

            }

            system.RemoveParameters(false);
            system.AddParameter("@CompanyKey", companyKey, 0, 0);
            // One row per entity, in the order the procedure returns them; that order becomes the
            // column order.
            dtEntityList = system.ExecuteDataTable(sptEntityList);
            foreach (System.Data.DataRow r in dtEntityList.Rows)
            {
                entity = new ASObject();
                entity.Add("Label", r[fNEntity]);
                entity.Add("Key", r[fKEntity]);
                arEntityList.Add(entity);
            }

            entity = new ASObject();
            entity.Add("Label", "No " + Entity + " Specified");
            entity.Add("Key", 0);
            arEntityList.Add(entity);

            return arEntityList.ToArray();

        }
        /// <summary>
        /// Returns the budget's name for the key, or an empty string when sptGLBudgetGet returns no
        /// row.
        /// </summary>
        private String GetBudgetName(Int64 GLBudgetKey)
        {
            String BudgetName = "";
            system.RemoveParameters(false);
            system.AddParameter("@GLBudgetKey", GLBudgetKey, 0, 0);
            System.Data.DataRow r = system.ExecuteDataRow("sptGLBudgetGet");
            if (system.Populated) BudgetName = Convert.ToString(r["BudgetName"]);
            return BudgetName;
        }
        /// <summary>
        /// Returns the key of the report with this name in the current company. It returns 0 when
        /// no report is found or when the user fails the view check, so callers cannot tell the two
        /// apart.
        /// </summary>
        private long getReportKeyByName(string name)
        {
            var result = 0L;
            system.RemoveParameters(false);
            system.AddParameter("@CompanyKey", companyKey, 0, 0);
            system.AddParameter("ReportName", name, 0, 0);
            DataRow r = system.ExecuteDataRow("sptReportGetByName");
            if (system.Populated)
            {
                result = Convert.ToInt64(r["ReportKey"]);
                if (!rights.checkAccess(companyKey, "tReport", result, "", true, false, false, ""))
                {
                    result = 0L;
                }
            }
            return result;
        }
        /// <summary>
        /// Joins keys with commas and no spaces: [3, 5, 9] gives 3,5,9, and an empty list gives an
        /// empty string.
        /// </summary>
        private string getCommaSeparatedList(List<long> listOfLongs)
        {
            var result = string.Empty;
            foreach(var l in listOfLongs)
            {
                if(result.Length>0)
                {
                    result += ",";
                }
                result += l.ToString();
            }
            return result;
        }
        /// <summary>
        /// Copies report, conditions, columns and groups from myRpt's data entry up to myRpt
        /// itself, and returns the data entry. Callers ignore the return value and rely on the
        /// copy, which reformatTableToMatchLayout reads through myRpt["groups"] and
        /// myRpt["columns"]. A myRpt without data makes the casts and lookups throw.
        /// </summary>
        private ASObject loadReport(ASObject myRpt)
        {
            ASObject repDS = (ASObject)((Hashtable)myRpt)["data"];
            ((Hashtable)myRpt)["report"] = ((Hashtable)repDS)["report"];
            ((Hashtable)myRpt)["conditions"] = ((Hashtable)repDS)["conditions"];
            ((Hashtable)myRpt)["columns"] = ((Hashtable)repDS)["columns"];
            ((Hashtable)myRpt)["groups"] = ((Hashtable)repDS)["groups"];
            return repDS;
        }
        #endregion
        #region Rights
        /// <summary>
        /// Lazily built Rights for the current user and company, with company preferences loaded
        /// once on first use. The detail reports read Pref FirstMonth from it and validDate reads
        /// Culture. getReportKeyByName uses it for access checks. It is separate from the local
        /// Rights objects in the handlers, which are built without loading preferences.
        /// </summary>
        GALTEVIO.Framework.Rights rights
        {
            get
            {
                if (_rights == null)
                {
                    _rights = new GALTEVIO.Framework.Rights(userKey, companyKey);
                    _rights.loadPreferences(companyKey, "");
                }
                return _rights;
            }
        }

        /// <summary>
        /// Backing field; null until the rights property is first read, and then reused for the
        /// rest of the request.
        /// </summary>
        private GALTEVIO.Framework.Rights _rights;
        #endregion

    }

}
