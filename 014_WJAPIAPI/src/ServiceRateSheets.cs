/*
 * Exposes service rate sheets over the four HTTP verbs. GET decrypts a key from the query string,
 * loads header and line tables through ServiceRateSheet, and reshapes them into a camelCase
 * object. POST and PUT accept up to 100 items from parms["array"], map each one through
 * addRateSheetFields into an EDI import payload, and run EDI.ProcessData with false for POST and
 * true for PUT. DELETE is gated by an app setting and sends a deleted-items list to
 * updateServiceRateSheetDetails. The handlers share state inherited from APIBase (request, parms,
 * errors, data, gridKey, companyKey, userKey), and rate sheet keys appear encrypted in responses.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules;
using MELVOTRO.Modules.Admin.Billing;
using System.Collections.Generic;
using System.Linq;


namespace WJAPI.API
{
    public class ServiceRateSheets : APIBase
    {
        public ServiceRateSheets(string path) { this.path = path; }

        public override void deleteHandler()
        {
            // Deletes stay off unless the AllowAPIDeletes setting converts to true; false is
            // passed to u.convertBoolean alongside the raw setting.
            var AllowDelete = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            if (!AllowDelete)
            {
                // Returning here means no request object is built and nothing is deleted.
                this.responseInvalid();
                return;
            }

            ServiceRateSheet oRateSheet = new ServiceRateSheet();
            RemoteObjectRequest req = new RemoteObjectRequest(companyKey, userKey);
            ASObject resp = new ASObject();

            try
            {
                // Three nested checks (query has keys, serviceRateSheetKey present,
                // serviceRateSheetKey non-empty) each add the same -504 code straight to errors
                // rather than going through appendError.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["serviceRateSheetKey"] != null)
                    {
                        if (request.QueryString["serviceRateSheetKey"].Length > 0)
                        {
                            DataManager oData = new DataManager();
                            ArrayList arrRM = new ArrayList();
                            ASObject aRM;

                            aRM = new ASObject();
                            // The decrypted key is stored under ActivityTypeKey on a single row.
                            // That row becomes the DataManager's deletedItems, which are sent as
                            // the "lines" parameter.
                            aRM["ActivityTypeKey"] = Decrypt(request.QueryString["serviceRateSheetKey"]);
                            arrRM.Add(aRM);

                            oData.deletedItems = arrRM.ToArray();

                            req.clearParams();
                            req.addParam("lines", oData.toASObject());

                            // The call's result is not inspected, so the success message follows
                            // whenever no exception is thrown.
                            oRateSheet.updateServiceRateSheetDetails(req);

                            resp["message"] = "Service Rate Sheet Deleted.";
                            this.appendSuccess(resp);
                        }
                        else
                        {
                            this.errors.Add("-504");
                        }
                    }
                    else
                    {
                        this.errors.Add("-504");
                    }

                }
                else
                {
                    this.errors.Add("-504");
                }

            }
            catch (Exception ex)
            {
                // Any exception, including a failed Decrypt, is reported as "Unknown error: " plus
                // its message.
                this.appendError("Unknown error: " + ex.Message);
            }
            finally
            {
            }
        }

        public override void getHandler()
        {
            Int64 serviceRateSheetKey = 0;
            ServiceRateSheet oRateSheet = new ServiceRateSheet();
            RemoteObjectRequest req = new RemoteObjectRequest(companyKey, userKey);
            ASObject resp = new ASObject();

            try
            {

                if (request.QueryString.HasKeys())
                {

                    // OverrideBlank turns a missing key into a blank value. If the key is absent
                    // or empty, the handler adds nothing to data or errors.
                    if (u.OverrideBlank(request.QueryString["serviceRateSheetKey"]).Length > 0)
                    {
                        // If the decrypted text is not numeric, Convert.ToInt64 throws and the
                        // catch below reports it.
                        serviceRateSheetKey = Convert.ToInt64(Decrypt(request.QueryString["serviceRateSheetKey"]));
                        req.clearParams();
                        req.addParam("TimeRateSheetKey", serviceRateSheetKey);

                        resp = oRateSheet.loadServiceRateSheetDetails(req);


                        // accessDenied is read only after the load, so any loaded content is
                        // discarded and replaced by the -905 error.
                        if (oRateSheet.accessDenied)
                        {
                            resp.Clear();
                            resp.Add("error", responseErrors(Convert.ToInt32("-905"), "serviceRateSheet"));
                            this.appendError(resp);
                            return;
                        }
                        else
                        {
                            // resp["data"] is expected to hold the "header" and "lines" DataTables
                            // that generateServiceRateSheetResponse reads.
                            this.data.Add("serviceRateSheet", generateServiceRateSheetResponse((ASObject)resp["data"]));
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                this.appendError("Unknown error: " + ex.Message);
            }
        }


        public override void postHandler()
        {
            // One importer, built with import type 58, is reused for every item in the batch.
            EDI edi = new EDI((EDI.ImportType)58, companyKey, userKey);
            ASObject edi_oData = new ASObject();
            ASObject resp = new ASObject();
            ASObject retData = new ASObject();

            Int64 newKey = 0;

            // Batch size is checked before any work: 101 items are all rejected with -900 and
            // TOO_MANY_REQUESTS, while 100 are processed; an empty array gets -901 and
            // BAD_REQUEST.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                resp.Clear();
                resp.Add("error", responseErrors(Convert.ToInt32("-900"), "adminServiceRateSheet"));
                this.appendError(resp);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                resp.Clear();
                resp.Add("error", responseErrors(Convert.ToInt32("-901"), "adminServiceRateSheet"));
                this.appendError(resp);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            // Each item is processed and reported on its own, so one batch can return a mix of
            // success and error entries.
            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                // The shared objects are cleared so no field from the previous item carries over
                // into this one.
                resp.Clear();
                retData.Clear();
                edi_oData.Clear();
                newKey = 0;

                addRateSheetFields(edi_oData, (ASObject)item);

                edi.parentChildMode = true;
                // The false flag is the only thing that separates this handler from putHandler,
                // which passes true.
                retData = edi.ProcessData(edi_oData, false);

                // If no key is returned it defaults to 0 and is left out of the response. A
                // positive key is encrypted before it is sent back.
                newKey = u.OverrideBlank(retData["serviceRateSheetKey"], 0, "");

                if (newKey > 0)
                {
                    resp.Add("serviceRateSheetKey", Encrypt(Convert.ToString(newKey)));
                }

                // An item can carry both an encrypted key and an error. On success, the caller's
                // original item is echoed back as data.
                if (retData.ContainsKey("errors"))
                {
                    resp.Add("error", responseErrors(retData, "adminServiceRateSheet", APIBase.StatusCodes.BAD_REQUEST));
                }
                else
                {
                    resp.Add("data", item);
                }

                if (retData.ContainsKey("errors"))
                {
                    // gridKey is a single inherited field that is set only for failed items, so
                    // the last failing item in a batch is the one that remains.
                    if (u.OverrideBlank(((ASObject)item)["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(((ASObject)item)["gridKey"]);
                    }
                    this.appendError(resp);
                }
                else
                {
                    this.appendSuccess(resp);
                }
            }
        }

        public override void putHandler()
        {
            // Matches postHandler step for step except for the true flag passed to ProcessData
            // below.
            EDI edi = new EDI((EDI.ImportType)58, companyKey, userKey);
            ASObject edi_oData = new ASObject();
            ASObject resp = new ASObject();
            ASObject retData = new ASObject();

            Int64 key = 0;

            // Uses the same limits as POST: more than 100 items gives -900 and TOO_MANY_REQUESTS,
            // and zero items gives -901 and BAD_REQUEST.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                resp.Clear();
                resp.Add("error", responseErrors(Convert.ToInt32("-900"), "adminServiceRateSheet"));
                this.appendError(resp);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                resp.Clear();
                resp.Add("error", responseErrors(Convert.ToInt32("-901"), "adminServiceRateSheet"));
                this.appendError(resp);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                resp.Clear();
                retData.Clear();
                edi_oData.Clear();
                key = 0;


                addRateSheetFields(edi_oData, item);

                edi.parentChildMode = true;
                // true is the flag that separates this handler from the POST path.
                retData = edi.ProcessData(edi_oData, true);

                key = u.OverrideBlank(retData["serviceRateSheetKey"], 0, "");

                if (key > 0)
                {
                    resp.Add("serviceRateSheetKey", Encrypt(Convert.ToString(key)));
                }

                if (retData.ContainsKey("errors"))
                {
                    resp.Add("error", responseErrors(retData, "adminServiceRateSheet", APIBase.StatusCodes.BAD_REQUEST));
                }
                else
                {
                    resp.Add("data", item);
                }

                // As in POST, the item's gridKey is recorded before the error entry is appended.
                if (retData.ContainsKey("errors"))
                {
                    if (u.OverrideBlank(((ASObject)item)["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(((ASObject)item)["gridKey"]);
                    }
                    this.appendError(resp);
                }
                else
                {
                    this.appendSuccess(resp);
                }
            }

        }


        /// <summary>
        /// Reads the header DataTable row by row, renames its columns to camelCase, and attaches
        /// the lines DataTable as an array list. With no header rows it returns an empty object
        /// without lines.
        /// </summary>
        private ASObject generateServiceRateSheetResponse(ASObject data)
        {
            ASObject ret = new ASObject();
            ArrayList lines = new ArrayList();
            ASObject row = new ASObject();

            DataTable dtHeader = (DataTable)data["header"];

            foreach (DataRow dr in dtHeader.Rows)
            {
                // TimeRateSheetKey leaves the API encrypted, matching the Decrypt applied to
                // incoming keys.
                ret.Add("serviceRateSheetKey", Encrypt(Convert.ToString(dr["TimeRateSheetKey"])));
                ret.Add("rateSheetName", u.OverrideBlank(dr["RateSheetName"]));
                ret.Add("active", u.OverrideBlank(dr["Active"]));
                ret.Add("lastModified", u.OverrideBlank(dr["LastModified"]));

                DataTable dtLines = (DataTable)data["lines"];

                // The lines are attached inside the loop, so they appear only when at least one
                // header row exists.
                ret.Add("lines", getArrayListFromDataTable(dtLines));
            }

            return ret;
        }

        /// <summary>
        /// Copies camelCase request fields into the PascalCase columns the EDI import expects, and
        /// turns the optional "details" list into child rows.
        /// </summary>
        private void addRateSheetFields(ASObject dest, ASObject src)
        {
            // isImport is taken from inherited state, not from the request item.
            dest["isImport"] = isImport;

            ArrayList arrLines = new ArrayList();
            ASObject oChild = new ASObject();

            this.addField(dest, src, "RateSheetName", "rateSheetName", false);
            this.addField(dest, src, "Active", "active", false);

            // Without a "details" key, no details entry is added to the payload.
            if (src.ContainsKey("details"))
            {
                Int32 i = 0;
                foreach (ASObject item in (IEnumerable)src["details"])
                {
                    // The parent's importMap is written onto each detail item itself, which
                    // changes the caller's data before the child fields are mapped.
                    if (src.ContainsKey("importMap"))
                    {
                        item["importMap"] = src["importMap"];
                    }

                    oChild = new ASObject();
                    // i is decremented before use, so the first detail passes -1, the second -2,
                    // and so on, as the extra argument for TimeRateSheetDetailKey.
                    i--;
                    this.addField(oChild, item, "TimeRateSheetDetailKey", "timeRateSheetDetailKey", false, i);
                    this.addField(oChild, item, "ChildGridKey", "childGridKey", false);
                    // The request's serviceCode field feeds the ServiceKey column.
                    this.addField(oChild, item, "ServiceKey", "serviceCode", false);
                    this.addField(oChild, item, "Rate1", "rate1", false);
                    this.addField(oChild, item, "Rate2", "rate2", false);
                    this.addField(oChild, item, "Rate3", "rate3", false);
                    this.addField(oChild, item, "Rate4", "rate4", false);
                    this.addField(oChild, item, "Rate5", "rate5", false);
                    this.addField(oChild, item, "Description", "description", false);
                    this.addField(oChild, item, "InvoiceLabel", "invoiceLabel", false);
                    this.addField(oChild, item, "HourlyCost", "hourlyCost", false);

                    arrLines.Add(oChild);
                }

                // The child rows go into the payload as an array under "details".
                dest.Add("details", arrLines.ToArray());
            }
        }
    }
}
