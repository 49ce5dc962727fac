/*
 * Exposes calendar resources through API handlers for delete, get, post and put, with request
 * data, the company and user keys, and the response collectors (errors, data, appendSuccess,
 * appendError) all coming from APIBase. Delete and get build a RemoteObjectRequest and call
 * CalendarResource methods, decrypting the calendarResourceKey query value first. Post and put map
 * each submitted item's fields and pass it through an EDI import, reporting one success or error
 * entry per item. Keys returned to the caller are encrypted.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.CM;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public class CalendarResources : APIBase
    {
        /// <summary>
        /// The stored path is read again in getHandler, where it is split on '/'.
        /// </summary>
        public CalendarResources(string path)
        {
            this.path = path;
        }
        public override void deleteHandler()
        {
            // Deletes only run when the AllowAPIDeletes app setting converts to true; otherwise
            // responseInvalid is sent and nothing is changed.
            bool isAllowed = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes")));
            if (!isAllowed)
            {
                responseInvalid();
                return;
            }
            CalendarResource conn = new CalendarResource();
            RemoteObjectRequest ror = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            ASObject responseData = new ASObject();
            try
            {
                // Each of the three nested checks adds error -504 when it fails: an empty query
                // string, no calendarResourceKey, or an empty calendarResourceKey value.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["calendarResourceKey"] != null)
                    {
                        if (request.QueryString["calendarResourceKey"].Length > 0)
                        {
                            DataManager dmgr = new DataManager();
                            ArrayList list = new ArrayList();
                            ASObject item = new ASObject();
                            // The incoming key is encrypted and is decrypted here before it goes
                            // into the single-entry list.
                            item["CalendarResourceKey"] = Decrypt(request.QueryString["calendarResourceKey"]);
                            list.Add(item);
                            // A delete is sent as an update batch: the one item is placed in
                            // deletedItems, and the serialized DataManager is passed as the
                            // "lines" parameter to updateCalendarResources.
                            dmgr.deletedItems = list.ToArray();
                            ror.clearParams();
                            ror.addParam("lines", dmgr.toASObject());
                            conn.updateCalendarResources(ror);
                            responseData.Add("message", "Calendar Resource Deleted.");
                            appendSuccess(responseData);
                        }
                        else
                            errors.Add("-504"); // missing required parameters
                    }
                    else
                        errors.Add("-504");
                }
                else
                    errors.Add("-504");
            }
            catch (Exception ex)
            {
                // Any exception becomes one "Unknown error" message carrying the exception text,
                // including failures in Decrypt or in the update call.
                appendError("Unknown error: " + ex.Message);
            }
        }
        public override void getHandler()
        {
            // uses remoteobjectrequest
            RemoteObjectRequest ror = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            Array paths = u.OverrideBlank(path).Split('/');

            long calendarResourceKey = 0;
            CalendarResource conn = new CalendarResource();
            DataTable dt = new DataTable();
            try
            {
                // Without a calendarResourceKey, every resource is listed.
                if (request.QueryString.HasKeys() && request.QueryString["calendarResourceKey"] != null)
                {
                    if (request.QueryString["calendarResourceKey"] != null)
                    {
                        if (request.QueryString["calendarResourceKey"].Length > 0)
                        {
                            // Convert.ToInt64 throws if the decrypted text is not numeric, and the
                            // catch below turns that into an error.
                            calendarResourceKey = Convert.ToInt64(Decrypt(request.QueryString["calendarResourceKey"]));
                            ror.clearParams();
                            ror.addParam("calendarResourceKey", calendarResourceKey);
                            ASObject result1 = conn.getData(ror);
                            // A single-key lookup returns its rows under data.table, while the
                            // full listing below returns them under data.list.
                            dt = (DataTable)((ASObject)((Hashtable)result1)["data"])["table"];
                        }
                        else
                            errors.Add("-504");
                    }
                }
                else
                {
                    ror.clearParams();
                    ASObject result1 = conn.loadCalendarResources(ror);
                    dt = (DataTable)((ASObject)((Hashtable)result1)["data"])["list"];
                }
                // If the key was present but blank, dt is still the empty table created above, so
                // calendarResource is written as an empty list next to the -504 error. When isZap
                // evaluates to 1, the row list is wrapped in an outer one-element list, for
                // example [[r1, r2]] instead of [r1, r2].
                if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
                {
                    ArrayList pl = new ArrayList();
                    pl.Add(getArrayListFromDataTable(dt));
                    data.Add("calendarResource", pl);
                }
                else
                {
                    data.Add("calendarResource", getArrayListFromDataTable(dt));
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message);
            }
        }
        public override void postHandler()
        {
            EDI edi = new EDI(EDI.ImportType.ERols, companyKey, userKey);
            ASObject response = new ASObject();
            ASObject ediData = new ASObject();
            ASObject edited = new ASObject();

            // The whole batch is rejected before any item is processed: more than 100 items gives
            // -500 with 429, and an empty array gives -501 with 400. Because the dynamic Length is
            // used, parms["array"] must be an array.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-500"), "calendarResources"));
                appendError(response);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-501"), "calendarResources"));
                appendError(response);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            // Items are processed one at a time and independently. A failed item adds an error
            // entry and the loop moves on, so one response can mix successes and errors.
            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                response = new ASObject();
                ediData = new ASObject();
                edited = new ASObject();
                addCalendarResourceFields(edited, item);
                ediData = edi.ProcessData(edited, false);
                if (ediData.ContainsKey("errors"))
                {
                    ASObject t = new ASObject();
                    // A non-blank gridKey on the failing item is copied into the shared gridKey
                    // field before the error is built. The field is not reset, so it keeps its
                    // last value for later items.
                    if (u.OverrideBlank(item["gridKey"]).Length > 0) { gridKey = Convert.ToString(item["gridKey"]); }
                    t.Add("error", responseErrors(ediData, "calendarResources", StatusCodes.BAD_REQUEST));
                    appendError(t);
                    continue;
                }
                else
                {
                    // The encrypted key is added only when the EDI result contains
                    // CalendarResourceKey. The original submitted item is echoed back under
                    // "data".
                    if (ediData.ContainsKey("CalendarResourceKey"))
                    {
                        response.Add("calendarResourceKey", Encrypt(Convert.ToString(ediData["CalendarResourceKey"])));
                    }
                    response.Add("data", item);
                    appendSuccess(response);
                    continue;
                }
            }
        }
        /// <summary>
        /// This follows the same steps as postHandler, using the same ERols import and limits. The
        /// only difference is the label "cal" passed to responseErrors for item failures.
        /// </summary>
        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.ERols, companyKey, userKey);
            ASObject response = new ASObject();
            ASObject ediData = new ASObject();
            ASObject edited = new ASObject();

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-500"), "calendarResources"));
                appendError(response);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-501"), "calendarResources"));
                appendError(response);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                response = new ASObject();
                ediData = new ASObject();
                edited = new ASObject();
                addCalendarResourceFields(edited, item);
                ediData = edi.ProcessData(edited, false);
                if (ediData.ContainsKey("errors"))
                {
                    ASObject t = new ASObject();
                    // The gridKey behaves as in postHandler: it is set only when present and is
                    // never cleared.
                    if (u.OverrideBlank(item["gridKey"]).Length > 0) { gridKey = Convert.ToString(item["gridKey"]); }
                    t.Add("error", responseErrors(ediData, "cal", StatusCodes.BAD_REQUEST));
                    appendError(t);
                    continue;
                }
                else
                {
                    if (ediData.ContainsKey("CalendarResourceKey"))
                    {
                        response.Add("calendarResourceKey", Encrypt(Convert.ToString(ediData["CalendarResourceKey"])));
                    }
                    response.Add("data", item);
                    appendSuccess(response);
                    continue;
                }
            }
        }
        /// <summary>
        /// This builds the EDI record from only two values: the handler's isImport flag and
        /// resourceName, which addField copies from the request item into the ResourceName key.
        /// </summary>
        private void addCalendarResourceFields(ASObject dest, Object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "ResourceName", "resourceName");
        }
    }
}
