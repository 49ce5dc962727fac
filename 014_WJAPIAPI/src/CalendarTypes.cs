/*
 * Serves calendar (meeting) types through an APIBase handler. GET returns one type or the full
 * list, POST and PUT send up to 100 items each through the EDI meeting-type importer, and DELETE
 * removes one type when the AllowAPIDeletes setting allows it. Keys are encrypted in query strings
 * and responses; they are decrypted before reaching CalendarType and encrypted again when new keys
 * are returned. The handlers return nothing: they write into base-class state such as errors,
 * data, appendSuccess and appendError. POST and PUT run the same per-item loop, and both build
 * importer fields with addCalendarTypeFields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Web;
using System.Data;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.Modules.Admin.CM;
using MELVOTRO.Modules.Admin;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;

namespace WJAPI.API
{
    /// <summary>
    /// The request, parms, companyKey, userKey, u, data and errors members used throughout come
    /// from APIBase, not from this class.
    /// </summary>
    public class CalendarTypes : APIBase
    {
        public CalendarTypes(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // convertBoolean falls back to false, so deletes stay disabled when the setting is
            // missing or unreadable.
            Boolean allowDeletes = (Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false)));
            if (!allowDeletes)
            {
                // Returns before the query string is read, so no key is decrypted when deletes are
                // off.
                responseInvalid();
                return;
            }
            CalendarType calendartype = new CalendarType();
            RemoteObjectRequest req = new RemoteObjectRequest(companyKey,userKey);
            ASObject results = new ASObject();
            try
            {

                // Each of the three nested checks adds the same -504 code when it fails: no query
                // keys, no calendarTypeKey, or an empty calendarTypeKey.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["calendarTypeKey"] != null)
                    {
                        if (request.QueryString["calendarTypeKey"].Length > 0)
                        {

                            DataManager deletebase = new DataManager();
                            ArrayList deletelines = new ArrayList();
                            ASObject deleteitem = new ASObject();
                            // The client sends the key encrypted; Decrypt turns it back into the
                            // stored CalendarTypeKey, and a failure there lands in the catch
                            // below.
                            deleteitem["CalendarTypeKey"] = Decrypt(request.QueryString["calendarTypeKey"]);
                            deletelines.Add(deleteitem);
                            // The delete goes through the same updateMeetingTypes call used for
                            // batch edits, with a DataManager whose deletedItems holds just this
                            // one row.
                            deletebase.deletedItems = deletelines.ToArray();
                            req.clearParams();
                            req.addParam("lines", deletebase.toASObject());
                            calendartype.updateMeetingTypes(req);
                            // Success is reported once updateMeetingTypes returns without
                            // throwing.
                            results.Add("message", "Calendar Type Deleted.");
                            appendSuccess(results);
                        }
                        else
                        {
                            errors.Add("-504");

                        }

                    }
                    else
                    {
                        errors.Add("-504");

                    }
                }
                else
                {
                    errors.Add("-504");

                }



            }
            catch (Exception e)
            {
                // Every exception, including those from decryption, is reported as an "Unknown
                // error" with the exception message.
                appendError("Unknown error: " + e.Message);
            }
            finally
            {
                
            }


        }
        public override void getHandler()
        {
            RemoteObjectRequest req = new RemoteObjectRequest(companyKey,userKey);
            Array urlPath = u.OverrideBlank(path).Split('/');
            ASObject error = new ASObject();
            DataTable dt = new DataTable();
            Int64 calendarTypeKey = 0;
            CalendarType calendartype = new CalendarType();
            string reqKeyName = "calendarTypeKey";
            string respKeyName = "calendarType";
            try
            {
                // Without a calendarTypeKey the full list of calendar types is returned. With a
                // calendarTypeKey, only that one record is returned.
                if (request.QueryString.HasKeys() && request.QueryString[reqKeyName] != null)
                {
                    if (request.QueryString[reqKeyName] != null)
                    {
                        if (request.QueryString[reqKeyName].Length > 0)
                        {

                        // The decrypted text must parse as Int64; non-numeric text throws and is
                        // reported by the catch at the end.
                        calendarTypeKey = Convert.ToInt64(Decrypt(request.QueryString[reqKeyName]));
                            req.clearParams();
                            req.addParam(reqKeyName, calendarTypeKey);
                            ASObject result = calendartype.getData(req);
                            // A blank accessDenied counts as false. When it is true, the -905
                            // error is returned and no data is added.
                            if (Convert.ToBoolean(u.OverrideBlank(result["accessDenied"], false)))
                            {
                                error.Clear();
                                error.Add("error", responseErrors(Convert.ToInt32("-905"), respKeyName));
                                appendError(error);
                                return;
                            }
                            // A single-record lookup returns its rows under data.table, while the
                            // full list at the else branch comes under data.list.
                            dt = (DataTable)((ASObject)result["data"])["table"];

                        }
                        else
                        {
                            // After this -504 the method does not return, so dt stays an empty
                            // table and an empty calendarType array is still added below.
                            errors.Add("-504");

                        }

                    }
                }
                else
                {
                    req.clearParams();
                    ASObject result = calendartype.loadmeetingTypes(req);
                    dt = (DataTable)((ASObject)result["data"])["list"];
                }

                // With isZap=1 the rows are wrapped in one extra array, so rows r1 and r2 come
                // back as [[r1, r2]] instead of [r1, r2].
                if (u.OverrideBlank(request.QueryString["isZap"], 0) == 1)
                {
                    ArrayList zapData = new ArrayList();
                    zapData.Add(getArrayListFromDataTable(dt));
                    data.Add(respKeyName, zapData);
                }
                else
                {
                    data.Add(respKeyName, getArrayListFromDataTable(dt));
                }
            }
            catch (Exception e)
            {
                appendError("Unknown error: " + e.Message);
            }
            finally
            {

            }


        }

        public override void postHandler()
        {
            EDI edi = new EDI(EDI.ImportType.MeetingTypes, companyKey, userKey);
            ASObject results = new ASObject();
            ASObject dresults = new ASObject();
            ASObject dfields = new ASObject();
            // More than 100 items is refused as a whole with -500 and status 429, before anything
            // is imported.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                results.Clear();
                results.Add("error", responseErrors(Convert.ToInt32("-500"), "calendarType"));
                appendError(results);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }
            // An empty array is refused with -501 and status 400.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                results.Clear();
                results.Add("error", responseErrors(Convert.ToInt32("-501"), "calendarType"));
                appendError(results);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            // Each item is imported on its own, so one failed item does not stop later ones, and
            // the response can mix successes and errors.
            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                results = new ASObject();
                dresults = new ASObject();
                dfields = new ASObject();
                addCalendarTypeFields(dfields, item);
                dresults = edi.ProcessData(dfields, false);
                if (dresults.ContainsKey("errors"))
                {
                    ASObject errors = new ASObject();
                    // gridKey is a shared field set before responseErrors runs; it is not reset
                    // between items, so a later failing item with no gridKey keeps the earlier
                    // value.
                    if (u.OverrideBlank(item["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(item["gridKey"]);
                    }
                    errors.Add("error", responseErrors(dresults, "calendarType", StatusCodes.BAD_REQUEST));
                    appendError(errors);
                }
                else
                {
                    if (dresults.ContainsKey("CalendarTypeKey"))
                    {
                        // The new key is returned encrypted, and only when the importer reports a
                        // CalendarTypeKey.
                        results.Add("calendarTypeKey", Encrypt(Convert.ToString(dresults["CalendarTypeKey"])));
            }
                    // The request item is sent back unchanged as data, so the client can match
                    // results to its inputs.
                    results.Add("data", item);
                    appendSuccess(results);
                }
            }
        }
        /// <summary>
        /// Runs the same checks and per-item import loop as postHandler, with the same 100-item and
        /// empty-array limits and the same response shape.
        /// </summary>
        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.MeetingTypes, companyKey, userKey);
            ASObject results = new ASObject();
            ASObject dresults = new ASObject();
            ASObject dfields = new ASObject();
            // Over 100 items gets -500 with status 429 and nothing is processed.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                results.Clear();
                results.Add("error", responseErrors(Convert.ToInt32("-500"), "calendarType"));
                appendError(results);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                results.Clear();
                results.Add("error", responseErrors(Convert.ToInt32("-501"), "calendarType"));
                appendError(results);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                results = new ASObject();
                dresults = new ASObject();
                dfields = new ASObject();
                addCalendarTypeFields(dfields, item);
                // Each item goes through the importer separately, so a failed item is reported as
                // an error and the loop moves on to the next one.
                dresults = edi.ProcessData(dfields, false);
                if (dresults.ContainsKey("errors"))
                {
                    ASObject errors = new ASObject();
                    if (u.OverrideBlank(item["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(item["gridKey"]);
                    }
                    errors.Add("error", responseErrors(dresults, "calendarType", StatusCodes.BAD_REQUEST));
                    appendError(errors);
                }
                else
                {
                    if (dresults.ContainsKey("CalendarTypeKey"))
                    {
                        results.Add("calendarTypeKey", Encrypt(Convert.ToString(dresults["CalendarTypeKey"])));
            }
                    results.Add("data", item);
                    appendSuccess(results);
                }
            }
        }
        /// <summary>
        /// Builds the importer field set for one item: it sets the isImport flag and pairs the
        /// TypeName, TypeColor and DisplayOrder importer names with the typeName, typeColor and
        /// displayOrder request names through addField. src must be an ASObject, or the cast
        /// throws.
        /// </summary>
        private void addCalendarTypeFields(ASObject dest, Object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "TypeName", "typeName");
            addField(dest, (ASObject)src, "TypeColor", "typeColor");
            addField(dest, (ASObject)src, "DisplayOrder", "displayOrder");


        }
    }
}
