/*
 * Serves HTTP-style GET, POST, PUT and DELETE requests for activity types, using members not
 * declared here such as request, parms, errors, data, companyKey and userKey. GET returns one
 * activity type, looked up by a decrypted key from the query string, or else the whole list.
 * DELETE runs only when an app setting allows it, and passes a single deleted row to
 * updateActivityTypes. POST and PUT take the same steps: they check that the posted array has 1 to
 * 100 elements, map each element to import fields, run it through an EDI import, and report an
 * error or a success, with an encrypted key, for each element.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.OleDb;
using System.Collections.Generic;
using System.Linq;

using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.CM;

namespace WJAPI.API
{
    public class ActivityTypes : APIBase
    {
        /// <summary>
        /// The path is kept for getHandler, which splits it on '/'.
        /// </summary>
        public ActivityTypes(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // A missing or blank setting falls back to false, so deletes are refused unless the
            // setting is explicitly turned on.
            bool AllowAPIDeletes = Convert.ToBoolean(u.convertBoolean((object)u.GetAppSetting("AllowAPIDeletes"), false));
            ActivityType oActivityTypes = new ActivityType();
            RemoteObjectRequest oRequest = new RemoteObjectRequest(companyKey, userKey);
            ASObject oPostResult = new ASObject();
            ASObject oParams = new ASObject();
            
            // Returns before the query string is read, so no delete is attempted when API deletes
            // are disabled.
            if (AllowAPIDeletes == false) {
                responseInvalid();
                return;
            }

            try
            {
                // Three cases add the same code -504 and delete nothing: no query keys at all, no
                // activityTypeKey, or an empty activityTypeKey.
                if (request.QueryString.HasKeys() == true)
                {
                    if (request.QueryString["activityTypeKey"] != null)
                    {
                        if (request.QueryString["activityTypeKey"].Length > 0)
                        {
                            DataManager datamanager = new DataManager();
                            ArrayList deleteLines = new ArrayList();
                            ASObject oDeletedKeys = new ASObject();
                            // Clients only ever see encrypted keys, so the key is decrypted back
                            // to its stored form before it is used as ActivityTypeKey.
                            oDeletedKeys["ActivityTypeKey"] = Decrypt(request.QueryString["activityTypeKey"]);

                            deleteLines.Add(oDeletedKeys);
                            // The delete is sent as a DataManager whose deletedItems holds one
                            // row, so updateActivityTypes gets it through the same "lines"
                            // parameter it uses for other changes.
                            datamanager.deletedItems = deleteLines.ToArray();

                            oRequest.clearParams();
                            oRequest.addParam("lines", datamanager.toASObject());

                            oActivityTypes.updateActivityTypes(oRequest);

                            // This success is only added if updateActivityTypes returns without
                            // throwing. A thrown exception goes to the catch block, where its
                            // message is prefixed with "Unknown error: ".
                            oPostResult.Add("message", "Activity Type Deleted.");
                            appendSuccess(oPostResult);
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
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message);
            }
            finally
            {
            }
        }

        public override void getHandler()
        {
            RemoteObjectRequest oRequest = new RemoteObjectRequest(companyKey, userKey);
            // A null or blank path is passed through OverrideBlank before it is split.
            Array urlArgs = u.OverrideBlank(path).Split('/');

            long activityTypeKey = 0;
            ActivityType oActivityType = new ActivityType();
            DataTable dt = new DataTable();
     
            try
            {
                // Without an activityTypeKey, the full list is loaded.
                if (request.QueryString.HasKeys() && request.QueryString["activityTypeKey"] != null)
                {
                    if (request.QueryString["activityTypeKey"] != null)
                    {
                        if (request.QueryString["activityTypeKey"].Length > 0)
                        {
                            // If the decrypted text is not numeric, Convert.ToInt64 throws, and
                            // the catch block reports "Unknown error".
                            activityTypeKey = Convert.ToInt64(Decrypt(request.QueryString["activityTypeKey"]));

                            oRequest.clearParams();
                            oRequest.addParam("activityTypeKey", activityTypeKey);
                            
                            ASObject oResult = oActivityType.getData(oRequest);
                            // A single lookup returns its rows under data.table, while the full
                            // list comes back under data.list.
                            ASObject oData = (ASObject)oResult["data"];

                            dt = (DataTable)oData["table"];
                        }
                        else
                        {
                            // dt stays the empty table created above, and the isZap step below
                            // still runs.
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    oRequest.clearParams();

                    ASObject oResult = oActivityType.loadActivityTypes(oRequest);
                    ASObject oData = (ASObject)oResult["data"];

                    dt = (DataTable)oData["list"];
                }

                // When isZap is 1, the rows are wrapped in one more list, for example
                // [[row1,row2]] instead of [row1,row2]. A missing isZap counts as 0.
                if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
                {
                    ArrayList tables = new ArrayList();
                    tables.Add(getArrayListFromDataTable(dt));
                    data.Add("activityType", tables);
                }
                else
                {
                    data.Add("activityType", getArrayListFromDataTable(dt));
                }

            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message);
            }
            finally
            {
            }

        }

        public override void postHandler()
        {
            // One EDI import object is created per request and reused for every element of the
            // array.
            EDI edi = new EDI(EDI.ImportType.ActivityTypes, companyKey, userKey);

            ASObject oPostResult = new ASObject();
            ASObject oResult = new ASObject();
            ASObject oASObject = new ASObject();

            // An array of 101 elements gets -500 and one of zero elements gets -501, both with
            // status BAD_REQUEST, and then no element is processed. An array of 100 elements
            // passes.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                oPostResult.Clear();
                oPostResult.Add("error", responseErrors(Convert.ToInt32("-500"), "activityTypes"));
                appendError(oPostResult);
                setupResponse(context, StatusCodes.BAD_REQUEST);
            } 
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                oPostResult.Clear();
                oPostResult.Add("error", responseErrors(Convert.ToInt32("-501"), "activityTypes"));
                appendError(oPostResult);
                setupResponse(context, StatusCodes.BAD_REQUEST);
            }
            else
            {
                // Each element is handled on its own, so a failed element does not stop the rest,
                // and one response can hold both errors and successes.
                foreach (ASObject obj in ((IEnumerable)parms["array"]))
                {
                    // Fresh objects are created for each element, so fields from the previous
                    // element cannot leak into this one.
                    oPostResult = new ASObject();
                    oResult = new ASObject();
                    oASObject = new ASObject();

                    addActivityTypeFields(oASObject, obj);
                    oResult = edi.ProcessData(oASObject, false);

                    if (oResult.ContainsKey("errors") == true)
                    {
                        ASObject oError = new ASObject();

                        // gridKey is only assigned when the element carries a non-blank one.
                        // Otherwise the field keeps whatever value it had before responseErrors is
                        // called, which may be from an earlier element.
                        if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(obj["gridKey"]);
                        }

                        oError.Add("error", responseErrors(oResult, "activityTypes", StatusCodes.BAD_REQUEST));
                        appendError(oError);
                    }
                    else
                    {
                        if (oResult.ContainsKey("ActivityTypeKey") == true)
                        {
                            // The new key is encrypted before it is returned, matching the Decrypt
                            // that GET and DELETE apply to incoming keys.
                            oPostResult.Add("activityTypeKey", Encrypt(Convert.ToString(oResult["ActivityTypeKey"])));
                        }

                        // The success entry echoes the element exactly as it was posted, not as it
                        // was stored.
                        oPostResult.Add("data", obj);
                        appendSuccess(oPostResult);
                    }
                }
            }

        }

        /// <summary>
        /// Runs the same size checks and per-element EDI processing as postHandler. Nothing in this
        /// method tells an update apart from an insert.
        /// </summary>
        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.ActivityTypes, companyKey, userKey);

            ASObject oPostResult = new ASObject();
            ASObject oResult = new ASObject();
            ASObject oASObject = new ASObject();

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                oPostResult.Clear();
                oPostResult.Add("error", responseErrors(Convert.ToInt32("-500"), "activityTypes"));
                appendError(oPostResult);
                setupResponse(context, StatusCodes.BAD_REQUEST);
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                oPostResult.Clear();
                oPostResult.Add("error", responseErrors(Convert.ToInt32("-501"), "activityTypes"));
                appendError(oPostResult);
                setupResponse(context, StatusCodes.BAD_REQUEST);
            }
            else
            {
                foreach (ASObject obj in ((IEnumerable)parms["array"]))
                {
                    oPostResult = new ASObject();
                    oResult = new ASObject();
                    oASObject = new ASObject();

                    addActivityTypeFields(oASObject, obj);
                    oResult = edi.ProcessData(oASObject, false);

                    if (oResult.ContainsKey("errors") == true)
                    {
                        ASObject oError = new ASObject();

                        if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(obj["gridKey"]);
                        }

                        oError.Add("error", responseErrors(oResult, "activityTypes", StatusCodes.BAD_REQUEST));
                        appendError(oError);
                    }
                    else
                    {
                        if (oResult.ContainsKey("ActivityTypeKey") == true)
                        {
                            oPostResult.Add("activityTypeKey", Encrypt(Convert.ToString(oResult["ActivityTypeKey"])));
                        }

                        oPostResult.Add("data", obj);
                        appendSuccess(oPostResult);
                    }
                }
            }                
        }


        /// <summary>
        /// Builds the import record: it copies the isImport flag and pairs each capitalized import
        /// key with its lower-camel request name for TypeName, TypeColor, Active and AutoRollDate.
        /// src must be an ASObject, or the casts throw.
        /// </summary>
        private void addActivityTypeFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;

            addField(dest, (ASObject)src, "TypeName", "typeName");
            addField(dest, (ASObject)src, "TypeColor", "typeColor");
            addField(dest, (ASObject)src, "Active", "active");
            addField(dest, (ASObject)src, "AutoRollDate", "autoRollDate");
        }
    }
}
