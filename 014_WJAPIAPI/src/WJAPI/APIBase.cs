/*
 * Abstract base for the HTTP API endpoint classes. processRequest reads the raw request body and
 * parses it as JSON into parms, wrapping a single object under an "array" key. It then loads the
 * company's rate-limit overrides and dispatches to one of four abstract verb handlers that
 * subclasses implement. The handlers fill the shared errors, success, failure and data members,
 * and buildResponse, run from a finally block, turns them into one JSON envelope and picks the
 * status code. Helpers convert rows and ASObjects to camel-cased output with encrypted key fields,
 * map custom fields, and write request, response and row-count logs through stored procedures.
 * Callers must set context, request, response, path, guid, companyKey and the tokens before
 * calling processRequest.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Security.Principal;
using System.Text;
using System.Web;
using Microsoft.CSharp;
using Microsoft.CSharp.RuntimeBinder;
using com.TheSilentGroup.Fluorine;
using System.Text.RegularExpressions;
using GALTEVIO.Framework;
using GALTEVIO.Framework.Converters;

namespace WJAPI
{
    namespace API
    {

        /// <summary>
        /// Subclasses implement the four verb handlers and report results only through appendError,
        /// appendSuccess, appendFailure, data, gridKey and myEvent. buildResponse reads these after
        /// the handler returns.
        /// </summary>
        public abstract class APIBase
        {

            /// <summary>
            /// Defaults to -1 until a caller sets it. It is written to every log row, used to build
            /// Rights for culture lookups, and cast to int when custom field definitions are
            /// loaded.
            /// </summary>
            public long userKey = -1;
            /// <summary>
            /// Scopes the rate-limit lookups, custom field set lookups, spec sheet lookups and
            /// every log row to one company.
            /// </summary>
            public long companyKey;
            /// <summary>
            /// Copied into the "event" member of every JSON envelope. validRateLimit declares a
            /// local of the same name, so its rate message never reaches this field.
            /// </summary>
            public string myEvent = "";// ' "User-created";
            /// <summary>
            /// setupResponse sets the status and headers on context.Response, while buildResponse
            /// writes the body through response. Both must refer to the same request.
            /// </summary>
            public HttpContext context;
            public HttpRequest request;
            public HttpResponse response;
            public string path = "";
            /// <summary>
            /// Key of the log rows for this request. It is echoed as "logid" in every envelope and
            /// quoted in the message of an unexpected 500 error.
            /// </summary>
            public string guid = "";
            public string ip = "";
            public string userToken = "";
            public string apiAccessToken = "";
            /// <summary>
            /// Replaced with an empty ASObject at the start of processRequest. It is emitted as
            /// "data" only when a handler leaves it non-null and non-empty.
            /// </summary>
            public ASObject data;
            /// <summary>
            /// Holds the parsed body, always as an object with an "array" member after bodyToArray.
            /// It stays null when the body is three characters or shorter.
            /// </summary>
            public ASObject parms;
            public string gridKey = "";
            /// <summary>
            /// Accumulates import-map entries across every addField call on this instance. Each
            /// dest object receives a reference to this same table, not a snapshot.
            /// </summary>
            public Hashtable validationFieldMap = new Hashtable();
            /// <summary>
            /// Holds "detail" section entries whose destination field is already in
            /// validationFieldMap. It is attached to dest only once it has at least one entry.
            /// </summary>
            public Hashtable validationFieldMapDetail = new Hashtable();
            /// <summary>
            /// When true, processRequest skips the POST/PUT row-count log, and every log row is
            /// flagged as an import.
            /// </summary>
            public bool isImport = false;
            /// <summary>
            /// Created on first need in addCustomFields when a handler has not set it, so its
            /// Culture can drive date formatting.
            /// </summary>
            protected Rights r;
            protected ArrayList errors;
            protected ArrayList success;
            protected ArrayList failure;
            protected string body = "";
            /// <summary>
            /// One DAL is shared by the member helpers. Each helper clears its parameters with
            /// RemoveParameters before adding its own, so calls must not interleave.
            /// </summary>
            protected DAL d = new DAL();
            protected Utilities u = new Utilities();
            protected Functions dw = new Functions();
            // d, u, dw and r under the names the endpoint classes use for them.
            protected DAL db => d;
            protected DAL dal => d;
            protected DAL dbAccess => d;
            protected DAL dbUtilObj => d;
            protected DAL system => d;
            protected Utilities utl => u;
            protected Functions ag => dw;
            protected Functions glib => dw;
            protected Functions dwu => dw;
            protected Rights rights { get => r; set => r = value; }
            /// <summary>
            /// Used both to parse the request body and to serialize the response envelope.
            /// </summary>
            protected WJsonSerializer jsonSer = new WJsonSerializer();
            /// <summary>
            /// When set, buildResponse writes pollingData as it stands instead of the envelope. The
            /// status code is still chosen from the error and success lists.
            /// </summary>
            protected bool isPolling = false;
            protected string pollingData;
            /// <summary>
            /// Makes buildResponse wrap the envelope in square brackets, so the body becomes a
            /// one-element JSON array.
            /// </summary>
            protected bool isRecentHook = false;
            /// <summary>
            /// Stays null until the first writeToLog call, which caches the DebugMCP app setting
            /// here for the rest of the request.
            /// </summary>
            protected bool? debugAPI = null;
            /// <summary>
            /// This and the following limits are loaded by setDBRateLimits before dispatch. Zero
            /// means no company override, and validRateLimit then falls back to app settings.
            /// </summary>
            protected int apiDatasetRateLimit;
            protected int apiNoDatasetRateLimit;
            protected int apiReportMinuteRateLimit;
            protected int apiReportActiveRateLimit;
            protected int apiReportCFMaximum;
            protected int apiReportLimit;
            /// <summary>
            /// Counts addCustomFields calls on this instance, so successive calls tag dest with
            /// CF1, CF2 and so on.
            /// </summary>
            private int _addCustomFields_cfIdx = 0;

            /// <summary>
            /// Written to every log row as ReportKey.
            /// </summary>
            public long reportKey = 0L;
            public abstract void getHandler();
            public abstract void postHandler();
            public abstract void putHandler();
            public abstract void deleteHandler();

            /// <summary>
            /// Runs one request end to end: log, read body, parse, load limits, dispatch by verb,
            /// then build the envelope in finally. A handler exception becomes a 500 unless a 400
            /// was already set.
            /// </summary>
            public void processRequest()
            {
                try
                {
                    log(" [APIBase Process Request] ", context.Request.HttpMethod);
                    // The lists are recreated here on each call, and buildResponse in the finally
                    // block depends on them being non-null.
                    errors = new ArrayList();
                    success = new ArrayList();
                    failure = new ArrayList();
                    data = new ASObject();
                    // The buffer is one byte longer than the stream. Position is reset to 0 so the
                    // body is read in full even if something read the stream before.
                    byte[] b = new byte[(int)(request.InputStream.Length + 1)];
                    request.InputStream.Position = 0;
                    request.InputStream.Read(b, 0, (int)request.InputStream.Length);
                    body = u.ByteString(b);
                    // Upper-casing lets a lowercase verb such as "get" still match the switch
                    // cases.
                    string verb = u.OverrideBlank(request.RequestType).ToUpper();
                    log("[ Path] " + path + System.Environment.NewLine + "; [Body] " + u.OverrideBlank((object)body));

                    // Bodies of three characters or fewer are not parsed. For example "{}" leaves
                    // parms null, so a POST with it gets the "requires a body" error.
                    if (body.Length > 3)
                    {
                        try
                        {
                            // Any deserializer or bodyToArray exception, including a top-level
                            // value with no ContainsKey member, lands in the catch below as
                            // "Invalid JSON object".
                            parms = bodyToArray(jsonSer.DeserializeObject(body));
                        }
                        catch (Exception e)
                        {
                            // After this return the finally block still runs, so the 400 envelope
                            // with this error is still written for non-report paths.
                            appendError("Invalid JSON object", "", 0L);
                            setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                            return;


                        }
                    }

                    // The overrides must be loaded before dispatch because validRateLimit reads
                    // them. Only GET is rate-checked here.
                    setDBRateLimits();

                    switch (verb ?? "")
                    {
                        case "GET":
                            {
                                // When the limit is exceeded, validRateLimit has already appended
                                // the error and set 429, so the handler is skipped and the
                                // envelope reports it.
                                if (validRateLimit())
                                    getHandler();
                                break;
                            }

                        case "POST":
                            {
                                // perform validation here to ensure the incoming POST request has valid body and the body of the request to proceed with the transaction

                                if (parms is null)
                                {
                                    // The status passed to appendError goes into the error object,
                                    // while setupResponse sets the actual HTTP status.
                                    appendError("An http POST requires a body of parameters", "", 0L, APIBase.StatusCodes.BAD_REQUEST);
                                    setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                                    return;
                                }

                                // add bubbler for tracking number of records in array
                                if (!isImport)
                                    logPostPutCount(System.Convert.ToInt64(((dynamic)parms["array"]).Length));
                                postHandler();
                                break;
                            }

                        case "PUT":
                            {
                                // perform validation here to ensure the incoming POST request has valid body and the body of the request to proceed with the transaction

                                if (parms is null)
                                {
                                    appendError("An http put requires a body of parameters", "", 0L, APIBase.StatusCodes.BAD_REQUEST);
                                    setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                                    return;
                                }

                                if (!isImport)
                                    logPostPutCount(System.Convert.ToInt64(((dynamic)parms["array"]).Length));
                                putHandler();
                                break;
                            }

                        case "DELETE":
                            {
                                // DELETE runs with no body check and no rate check, so parms may
                                // be null inside deleteHandler.
                                deleteHandler();
                                break;
                            }

                        default:
                            {
                                // Any other verb gets 405 and no handler runs. The finally block
                                // still writes the envelope.
                                setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json");
                                break;
                            }
                    }
                }
                catch (Exception ex)
                {
                    // The failure is logged with message and stack trace both to the API log table
                    // and through LogEvent.
                    log("error:" + ex.Message + ", Stack Trace:" + ex.StackTrace, context.Request.HttpMethod, true);
                    dw.LogEvent(userKey, "DORLEMEX-Private", 0L, "error:" + ex.Message + ", Stack Trace:" + ex.StackTrace);
                    // A handler that already set 400, as addField does before throwing, keeps that
                    // status. Otherwise a "logid" error and a 500 are added.
                    if (context.Response.StatusCode != (int)APIBase.StatusCodes.BAD_REQUEST)
                    {
                        appendError("logid: " + guid, "", 0L, APIBase.StatusCodes.INTERNAL_SERVER_ERROR);
                        setupResponse(context, APIBase.StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json");
                    }
                }
                finally
                {
                    // always omit report building logging unless error, then log once in buildResponse
                    if (!path.ToLower().Contains("report"))
                    {
                        buildResponse();
                    }
                    else
                    {
                        if (path.ToLower().Contains("expensereports") | path.ToLower().Contains("expensereportitems") | path.ToLower().Contains("reportgroups"))
                            buildResponse();
                    }
                }
            }

            /// <summary>
            /// Asks sptApiLogRateLimit for the current call rate of this company, token and path,
            /// and rejects the call with 429 above the limit. Reports instances never fail the
            /// comparison.
            /// </summary>
            private bool validRateLimit()
            {
                // escape API Rate Limit based on special Token
                // special token may need to be changed periodically

                string tokenHeader = u.OverrideBlank(context.Request.Headers["x-windu"]);

                // A request whose decrypted "x-windu" header equals this fixed value skips the
                // rate procedure entirely.
                if (Decrypt(tokenHeader) == "<rate-limit-bypass-token>") 
                    return true;

                int rateLimit;
                int noDatasetRateLimit;
                // A positive company override wins. Otherwise the app settings are used, with
                // defaults of 20 and 50 calls per minute.
                rateLimit = Convert.ToInt32(apiDatasetRateLimit > 0 ? apiDatasetRateLimit : u.OverrideBlank((object)u.GetAppSetting("APIDatasetRateLimit"), 20L, ""));
                noDatasetRateLimit = Convert.ToInt32(apiNoDatasetRateLimit > 0 ? apiNoDatasetRateLimit : u.OverrideBlank((object)u.GetAppSetting("APINoDatasetRateLimit"), 50L, ""));
                bool exceededRateLimit = false;
                string myEvent = "";
                // Clears the shared parameters so values from an earlier procedure call are not
                // sent again.
                d.RemoveParameters(false);
                d.AddParameter("CompanyKey", companyKey, 0, 0);
                d.AddParameter("UserToken", userToken, 0, 0);
                d.AddParameter("Path", path, 0, 0);
                // CurrentRate is declared as an output parameter and read back after the procedure
                // runs.
                d.AddParameter("CurrentRate", System.Data.SqlDbType.Int, ParameterDirection.Output);
                d.ExecuteDataRow("sptApiLogRateLimit");
                // Only non-report endpoints are compared against the no-dataset limit.
                if (!(this is Reports))
                {
                    // The comparison is strict. With a limit of 50, a rate of 50 passes and 51 is
                    // refused.
                    if (u.OverrideNull(d.GetParameterValue("CurrentRate"), 0L) > noDatasetRateLimit)
                    {
                        exceededRateLimit = true;
                        myEvent = "You are allowed " + noDatasetRateLimit + " calls per minute.";
                    }
                }

                if (exceededRateLimit)
                {
                    var errObj = new ASObject();
                    errObj.Add("error", "You've exceeded the allowed number of requests per minute.  Please wait and retry your request. " + myEvent);
                    appendError(errObj);
                    // Returns false after setting 429, so processRequest skips the handler while
                    // buildResponse still writes the envelope.
                    setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                    return false;
                }
                else
                {
                    return true;
                }
            }

            /// <summary>
            /// Loads the per-company limit overrides from sptApiRateLimitGet. When nothing is
            /// populated the fields keep their current values, which are zero on a new instance.
            /// </summary>
            private void setDBRateLimits()
            {
                d.RemoveParameters(false);
                d.AddParameter("CompanyKey", companyKey, 0, 0);
                var rc = d.ExecuteDataRow("sptApiRateLimitGet");
                if (d.Populated)
                {
                    // set API rate limit override setups
                    apiDatasetRateLimit       = (int)u.OverrideBlank(rc["ApiDatasetRateLimit"], 0L);
                    apiNoDatasetRateLimit     = (int)u.OverrideBlank(rc["ApiNoDatasetRateLimit"], 0L);
                    apiReportMinuteRateLimit  = (int)u.OverrideBlank(rc["ApiReportMinuteRateLimit"], 0L);
                    apiReportActiveRateLimit  = (int)u.OverrideBlank(rc["ApiReportActiveRateLimit"], 0L);
                    apiReportCFMaximum        = (int)u.OverrideBlank(rc["ApiReportCFMaximum"], 0L);
                    apiReportLimit            = (int)u.OverrideBlank(rc["ApiReportLimit"], 100000L);
                }
            }

            /// <summary>
            /// Normalizes the parsed body so handlers can always iterate parms["array"]. For
            /// example {"name":"x"} becomes {"array":[{"name":"x"}]}, while a body that already has
            /// "array" is returned as it stands.
            /// </summary>
            private ASObject bodyToArray(dynamic val)
            {
                if (!(bool)val.ContainsKey("array"))
                {
                    var asObj = new ASObject();
                    var idxs = new ArrayList();
                    idxs.Add(val);
                    asObj.Add("array", idxs.ToArray());
                    return asObj;
                }

                else
                    return val;

            }

            /// <summary>
            /// Assembles the envelope and sets the final status. Errors or failures plus any
            /// success give 207. Errors or failures alone give 400, but only if the status is still
            /// 200. No errors or failures always give 200, replacing any status a handler set.
            /// </summary>
            public void buildResponse()
            {
                var resp = new ASObject();
                resp.Add("logid", guid);
                resp.Add("event", myEvent);
                // gridKey, errors, success and failure are added only when non-empty, so clients
                // must treat missing members as empty.
                if (gridKey.Length > 0)
                {
                    resp.Add("gridKey", gridKey);
                }

                if (errors.Count > 0)
                {
                    resp.Add("errors", errors.ToArray());
                }

                if (success.Count > 0)
                {
                    resp.Add("success", success.ToArray());
                }

                if (failure.Count > 0)
                {
                    resp.Add("failure", failure.ToArray());
                }

                if (errors.Count > 0 | failure.Count > 0)
                {
                    if (success.Count > 0)
                    {
                        setupResponse(context, APIBase.StatusCodes.MULTISTATUS, 0, "application/json");
                    }
                    else if (context.Response.StatusCode == (int)APIBase.StatusCodes.OK) // only overrided 200 status code, not others
                    {
                        setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                    }
                }
                else
                {
                    // With no errors or failures this runs even if a handler set 201 or 204, so
                    // the response goes out as 200.
                    setupResponse(context, APIBase.StatusCodes.OK, 0, "application/json");
                }

                if (data is object)
                {
                    if (data.Count > 0)
                    {
                        resp["data"] = data;
                    }
                }

                // The status was already set above, so a polling response still carries the chosen
                // code.
                if (isPolling)
                {
                    log(pollingData, "", true);
                    response.Write(pollingData);
                }
                else
                {
                    // The status is set before this log call, so the logged ResponseCode is the
                    // final one. The date format is ISO-like without a time zone.
                    log(jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), "", true);
                    writeToFileLog(jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));

                    if (errors.Count > 0 & path.Contains("todo"))
                    {
                        emailNotifier();
                    }

                    // The recent-hook form wraps the same serialized envelope as a one-element
                    // JSON array.
                    if (isRecentHook)
                        response.Write("[" + jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss") + "]");
                    else
                        response.Write(jsonSer.SerializeASObject(resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"));
                }
            }

            /// <summary>
            /// Looks up a numbered message in the "number|abbreviation|message|info" format and
            /// returns a one-element array holding an error object built from the third piece. If
            /// the looked-up text has fewer than three pieces, the array is empty.
            /// </summary>
            protected Array responseErrors(int errNumber, string entity, StatusCodes status = StatusCodes.UNKNOWN)
            {
                // formatted as : number|abbreviation|default error message|additional information
                // 45001|None|Your region has been locked by your system administrator.|
                ArrayList x = new ArrayList();
                string errData = ErrorStrings.getErrorString(entity, errNumber);
                string[] errorPieces = errData.Split('|');
                if (errorPieces.Length >= 3)
                {
                    // Status 99 is not a StatusCodes member. It is reached only by an explicit
                    // cast, and its error text gets the extra note appended.
                    if ((int)status == 99)   // this only applies to data sheet import service
                    {
                        var message = ". ** NOTE: please use message property of the object as error will deprecated in April 2021 **";
                        x.Add(createErrorObj(u.OverrideBlank(errorPieces[2] + message), status));
                    }
                    else
                    {
                        x.Add(createErrorObj(u.OverrideBlank(errorPieces[2]), status));
                    }
                }
                return x.ToArray();
            }

            /// <summary>
            /// Flattens respObj["errors"], a list of objects with "entity" and "message", into
            /// error objects. A numeric message is looked up by number. Any other message is used
            /// as text, reduced to its third pipe piece when it has one.
            /// </summary>
            public Array responseErrors(ASObject respObj, string entity, StatusCodes status = StatusCodes.BAD_REQUEST)
            {
                ArrayList x = new ArrayList();
                if (respObj["errors"] is object)
                {
                    if (((ArrayList)respObj["errors"]).Count > 0)
                    {
                        foreach (ASObject ms in ((ArrayList)respObj["errors"]))
                        {
                            string workingEntity;
                            // A blank or "row" entity uses the caller's entity. Any other value
                            // names the entity for that message's lookup.
                            switch (u.OverrideBlank(ms["entity"]) ?? "")
                            {
                                case "":
                                case "row":
                                    {
                                        workingEntity = entity;
                                        break;
                                    }

                                default:
                                    {
                                        workingEntity = u.OverrideBlank(ms["entity"]);
                                        break;
                                    }
                            }

                            int msgNumber;
                            string errData;
                            // IsNumeric accepts forms like "45001". For example message "45001"
                            // with entity "Project" is looked up and its third piece becomes the
                            // message.
                            if (IsNumeric(ms["message"].ToString()))
                            {
                                msgNumber = Convert.ToInt32(ms["message"]);
                                errData = ErrorStrings.getErrorString(workingEntity, msgNumber);
                            }
                            else
                            {
                                errData = Convert.ToString(ms["message"]);
                            }

                            string[] errorPieces = errData.Split('|');
                            if (errorPieces.Length >= 3)
                            {
                                x.Add(createErrorObj(u.OverrideBlank(errorPieces[2]), status));
                            }

                            else
                            {
                                // Plain text such as "Name is required" splits into one piece and
                                // is used verbatim.
                                x.Add(createErrorObj(errData, status));
                            }

                            // For each top-level error, every detail object is turned into an
                            // "errorDetailLine1", "errorDetailLine2"... entry by recursion with
                            // the caller's entity. ChildGridKey is carried along so the client can
                            // match the row.
                            if (respObj.ContainsKey("details"))
                            {
                                var et = new ArrayList();
                                int i = 0;
                                foreach (ASObject md in ((ArrayList)respObj["details"]))
                                {
                                    var ms1 = new ASObject();
                                    i += 1;
                                    Array temp_array = responseErrors(md, entity, status);
                                    ms1.Add("errorDetailLine" + i.ToString(), temp_array);
                                    if (md["ChildGridKey"] is object)
                                    {
                                        ms1.Add("ChildGridKey", md["ChildGridKey"]);
                                    }
                                    et.Add(ms1);
                                }

                                x.Add(et);
                            }
                        }
                    }
                }

                return x.ToArray();
            }

            /// <summary>
            /// Returns the third piece of the numbered message when message parses as an int.
            /// Otherwise it returns message unchanged. For example "abc" fails Convert.ToInt32 and
            /// comes back as "abc", and a looked-up text with fewer than three pieces also falls
            /// back to message.
            /// </summary>
            protected string getErrorString(string entity, string message)
            {
                string rtnStr;
                try
                {
                    rtnStr = ErrorStrings.getErrorString(entity: entity, errNumber: Convert.ToInt32(message));
                    string[] errorPieces = rtnStr.Split('|');
                    rtnStr = u.OverrideBlank((object)errorPieces[2], "");
                }
                // Err Then if not a valid number string
                catch (Exception ex)
                {
                    rtnStr = message;
                }

                return rtnStr;
            }

            /// <summary>
            /// The append methods add to lists created in processRequest, so they only work after
            /// it has started. buildResponse reads all three.
            /// </summary>
            protected void appendSuccess(ASObject errObj)
            {
                success.Add(errObj);
            }

            protected void appendFailure(ASObject errObj)
            {
                failure.Add(errObj);
            }

            protected void appendError(ASObject errObj)
            {
                errors.Add(errObj);
            }

            /// <summary>
            /// errorKey must parse as an int. The "error" member holds the array from
            /// responseErrors, which is empty when the lookup text has fewer than three pieces.
            /// </summary>
            protected void addError(string errorKey, string errorEntity)
            {
                ASObject errObj = new ASObject();
                errObj.Clear();
                errObj.Add("error", responseErrors(Convert.ToInt32(errorKey), errorEntity));
                appendError(errObj);
            }

            /// <summary>
            /// Wraps message into an error object with "message" and, when status is non-zero,
            /// "status".
            /// </summary>
            protected void appendError(string message, string entity = "", long code = 0L, StatusCodes status = StatusCodes.UNKNOWN)
            {
                appendError(createErrorObj(message, status));
            }

            /// <summary>
            /// UNKNOWN (0) leaves out the "status" member, so only the message is sent.
            /// </summary>
            private ASObject createErrorObj(string message, StatusCodes status = StatusCodes.UNKNOWN)
            {
                var errObj = new ASObject();
                if ((int)status > 0)
                {
                    errObj["status"] = status;
                }

                errObj["message"] = message;
                return errObj;
            }

            /// <summary>
            /// Returns the text "null" for a value that IsValueDBNull reports, "" for a blank one,
            /// and otherwise the Utilities.Encrypt output re-encoded as a URL token. UrlTokenEncode
            /// is base64 with '-' and '_' in place of '+' and '/' and a trailing digit for the
            /// padding count.
            /// </summary>
            public static string Encrypt(string val)
            {
                var u = new Utilities();
                if (u.IsValueDBNull(val))
                {
                    return "null";
                }
                else if (u.OverrideBlank(val).Length > 0)
                {
                    byte[] byt = Encoding.UTF8.GetBytes(u.Encrypt(val));
                    return HttpServerUtility.UrlTokenEncode(byt);
                }
                else
                {
                    return "";
                }
            }

            /// <summary>
            /// Accepts both the URL-token form produced by Encrypt and plain base64 cipher text. It
            /// URL-decodes first and tries the likely form, then retries with another form before
            /// giving up.
            /// </summary>
            public static string Decrypt(string val)
            {
                var u = new Utilities();
                string dec = HttpUtility.UrlDecode(val);
                if (val.Length == 0)
                {
                    return "";
                }
                // '== came in encoded
                else if (dec.Contains("=="))
                {
                    try
                    {
                        return u.Decrypt(dec);
                    }
                    catch (Exception ex)
                    {
                        return u.Decrypt(val);
                    }
                }
                else
                {
                    try
                    {
                        byte[] b;
                        // Without "==" the value is treated as a URL token and converted back to
                        // the base64 text that Utilities.Decrypt expects. If that fails, the
                        // decoded text itself is decrypted, and an exception from that call
                        // reaches the caller.
                        b = HttpServerUtility.UrlTokenDecode(dec);
                        return u.Decrypt(Encoding.UTF8.GetString(b));
                    }
                    catch (Exception ex)
                    {
                        return u.Decrypt(dec);
                    }
                }
            }

            /// <summary>
            /// Copies one request field into a save object. Encrypted fields are decrypted, and
            /// stored as long when numeric or as text otherwise. Plain fields are trimmed to
            /// strings. Missing ones take defaultValue, which is also written back into src. It
            /// then records any import-map entry for the field and attaches both validation maps to
            /// dest.
            /// </summary>
            protected void addField(ASObject dest, ASObject src, string destField, string srcField, bool isEncrypted = false, dynamic defaultValue = null)
            {
                if (u.IsAssigned(src[srcField]))
                {
                    // An encrypted field with a blank value falls to the plain branch and is
                    // stored as an empty string.
                    if (isEncrypted & u.OverrideBlank(src[srcField]).Length > 0)
                    {
                        try
                        {
                            string test = Decrypt(u.OverrideBlank(src[srcField]));
                            if (u.IsStringNumeric(test))
                            {
                                dest[destField] = long.Parse(Decrypt(u.OverrideBlank(src[srcField])));
                            }
                            else
                            {
                                dest[destField] = Decrypt(u.OverrideBlank(src[srcField]));
                            }
                        }

                        catch (Exception ex)
                        {
                            // A value that cannot be decrypted sets 400 and throws.
                            // processRequest's catch then sees the 400 and does not add a 500.
                            var errObj = new ASObject();
                            string errStr = string.Concat("There is a problem with ", srcField, ". ", "Please verify the value you're passing in.");
                            errObj.Add("error", errStr);
                            appendError(errObj);
                            setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);
                            throw new Exception();
                        }
                    }

                    else if (src[srcField] is object)
                    {
                        dest[destField] = src[srcField].ToString().TrimStart().TrimEnd();
                    }
                }
                else if (defaultValue is object)
                {
                    dest[destField] = defaultValue;
                    src[srcField] = defaultValue;
                }
                // elastic + standard api field mapping
                // first need to figure out if this field has an existing map
                // if it does have an existing map !=, then need to determine if the map is out
                // of sync with the value being passed in

                var hv = new Hashtable() ;
                bool itemAlreadyInMap = false;

                //  Array of field maps
                if (src.Contains("importMap"))
                {
                    Array fm = (Array)src["importMap"];
                    foreach (Hashtable f in fm)
                    {
                        hv = f;
                        if (hv["apiValue"].ToString() == srcField)
                        {
                            // The first matching entry for a destination field goes into
                            // validationFieldMap. A later "detail" entry for a field already
                            // mapped goes into the detail map, once per field.
                            if (!validationFieldMap.ContainsKey(destField))     //  If validationFieldMap doesn't already have this field, add it
                            {
                                validationFieldMap.Add(destField, hv);
                            }
                            else if (hv["section"].ToString() == "detail" && validationFieldMap.ContainsKey(destField))
                            {
                                // need to check this key exists in the detail nodes
                                if (!validationFieldMapDetail.ContainsKey(destField))
                                {
                                    validationFieldMapDetail.Add(destField, hv);
                                    itemAlreadyInMap = false;
                                }
                            }

                            else if (hv["section"].ToString() == "header" && validationFieldMap.ContainsKey(destField))
                            {
                                itemAlreadyInMap = true;
                            }

                            // The scan stops at the first matching entry unless that entry was a
                            // header for a field already mapped, in which case later entries are
                            // still checked.
                            if (!itemAlreadyInMap) break;   // no need to go this route again if we already have a value
                        }
                    }
                }

                // apply details map nodes if any exist
                if (validationFieldMapDetail.Count > 0)
                {
                    dest["validationFieldMapDetail"] = validationFieldMapDetail;
                }

                // apply standard
                dest["validationFieldMap"] = validationFieldMap;

            }

            /// <summary>
            /// Returns 0 when srcField is absent or the conversion throws. Otherwise it returns the
            /// OverrideBlank result with the rounding value passed as a short.
            /// </summary>
            protected double GetFieldValueNumeric(ASObject src, string srcField, long roundingNumber)
            {
                double retVal = 0d;
                try
                {
                    if (src.ContainsKey(srcField))
                    {
                        retVal = u.OverrideBlank(src[srcField], 0d, "", (short)roundingNumber);
                    }
                }
                catch (Exception e) { retVal = 0d; }
                return retVal;
            }

            /// <summary>
            /// Returns "" when srcField is absent or the conversion throws.
            /// </summary>
            protected string GetFieldValueString(ASObject src, string srcField)
            {
                string retVal = "";
                try
                {
                    if (src.ContainsKey(srcField))
                    {
                        retVal = u.OverrideBlank(src[srcField]);
                    }
                }
                catch (Exception e) { retVal = ""; }

                return retVal;
            }

            /// <summary>
            /// Builds the custom-field node for dest. It loads the field set's definitions, looking
            /// the set up by entity when fieldSetKey is not positive, and keeps each field present
            /// in src that passes the required/display rule. Values go under "f" plus FieldDefKey.
            /// The result is dest[cfKeyLabel] = {fields, values, hier}.
            /// </summary>
            protected void addCustomFields(string cfEntity, string cfPrefix, ref ASObject dest, ref ASObject src, string cfKeyLabel = "CF", string entityCFFieldName = "CustomFieldKey", long fieldSetKey = 0L)
            {
                var cfm = new CFManager();
                // The counter lives on the instance. A second call with the default label
                // therefore writes CF2Key = "CF", CF2Prefix and so on, rather than reusing CF1.
                _addCustomFields_cfIdx++;
                string theIndex = "CF" + _addCustomFields_cfIdx.ToString();
                var theCF = new ASObject();
                var theVals = new ASObject(); // CF values to be output separately from the CF definition.
                var theFields = new ArrayList();
                if (u.OverrideBlank(fieldSetKey, 0L) <= 0L)
                {
                    fieldSetKey = cfm.getFieldSetKey(cfEntity, companyKey, 0);
                }

                dest[string.Concat(theIndex, "Key")] = cfKeyLabel; // ex, CF2
                dest[string.Concat(theIndex, "Prefix")] = cfPrefix; // f-xxxxxx
                dest[string.Concat(theIndex, "Entity")] = cfEntity; // ex, Project, FieldDefs, Company
                dest[string.Concat(theIndex, "EntityKeyField")] = entityCFFieldName; // ex, CompanyKey, FieldDefKey

                var cf = cfm.loadCF(fieldSetKey, 0, false, (int)userKey);
                foreach (ASObject f in ((ArrayList)cf["fields"]))
                {
                    // Defaults are filled only on POST, so a PUT that omits a field does not
                    // overwrite the stored value with its default.
                    if (context.Request.HttpMethod == "POST")
                    {
                        // For example, a field "Status" with default "Open" and prefix "f-" adds
                        // f-Status = "Open" when the caller sent none.
                        if (u.OverrideBlank(f["DefaultValue"]).Length > 0 & !src.ContainsKey(string.Concat(cfPrefix, f["FieldName"])))
                        {
                            src.Add(string.Concat(cfPrefix, f["FieldName"]), f["DefaultValue"]);
                        }
                    }

                    if (src.ContainsKey(string.Concat(cfPrefix, f["FieldName"])))
                    {
                        dynamic isAllowed;
                        // A field is kept when Required is 0, or when Required is 1 and
                        // DisplayWhen is 0. Any other combination falls to the conditional test
                        // below.
                        if (Convert.ToInt32(f["Required"]) == 0)
                        {
                            isAllowed = true;
                        }
                        else if (Convert.ToInt32(f["Required"]) == 1 && Convert.ToInt32(f["DisplayWhen"]) == 0)
                        {
                            isAllowed = true;
                        }
                        else
                        {
                            // With Required 1 and DisplayWhen 1, the field is kept only if the
                            // controlling field's sent value equals DisplayWhenValue. A missing
                            // controlling value is null and never matches, and other Required
                            // values fail.
                            isAllowed = Convert.ToInt32(f["Required"]) == 1 && Convert.ToInt32(f["DisplayWhen"]) == 1 && src[cfPrefix + f["DisplayWhenFieldDefName"].ToString()]?.ToString() == u.OverrideBlank(f["DisplayWhenValue"].ToString());
                        }

                        if (Convert.ToBoolean(isAllowed))
                        {
                            theFields.Add(f);
                            if (Convert.ToInt32(f["DisplayType"]) == 3)
                            {
                                if (src[string.Concat(cfPrefix, f["FieldName"])] is object)
                                {
                                    // The pattern may match anywhere in the text, so a value of
                                    // the form yyyy-mm-dd followed by a time also counts. Matching
                                    // values are reformatted with the short date pattern of the
                                    // user's culture.
                                    if (Regex.Match(Convert.ToString(src[string.Concat(cfPrefix, f["FieldName"])]), @"(\d{4})-(\d{2})-(\d{2})").Success) // check if it is a saved date
                                    {
                                        if (r == null)
                                            r = new Rights(userKey, true);

                                        var us = u.ci(r.Culture);
                                        theVals.Add("f" + f["FieldDefKey"], Convert.ToDateTime(src[string.Concat(cfPrefix, f["FieldName"])]).ToString(us.DateTimeFormat.ShortDatePattern));
                                    }
                                    else
                                    {
                                        // Date-type values that do not look like yyyy-mm-dd are
                                        // passed on as sent.
                                        theVals.Add("f" + f["FieldDefKey"], src[string.Concat(cfPrefix, f["FieldName"])]);
                                    }
                                }
                            }
                            else if (Convert.ToInt32(f["DisplayType"]) == 10)
                            {
                                // multi-select type is a boolean type but valErr OTB formats these values as 'key|key|key'
                                // we need to convert the value to something a api caller will understand
                                // either a string[] or a boolean[] with options.

                                object val = src[cfPrefix + f["FieldName"]];
                                string[] arrBool = new string[] {};
                                if (val != null)
                                {
                                    arrBool = (string[])val.ToString().Split(',');
                                }

                                string sb = string.Empty;
                                foreach (string b in arrBool)
                                    sb += b.Trim() + ","; // clean string just in case

                                if (!string.IsNullOrEmpty(sb))
                                {
                                    if (sb.Substring(sb.Length - 1, 1) == ",")
                                    {
                                        sb = sb.Substring(0, sb.Length - 1); // chop last ","
                                    }
                                }

                                theVals.Add("f" + f["FieldDefKey"], sb); // cache key
                            }
                            else if (Convert.ToInt32(f["DisplayType"]) == 13)
                            {
                                // selectize type is a boolean type but valErr OTB formats these values as 'key|key|key'
                                // we need to convert the value to something a api caller will understand
                                // either a string[] or a boolean[] with options.

                                string val = Convert.ToString(src[string.Concat(cfPrefix, f["FieldName"])]);
                                string[] arrBool = new string[] {};
                                if (val is object)
                                {
                                    arrBool = val.Split('|');
                                }

                                string sb = string.Empty;
                                foreach (string b in arrBool)
                                    sb += b.Trim() + "|";
                                if (!string.IsNullOrEmpty(sb))
                                {
                                    if (sb.Substring(sb.Length - 1, 1) == "|")
                                    {
                                        sb = sb.Substring(0, sb.Length - 1); // chop last "|"
                                    }
                                }

                                theVals.Add("f" + f["FieldDefKey"]?.ToString(), sb); // cache key
                            }
                            else
                            {
                                theVals.Add("f" + f["FieldDefKey"], src[string.Concat(cfPrefix, f["FieldName"])]);
                            }
                        }
                    }
                }

                theCF.Add("fields", theFields.ToArray());
                theCF.Add("values", theVals);
                // An empty hierarchy array is still written so clients can rely on the "hier"
                // member.
                theCF.Add("hier", new ArrayList().ToArray()); // no hierarchy, but need to setup this node
                dest[cfKeyLabel] = theCF;
            }

            /// <summary>
            /// Detail-row variant of addCustomFields. It always tags CF1, fills no POST defaults,
            /// does no date or option reformatting, and also writes FieldSetKey into dest.
            /// </summary>
            protected void addCustomFieldsForDetailRows(string cfEntity, string cfPrefix, ref ASObject dest, ref ASObject src, string cfKeyLabel = "CF", string entityCFFieldName = "CustomFieldKey", long fieldSetKey = 0L)
            {
                var cfm = new CFManager();
                int theIndex = 0;
                theIndex += 1;
                string idx = "CF" + theIndex.ToString();
                var theCF = new ASObject();
                var theVals = new ASObject(); // CF values to be output separately from the CF definition.
                var theFields = new ArrayList();
                if (u.OverrideBlank(fieldSetKey, 0L) <= 0L)
                {
                    fieldSetKey = cfm.getFieldSetKey(cfEntity, companyKey, 0);
                }

                dest[string.Concat(idx, "Key")] = cfKeyLabel; // ex, CF2
                dest[string.Concat(idx, "Prefix")] = cfPrefix; // f-xxxxxx
                dest[string.Concat(idx, "Entity")] = cfEntity; // ex, Project, FieldDefs, Company
                dest[string.Concat(idx, "EntityKeyField")] = entityCFFieldName; // ex, CompanyKey, FieldDefKey

                var cf = cfm.loadCF(fieldSetKey, 0, false, (int)userKey);
                foreach (ASObject f in ((ArrayList)cf["fields"]))
                {
                    if (src.ContainsKey(cfPrefix + f["FieldName"]?.ToString()))
                    {
                        dynamic isAllowed;
                        if (Convert.ToInt32(f["Required"]) == 0)
                        {
                            isAllowed = true;
                        }
                        else if (Convert.ToInt32(f["Required"]) == 1 && Convert.ToInt32(f["DisplayWhen"]) == 0)
                        {
                            isAllowed = true;
                        }
                        else
                        {
                            // Unlike addCustomFields, this compares the controlling field's
                            // ToString() directly, without a null-conditional.
                            isAllowed = Convert.ToInt32(f["Required"]) == 1 && Convert.ToInt32(f["DisplayWhen"]) == 1 && src[cfPrefix + f["DisplayWhenFieldDefName"].ToString()].ToString() == u.OverrideBlank(f["DisplayWhenValue"].ToString());
                        }

                        if (Convert.ToBoolean(isAllowed))
                        {
                            theFields.Add(f);
                            theVals.Add("f" + f["FieldDefKey"]?.ToString(), src[cfPrefix + f["FieldName"]?.ToString()]);
                        }
                    }
                }

                theCF.Add("fields", theFields.ToArray());
                theCF.Add("values", theVals);
                theCF.Add("hier", new ArrayList().ToArray()); // no hierarchy, but need to setup this node
                dest[cfKeyLabel] = theCF;
                dest["FieldSetKey"] = fieldSetKey;
            }

            /// <summary>
            /// Updates the child key references with their new keys.
            /// </summary>
            /// <param name="item">The item whose detail rows are updated.</param>
            /// <param name="keyMap">The old and new keys of the successfully saved items.</param>
            /// <param name="keyName">The name of the detail key attribute.</param>
            protected void setDetailKeys(ASObject item, Array keyMap, string keyName)
            {
                // Items without a details list are left untouched.
                if (item["details"] is null)
                {
                    return; // exit sub
                }

                // first get keys into an array
                var keys = new Hashtable();
                // Only the first new key for each old key is kept when keyMap repeats an old key.
                foreach (GALTEVIO.Framework.KeyMap.TableItem tb in keyMap)
                {
                    long oldKey = Convert.ToInt64(tb.OldKey);
                    long newKey = Convert.ToInt64(tb.NewKey);
                    if (!keys.ContainsKey(oldKey))
                    {
                        keys.Add(oldKey, newKey);
                    }
                }

                // The details are in an ASOBject rather than a tuple (as stands), so we must loop through each.
                foreach (ASObject detail in ((ArrayList)((ASObject)item)["details"]))
                {
                    // Details with a key of 0 or an unmapped key keep their value. For example,
                    // with map 12 to 345, a detail key of 12 becomes Encrypt("345").
                    long oldKey = u.OverrideBlank(detail[keyName], 0L);
                    // Table name, database key
                    if (oldKey != 0L & keys.ContainsKey(oldKey))
                    {
                        long newKey = Convert.ToInt64(keys[oldKey]);
                        string encodedKeyStr = Encrypt(newKey.ToString());
                        detail[keyName] = encodedKeyStr;
                    }
                }
            }

            /// <summary>
            /// response that is an unsuccessful/unsupport response to a request that is not GET, POST, or PUT
            /// </summary>
            /// <remarks></remarks>
            protected void responseInvalid()
            {
                // Sets 400 directly. buildResponse keeps it because it only replaces a 200, unless
                // success entries turn it into 207.
                var errObj = new ASObject();
                errObj.Add("error", "unsupported method - invalid Request");
                appendError(errObj);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);
            }

            /// <summary>
            /// response that is an unsuccessful response to a request that is not authorized
            /// </summary>
            /// <remarks></remarks>
            protected void responseUnauthorized()
            {
                // The 401 survives buildResponse unless the handler also appended successes, which
                // yields 207.
                var errObj = new ASObject();
                errObj.Add("error", "Unauthorized");
                appendError(errObj);
                setupResponse(context, APIBase.StatusCodes.UNAUTHORIZED);
            }

            /// <summary>
            /// Converts each data row into a camel-cased ASObject. Key columns (names ending in
            /// "key") are encrypted, numeric-looking values are rounded, date-looking values are
            /// passed as they are, and the rest become strings. fieldMap can rename key columns.
            /// ignoreFieldList drops columns, compared by lower-case name, so its entries must be
            /// lower case.
            /// </summary>
            protected ArrayList getArrayListFromDataTable(DataTable dt, ArrayList ignoreFieldList = null, ASObject fieldMap = null)
            {
                var myList = new ArrayList();
                if(fieldMap is null)
                    fieldMap = new ASObject();

                int round = 3;
                if (dt == null)
                {
                    return myList;
                }

                foreach (DataRow r in dt.Rows)
                {
                    var row = new ASObject();
                    foreach (DataColumn c in dt.Columns)
                    {
                        // With an ignore list, every key column not listed goes through the
                        // renamed or plain branch, so the time_key test below runs only when no
                        // list is given.
                        if (c.ColumnName.ToLower().EndsWith("key"))
                        {
                            if (ignoreFieldList != null)
                            {
                                if (!ignoreFieldList.Contains(c.ColumnName.ToLower()))
                                {
                                    if (fieldMap[c.ColumnName] != null)
                                        row.Add(toCamelCase(Convert.ToString(fieldMap[c.ColumnName])), Encrypt(u.OverrideBlank(r[c.ColumnName], 0L).ToString()));
                                    else
                                        row.Add(toCamelCase(c.ColumnName), Encrypt(u.OverrideBlank(r[c.ColumnName], 0L).ToString()));
                                }
                            }

                            else if (c.ColumnName.ToLower() == "time_key" | c.ColumnName.ToLower() == "timekey")
                            {
                                row.Add(toCamelCase(c.ColumnName), Encrypt(u.OverrideBlank(r[c.ColumnName].ToString())));
                            }

                            else
                            {
                                if (fieldMap[c.ColumnName] != null)
                                    row.Add(toCamelCase(Convert.ToString(fieldMap[c.ColumnName])), Encrypt(u.OverrideBlank(r[c.ColumnName], 0L).ToString()));
                                else
                                    row.Add(toCamelCase(c.ColumnName), Encrypt(u.OverrideBlank(r[c.ColumnName], 0L).ToString()));
                            }
                        } // PK, FK, etc.

                        else if (IsNumeric(r[c.ColumnName].ToString()))
                        {
                            if (ignoreFieldList != null)
                            {
                                if (!ignoreFieldList.Contains(c.ColumnName.ToLower()))
                                {
                                    row.Add(toCamelCase(c.ColumnName), u.OverrideBlank(r[c.ColumnName], 0d, "", 2));
                                }
                            }
                            // clean up exchange rate to 6 decimals if not already
                            else if (c.DataType.Name.ToLower() == "string")
                            {
                                row.Add(toCamelCase(c.ColumnName), u.OverrideBlank(r[c.ColumnName]));
                            }

                            else if (c.DataType.Name.ToLower() == "decimal")
                            {
                                // The round variable is declared outside the loops. Once an
                                // "exchangerate" column is seen, later decimal columns in the same
                                // and following rows also round to 6 places.
                                if (c.ColumnName.ToLower() == "exchangerate")
                                {
                                    round = 6;
                                }

                                // Positive values are rounded to the current precision, for
                                // example 1.23456789 becomes 1.235, or 1.234568 for an exchange
                                // rate. Other values go through the two-decimal OverrideBlank
                                // path.
                                if (u.OverrideBlank(r[c.ColumnName], 0L) > 0L)
                                {
                                    row.Add(toCamelCase(c.ColumnName), Math.Round(Convert.ToDouble(r[c.ColumnName]), round)); // when value is typed by keyboard it creates a long decimal, round
                                }
                                else
                                {
                                    row.Add(toCamelCase(c.ColumnName), u.OverrideBlank(r[c.ColumnName], 0d, "", 2)); // don't bother mucking with a zero'd out zero
                                }
                            }

                            else
                            {
                                row.Add(toCamelCase(c.ColumnName), u.OverrideBlank(r[c.ColumnName], 0d, "", 2));
                            }
                        }
                        else if (IsDate(r[c.ColumnName].ToString()))
                        {
                            if (ignoreFieldList != null)
                            {
                                if (!ignoreFieldList.Contains(c.ColumnName.ToLower()))
                                {
                                    row.Add(toCamelCase(c.ColumnName), r[c.ColumnName]);
                                }
                            }
                            else
                            {
                                row.Add(toCamelCase(c.ColumnName), r[c.ColumnName]);
                            }
                        }
                        else if (ignoreFieldList is object)
                        {
                            if (!ignoreFieldList.Contains(c.ColumnName.ToLower()))
                            {
                                row.Add(toCamelCase(c.ColumnName), u.OverrideBlank(r[c.ColumnName], string.Empty));
                            }
                        }

                        else
                        {
                            row.Add(toCamelCase(c.ColumnName), u.OverrideBlank(r[c.ColumnName], string.Empty));
                        }
                    }

                    myList.Add(row);
                }

                return myList; // build on response usgin context_response_write with this dataset
            }

            /// <summary>
            /// Converts one ASObject into a one-row list using the same rules as
            /// getArrayListFromDataTable. It also expands a "cf" member into its named values and
            /// nested object arrays into numbered sub-lists.
            /// </summary>
            protected ArrayList getArrayListFromASObject(ASObject ob, ArrayList ignoreFieldList = null)
            {
                var myList = new ArrayList();
                var row = new ASObject();
                foreach (dynamic k in ob.Keys)
                {
                    if (u.OverrideBlank(k).ToLower().EndsWith("key"))
                    {
                        if (ignoreFieldList != null)
                        {
                            if (!ignoreFieldList.Contains(k.ToLower()))
                            {
                                row.Add(toCamelCase(Convert.ToString(k)), Encrypt(u.OverrideBlank(ob[k], 0L).ToString()));
                            }
                        }
                        else if (ob[k].GetType().ToString() == "System.Guid")
                        {
                            row.Add(toCamelCase(Convert.ToString(k)), Encrypt(u.OverrideBlank(ob[k].ToString())));
                        }
                        else if (u.OverrideBlank(ob[k], 0L) == 0L)
                        {
                            row.Add(toCamelCase(Convert.ToString(k)), ""); // don't encrypt zero
                        }

                        else
                        {
                            row.Add(toCamelCase(Convert.ToString(k)), Encrypt(u.OverrideBlank(ob[k], 0L).ToString()));
                        }
                    }
                    else if (u.OverrideBlank(k).ToLower() == "cf")
                    {
                        // Each custom field with a QualifiedFieldName is output under that name,
                        // which is not camel-cased, taking its value from the values node under
                        // "f" plus FieldDefKey.
                        ASObject cf = (ASObject)ob[k];
                        foreach (ASObject f in ((ArrayList)cf["fields"]))
                        {
                            if (u.OverrideBlank(f["QualifiedFieldName"]).Length > 0)
                            {
                                ASObject cfValues = (ASObject)cf["values"];
                                row.Add(f["QualifiedFieldName"], u.OverrideBlank(cfValues["f" + f["FieldDefKey"]?.ToString()]));
                            }
                        }
                    }

                    else if (IsNumeric(ob[k].ToString()))
                    {
                        if (ignoreFieldList != null)
                        {
                            if (!ignoreFieldList.Contains(k.ToLower()))
                            {
                                row.Add(toCamelCase(Convert.ToString(k)), u.OverrideBlank(ob[k], 0d, "", 2));
                            }
                        }
                        else
                        {
                            row.Add(toCamelCase(Convert.ToString(k)), u.OverrideBlank(ob[k], 0d, "", 2));
                        }
                    }

                    else if (IsDate(ob[k].ToString()))
                    {
                        if (ignoreFieldList != null)
                        {
                            if (!ignoreFieldList.Contains(k.ToLower()))
                            {
                                // Dates are converted to ISO text here, unlike
                                // getArrayListFromDataTable, which passes the raw value.
                                row.Add(toCamelCase(Convert.ToString(k)), u.FormatISODate(Convert.ToDateTime(ob[k]), true));
                            }
                        }
                        else
                        {
                            row.Add(toCamelCase(Convert.ToString(k)), u.FormatISODate(Convert.ToDateTime(ob[k]), true));
                        }
                    }

                    // Changed this code to output the subdetails as yet another list
                    // From there, if it gets too taxing, the detail level for each sub can be cut down

                    else if (ob[k].GetType().ToString() == "System.Object[]")
                    {
                        int tIdx = 0;
                        foreach (ASObject o in ((object[])ob[k]))
                        {
                            row.Add(toCamelCase(Convert.ToString(k)) + tIdx.ToString(), getArrayListFromASObject(o));
                            tIdx++;
                        }
                    }
                    else if (ignoreFieldList != null)
                    {
                        if (!ignoreFieldList.Contains(k.ToLower()))
                        {
                            row.Add(toCamelCase(Convert.ToString(k)), u.OverrideBlank(ob[k], string.Empty));
                        }
                    }

                    else
                    {
                        row.Add(toCamelCase(Convert.ToString(k)), u.OverrideBlank(ob[k], string.Empty));
                    }
                }

                myList.Add(row);

                return myList; // build on response usgin context_response_write with this dataset
            }

            /// <summary>
            /// Builds a query range from optional text dates. Blank bounds default to 20 years back
            /// and 7 days ahead, or to DateTime.MinValue and MaxValue when nullIsMinMax is set.
            /// </summary>
            protected (DateTime start, DateTime end) getDateRangeFromParms(string startDateStr, string endDateStr, bool nullIsMinMax = false)
            {
                DateTime start = DateTime.Today.AddYears(-20);
                DateTime end = DateTime.Today.AddDays(7d); // solves for server vs user time zone issues
                if (startDateStr.Length > 0)
                {
                    // TryParse overwrites the out value even on failure, so unparseable text gives
                    // DateTime.MinValue instead of the default. A bad end date therefore yields an
                    // empty range.
                    DateTime.TryParse(startDateStr, out start);
                }
                else if (nullIsMinMax)
                    start = DateTime.MinValue;

                if (endDateStr.Length > 0)
                {
                    DateTime.TryParse(endDateStr, out end);
                }
                else if (nullIsMinMax)
                    end = DateTime.MaxValue;

                return (start , end);
            }

            /// <summary>
            /// Returns true when any row has errorType "error". Every row is then appended as an
            /// error using its errorMessage and fieldName columns. A missing column yields "Unknown
            /// error" or "", and any exception also returns true.
            /// </summary>
            protected bool AItableErrorsExist(DataTable tbl)
            {
                bool retVal = false;
                try
                {
                    if (tbl.Columns.Contains("errorType") && tbl.Rows.Count > 0)
                    {
                        foreach (DataRow rw in tbl.Rows)
                        {
                            var value = rw["errorType"].ToString();
                            if (value == "error")
                            {
                                retVal = true;
                                break;
                            }
                        }

                        if (retVal)
                        {
                            // The rows pass through getArrayListFromDataTable, so the columns must
                            // camel-case to "errorMessage" and "fieldName".
                            ArrayList AIerrors = getArrayListFromDataTable(tbl);
                            foreach (ASObject fld in AIerrors)
                            {
                                string errorMessage = ((ASObject)fld)["errorMessage"]?.ToString() ?? "Unknown error";
                                string field = ((ASObject)fld)["fieldName"]?.ToString() ?? "";
                                appendError(errorMessage, field, 400L);
                                writeToLog(errorMessage);
                            }
                        }
                    }
                }

                catch (Exception ex)
                {
                    retVal = true;
                }

                return retVal;
            }

            /// <summary>
            /// Returns shallow copies of each item with the first letter of every key lowered. Two
            /// keys that differ only in that letter, such as "Name" and "name", make Hashtable.Add
            /// throw.
            /// </summary>
            protected ArrayList camelCaseArayListOfASObjects(ArrayList myList)
            {
                var retList = new ArrayList();
                for (int i = 0, loopTo = myList.Count - 1; i <= loopTo; i++)
                {
                    ASObject thisItem = (ASObject)myList[i];
                    var copiedItem = new ASObject();
                    foreach (DictionaryEntry pair in ((Hashtable)thisItem))
                        copiedItem.Add(toCamelCase(Convert.ToString(pair.Key)), pair.Value);
                    retList.Add(copiedItem);
                }

                return retList;
            }

            /// <summary>
            /// Only the first character changes, so "CompanyKey" becomes "companyKey" and "URL"
            /// becomes "uRL". An empty string throws from Substring.
            /// </summary>
            public static string toCamelCase(string val)
            {
                return val.Substring(0, 1).ToLower() + val.Substring(1);
            }

            /// <summary>
            /// Returns a DateTime for non-empty text and the empty string otherwise, so callers
            /// receive either type.
            /// </summary>
            protected dynamic isoDate(string value)
            {
                if (value.Length > 0)
                {
                    return Convert.ToDateTime(value);
                }
                else
                {
                    return value;
                }
            }

            /// <summary>
            /// Returns a value indicating whether a specified string can be converted to a number.
            /// IsNumeric returns True if the entireexpression is recognized as a number; otherwise, it returns False.
            /// </summary>
            /// <param name="value">A <see cref="String" /> containing any data type.</param>
            /// <returns>Boolean</returns>
            /// <remarks></remarks>
            public static bool IsNumeric(string value)
            {
                // Uses the current culture's number rules. "1,000" and "-2.5" pass, but "1e5"
                // fails because exponents are not allowed by default.
                return decimal.TryParse(value, out _);
            }

            /// <summary>
            /// Parses with the current culture, so whether a string counts as a date depends on the
            /// server's settings.
            /// </summary>
            public bool IsDate(string value)
            {
                DateTime d;
                if (DateTime.TryParse(value, out d))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }

            /// <summary>
            /// Each call overwrites the status and content type, so the last call wins, and
            /// buildResponse's call comes last. Content-Length is added only for a positive length.
            /// </summary>
            public static void setupResponse(HttpContext context, StatusCodes statusCode = StatusCodes.MULTISTATUS, int contentLength = 0, string contentType = "application/json")
            {
                var x = context;
                x.Response.StatusCode = (int)statusCode;
                x.Response.ContentType = contentType;
                x.Response.Charset = "UTF-8";
                x.Response.AddHeader("Access-Control-Allow-Origin", "*");
                x.Response.AddHeader("Access-Control-Allow-Headers", "usertoken, apiaccesstoken, content-type");
                if (contentLength > 0)
                {
                    x.Response.AddHeader("Content-Length", contentLength.ToString());
                }
            }

            public static void writeToFileLog(string message)
            {
                var u = new Utilities();
                // Reads the DebugAPI setting on every call, since this method is static and cannot
                // use the cached flag.
                if (u.OverrideBlank(u.GetAppSetting("DebugAPI"), false))
                {
                    u.writeToLog(message, "ApiLog.wjlog");
                }
            }

            protected void writeToLog(string message)
            {
                if (!debugAPI.HasValue)
                {
                    // The DebugMCP setting is read once per instance and cached in debugAPI.
                    debugAPI = u.OverrideBlank(u.GetAppSetting("DebugMCP"), false);
                }

                if ((bool)debugAPI)
                {
                    u.writeToLog(message, "MCPLog.wjlog");
                }
            }

            /// <summary>
            /// Writes one row through sptApiLogInsert keyed by guid. It uses its own DAL, so it
            /// does not disturb parameters a handler has staged on the shared one.
            /// </summary>
            public void log(string msg, string verb = "", bool isResponse = false)
            {
                string thepath;
                var d = new DAL();
                var u = new Utilities();
                // When path is blank, PATH_INFO from HttpContext.Current is logged instead.
                if (path.Length == 0)
                {
                    thepath = HttpContext.Current.Request.ServerVariables["PATH_INFO"];
                }
                else
                {
                    thepath = path;
                }

                // Requests without a verb take the HTTP method, while response rows keep the blank
                // verb.
                if (string.IsNullOrEmpty(verb) & !isResponse)
                {
                    verb = context.Request.HttpMethod;
                }

                d.RemoveParameters(false);
                d.AddParameter("ApiLogKey", guid);
                d.AddParameter("CompanyKey", companyKey);
                d.AddParameter("UserKey", userKey);
                d.AddParameter("ApiAccessToken", u.OverrideBlank(apiAccessToken));
                d.AddParameter("UserToken", u.OverrideBlank(userToken));
                d.AddParameter("IP", ip);
                d.AddParameter("Path", thepath);
                d.AddParameter("Verb", verb);
                d.AddParameter("Message", msg + System.Environment.NewLine);
                d.AddParameter("IsResponse", isResponse);
                d.AddParameter("ReportKey", reportKey); // this represents a performance looping index from transactional api endpoint
                d.AddParameter("IsImport", u.BoolToDB(isImport)); // flagged as import based
                // Only response rows carry ResponseCode, which is the status already set when
                // buildResponse logs.
                if (isResponse)
                {
                    d.AddParameter("ResponseCode", (long)context.Response.StatusCode);
                }

                d.ExecNonQuery("sptApiLogInsert");
            }

            /// <summary>
            /// Updates the row count of this request's log entry, identified by guid and company.
            /// </summary>
            public void logPostPutCount(long count)
            {
                var d = new DAL();
                var u = new Utilities();
                d.RemoveParameters(false);
                d.AddParameter("ApiLogKey", guid);
                d.AddParameter("CompanyKey", companyKey);
                d.AddParameter("NumberOfRows", count);

                d.ExecNonQuery("sptApiLogUpdateCount");
            }

            /// <summary>
            /// Logs a report's start (time and column count) or end (time and row count) against
            /// the same guid, so a start call should be paired with an end call.
            /// </summary>
            public void logReport(long count, bool isStart = false)
            {
                var d = new DAL();
                var u = new Utilities();
                d.RemoveParameters(false);
                d.AddParameter("ApiLogKey", guid);
                d.AddParameter("CompanyKey", companyKey);
                if (isStart)
                {
                    d.AddParameter("StartQuery", DateTime.Now);
                    d.AddParameter("NumberOfColumns", count);
                    d.ExecNonQuery("sptApiLogInsertReportStart");
                }
                else
                {
                    d.AddParameter("EndQuery", DateTime.Now);
                    d.AddParameter("NumberOfRows", count);
                    d.ExecNonQuery("sptApiLogInsertReportEnd");
                }
            }

            /// <summary>
            /// it can be used for generation of an error in the Todo action
            /// </summary>
            /// <remarks></remarks>
            public void emailNotifier()
            {
                // The notification is sent only when processEmailPage, given this request's log
                // key, returns a positive value.
                var e = new EmailV2(companyKey, userKey);
                var page = new ASObject();
                page["apiLogKey"] = guid;
                if (e.processEmailPage(EmailV2.EmailType.ApiStatus, 0L, page) > 0)
                {
                    e.addTo(u.OverrideBlank(u.GetAppSetting("ApiLogEmails")), "dev@mail.example"); // don't override that's the whole point of todos!
                    e.subject = e.localizeSubject("|36805|Api todo Error|", EmailV2.EmailType.ApiStatus);
                    e.from = "api@mail.example";
                    e.sendMail("", "", 0L, "", 0L, true, true);
                }
            }

            /// <summary>
            /// Resolves a field set key. A spec sheet ID is tried first through sptSpecSheetValid,
            /// giving its FieldSetKey, or 0 when it returns no rows. Only when nothing is populated
            /// is fieldSetID validated through validFieldSetID with -1.
            /// </summary>
            protected long getFieldSetKeyForFullSpecOrFSID(long companyKey, string fullSpecID, string fieldSetID, long overrideIfBlank = 0L)
            {
                // check to see if it is a full spec id first...

                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@ID", fullSpecID);
                var dv = d.ExecuteDataView("sptSpecSheetValid");
                if (d.Populated)
                {
                    if (dv.Count > 0)
                    {
                        return Convert.ToInt64(dv[0]["FieldSetKey"]);
                    }
                    else
                    {
                        return 0L;
                    } 
                }
                else
                {
                    return dw.validFieldSetID(companyKey, fieldSetID, -1L);
                }
            }

            /// <summary>
            /// HTTP status codes used by the API. UNKNOWN (0) makes createErrorObj leave out
            /// "status". setupResponse defaults to MULTISTATUS (207) when no code is passed.
            /// </summary>
            public enum StatusCodes
            {
                UNKNOWN = 0,
                MULTISTATUS = 207,
                BAD_REQUEST = 400,
                NOT_FOUND = 404,
                FORBIDDEN = 403,
                INTERNAL_SERVER_ERROR = 500,
                METHOD_NOT_ALLOWED = 405,
                NO_CONTENT = 204,
                OK = 200,
                CREATED = 201,
                MOVED_PERMANENTLY = 301,
                UNAUTHORIZED = 401,
                TOO_MANY_REQUESTS = 429
            }
        }
    }
}
