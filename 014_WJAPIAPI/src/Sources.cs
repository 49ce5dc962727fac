/*
 * Handles the sources resource of the API by overriding the get, delete, post and put handlers of
 * APIBase. Source keys are sent to clients encrypted and are decrypted here before they reach the
 * Source business object. Reads and deletes go through Source, while post and put send each array
 * item through an EDI import of type Sources. Results are gathered in state inherited from APIBase
 * (data, errors, appendSuccess, appendError), which the base class turns into the response.
 */
using com.TheSilentGroup.Fluorine;
using System;
using System.Collections;
using System.Data;
using System.Linq;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.CM;

namespace WJAPI.API
{
    public class Sources : APIBase
    {
        /// <summary>
        /// Keeps the request path on the inherited path field for APIBase to use.
        /// </summary>
        public Sources(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // A delete goes ahead only when the AllowAPIDeletes app setting converts to true;
            // otherwise responseInvalid is sent and the method returns before any Source or
            // request object is built.
            bool allowDel = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            if (!allowDel)
            {
                responseInvalid();
                return;
            }

            Source oBsrc = new Source();
            RemoteObjectRequest ro = new RemoteObjectRequest(companyKey, userKey);
            ASObject response = new ASObject();

            try
            {
                // There are three failure cases: no query keys, no sourceKey, or an empty
                // sourceKey. Each adds the same -504 code and appends no success.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["sourceKey"] != null)
                    {
                        if (request.QueryString["sourceKey"].Length > 0)
                        {
                            DataManager dm = new DataManager();
                            ArrayList deleted = new ArrayList();
                            ASObject q = new ASObject();

                            // Deleting reuses the batch update path: the decrypted key becomes the
                            // only row in DataManager.deletedItems, and that row is passed to
                            // updateSources as "lines".
                            q["SourceKey"] = Decrypt(request.QueryString["sourceKey"]);
                            deleted.Add(q);

                            dm.deletedItems = deleted.ToArray();

                            ro.clearParams();
                            ro.addParam("lines", dm.toASObject());

                            oBsrc.updateSources(ro);

                            response.Add("message", "Source Deleted.");

                            appendSuccess(response);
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
                // Any exception, whether from decryption or from updateSources, becomes a 500
                // error entry sent with the NOT_FOUND status.
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.NOT_FOUND);
            }
        }

        /// <summary>
        /// Loads one source when a sourceKey is given and every source otherwise, then writes the
        /// rows to data under "source".
        /// </summary>
        public override void getHandler()
        {
            RemoteObjectRequest ro = new RemoteObjectRequest(companyKey, userKey);
            Int64 sourceKey = 0;

            Source oBsrc = new Source();
            DataTable table = new DataTable();

            try
            {
                //If there is a sourceKey parameter
                if (request.QueryString["sourceKey"] != null)
                {

                    // If the query string has no sourceKey, such as only isZap, all sources load
                    // in the else branch below.
                    if (request.QueryString["sourceKey"] != null)
                    {
                        if (request.QueryString["sourceKey"].Length > 0)
                        {
                            // The decrypted key must be numeric; if it is not, Convert.ToInt64
                            // throws and the catch block reports it.
                            sourceKey = Convert.ToInt64(Decrypt(request.QueryString["sourceKey"]));

                            //Load the source
                            ro.clearParams();
                            ro.addParam("sourceKey", sourceKey);
                            ASObject oResultB = oBsrc.getData(ro);
                            // A single-source lookup returns its rows under data.table, while the
                            // full load returns them under data.list.
                            table = (DataTable)(((ASObject)oResultB["data"])["table"]);
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    ro.clearParams();
                    ASObject oResultB = oBsrc.loadSources(ro);
                    table = (DataTable)(((ASObject)oResultB["data"])["list"]);
                }

                //it's a zap call
                if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
                {
                    ArrayList output = new ArrayList();
                    output.Add(getArrayListFromDataTable(table));

                    data.Add("source", output);
                }
                else
                {
                    data.Add("source", getArrayListFromDataTable(table));
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.NOT_FOUND);
            }
        }

        /// <summary>
        /// Expects parms["array"] to hold 1 to 100 items, and checks these limits before doing any
        /// work.
        /// </summary>
        public override void postHandler()
        {
            EDI oEDI = new EDI(EDI.ImportType.Sources, companyKey, userKey);
            ASObject error = new ASObject();
            ASObject output = new ASObject();
            ASObject source = new ASObject();

            //Bulk processing
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                error.Clear();
                error.Add("error", responseErrors(Convert.ToInt32("-500"), "sources"));
                appendError(error);
                APIBase.setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);

                return;
            }

            // An empty array is rejected with -501 and BAD_REQUEST.
            if (((dynamic)parms["array"]).Length == 0)
            {
                error.Clear();
                error.Add("error", responseErrors(Convert.ToInt32("-501"), "sources"));
                appendError(error);
                APIBase.setupResponse(context, StatusCodes.BAD_REQUEST);

                return;
            }

            // Each item is mapped and imported on its own, so a failure does not stop later items,
            // and the response can hold both successes and errors.
            foreach (ASObject args in (IEnumerable)parms["array"])
            {
                output = new ASObject();
                error = new ASObject();
                source = new ASObject();

                addSourceFields(source, args);

                output = oEDI.ProcessData(source, false);

                if (output.ContainsKey("errors"))
                {
                    ASObject resp = new ASObject();
                    // gridKey is an inherited field that is assigned only when the item supplies
                    // one, so a failing item without gridKey keeps the value from an earlier item.
                    if (u.OverrideBlank(args["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(args["gridKey"]);
                    }

                    // The EDI output that contains "errors" is passed to responseErrors with
                    // BAD_REQUEST.
                    resp.Add("error", responseErrors(output, "sources", StatusCodes.BAD_REQUEST));

                    appendError(resp);
                }
                else
                {
                    if (output.ContainsKey("SourceKey"))
                    {
                        // On success the new SourceKey is sent back encrypted, in the same form
                        // that getHandler and deleteHandler expect as input; the object named
                        // error holds this success payload.
                        error.Add("sourceKey", Encrypt(Convert.ToString(output["SourceKey"])));
                    }

                    // The item's original input is echoed back under "data" so the caller can
                    // match each result to its request item.
                    error.Add("data", args);
                    appendSuccess(error);
                }
            }
        }

        /// <summary>
        /// Uses the same size limits, per-item EDI import, gridKey handling and response shape as
        /// postHandler.
        /// </summary>
        public override void putHandler()
        {
            EDI oEDI = new EDI(EDI.ImportType.Sources, companyKey, userKey);
            ASObject error = new ASObject();
            ASObject output = new ASObject();
            ASObject source = new ASObject();

            //Bulk processing
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                error.Clear();
                error.Add("error", responseErrors(Convert.ToInt32("-500"), "sources"));
                appendError(error);
                APIBase.setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);

                return;
            }

            if (((dynamic)parms["array"]).Length == 0)
            {
                error.Clear();
                error.Add("error", responseErrors(Convert.ToInt32("-501"), "sources"));
                appendError(error);
                APIBase.setupResponse(context, StatusCodes.BAD_REQUEST);

                return;
            }

            foreach (ASObject args in (IEnumerable)parms["array"])
            {
                output = new ASObject();
                error = new ASObject();
                source = new ASObject();

                addSourceFields(source, args);

                output = oEDI.ProcessData(source, false);

                if (output.ContainsKey("errors"))
                {
                    ASObject resp = new ASObject();
                    if (u.OverrideBlank(args["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(args["gridKey"]);
                    }

                    resp.Add("error", responseErrors(output, "sources", StatusCodes.BAD_REQUEST));

                    appendError(resp);
                }
                else
                {
                    if (output.ContainsKey("SourceKey"))
                    {
                        error.Add("sourceKey", Encrypt(Convert.ToString(output["SourceKey"])));
                    }

                    error.Add("data", args);
                    appendSuccess(error);
                }
            }
        }

        /// <summary>
        /// Builds the EDI input for one item: it copies the inherited isImport flag, then passes
        /// the SourceName/sourceName and Active/active name pairs to addField.
        /// </summary>
        private void addSourceFields(ASObject dest, dynamic src)
        {
            dest["isImport"] = isImport;

            // src is cast to ASObject here, so any item that is not an ASObject throws.
            addField(dest, (ASObject)src, "SourceName", "sourceName");
            addField(dest, (ASObject)src, "Active", "active");
        }
    }
}
