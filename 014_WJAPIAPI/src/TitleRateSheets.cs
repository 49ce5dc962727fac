/*
 * Exposes title rate sheets through a REST-style API, with one handler per HTTP verb, built on
 * APIBase's shared request, response and key-encryption helpers. GET and DELETE take an encrypted
 * titleRateSheetKey from the query string, decrypt it and pass it to TitleRateSheet to load or
 * delete the sheet. POST and PUT take a batch of rate sheets in parms["array"]. Each item is
 * mapped by addEntityFields into the field layout the EDI rate-sheet import expects, then
 * processed one at a time. Results for each item are appended as a separate success or error, so
 * one batch can report both.
 */
using com.TheSilentGroup.Fluorine;
using System;
using System.Collections;
using System.Data;
using System.IO.Compression;
using System.Linq;
using System.Web;
using GALTEVIO;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.Billing;

namespace WJAPI.API
{
    public class TitleRateSheets : APIBase
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="path"></param>
        public TitleRateSheets(string path) : base()
        {
            // Keeps the request path on the instance for the base class's routing and response
            // code.
            this.path = path;
        }

        /// <summary>
        /// Delete Rate Sheet
        /// </summary>
        public override void deleteHandler()
        {
            // Deletes are off unless the AllowAPIDeletes app setting turns them on, with false
            // passed as the fallback when the setting is missing or unreadable.
            bool allowDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!allowDeletes) responseInvalid();

            else
            {
                TitleRateSheet ts = new TitleRateSheet();
                RemoteObjectRequest mObj = new RemoteObjectRequest(companyKey, userKey);
                ASObject results = new ASObject();

                try
                {

                    if (request.QueryString.HasKeys())
                    {
                        // A missing or empty key adds error code -504 and skips the delete. The
                        // same code is used when the query string has no keys at all.
                        if (request.QueryString["titleRateSheetKey"] != null && request.QueryString["titleRateSheetKey"].Length > 0)
                        {
                            mObj.clearParams();
                            // The client only ever sees the encrypted form of the key, which
                            // Encrypt produces on output, so it is decrypted before it is handed
                            // to the delete.
                            mObj.addParam("TitleRateSheetKey", Decrypt(request.QueryString["titleRateSheetKey"]));
                            ts.deleteTitleRateSheetDetails(mObj);
                            results.Add("message", "Source Deleted.");
                            appendSuccess(results);
                        }
                        else errors.Add("-504");
                    }
                    else errors.Add("-504");
                }
                catch (Exception e)
                {
                    // Any exception, including one from decryption or the delete, is reported as a
                    // single error carrying the exception message rather than being rethrown.
                    appendError("Unknown error: " + e.Message);
                }
                finally
                {

                }
            }

        }

        /// <summary>
        /// Process get request
        /// </summary>
        public override void getHandler()
        {

            long titleRateSheetKey = 0;

            TitleRateSheet ts = new TitleRateSheet();
            RemoteObjectRequest mObj = new RemoteObjectRequest(companyKey, userKey);
            ASObject results = new ASObject();

            try
            {
                if (request.QueryString.HasKeys())
                {
                    // When the key is blank or absent nothing is added to data, so the response
                    // has no titleRateSheet entry and no error.
                    if (u.OverrideBlank(request.QueryString["titleRateSheetKey"]).Length > 0)
                    {
                        // A decrypted value that is not numeric makes Convert.ToInt64 throw. The
                        // catch below then reports it as an unknown error.
                        titleRateSheetKey = Convert.ToInt64(Decrypt(request.QueryString["titleRateSheetKey"]));
                        mObj.clearParams();
                        mObj.addParam("TitleRateSheetKey", titleRateSheetKey);
                        results = ts.loadTitleRateSheetDetails(mObj);

                        // The access check runs after the load. On denial the loaded data is
                        // discarded and replaced with error -905, so no sheet content reaches the
                        // response.
                        if (ts.accessDenied)
                        {
                            results.Clear();
                            results.Add("error", responseErrors(Convert.ToInt32("-905"), "titleRateSheet"));
                            appendError(results);
                            return;
                        }
                        else
                        {
                            data.Add("titleRateSheet", generateTitleRateSheetResponse((ASObject)results["data"]));
                        }
                    }
                }
            }
            catch (Exception e)
            {
                appendError("Unknown error: " + e.Message);
            }

        }

        /// <summary>
        /// Flattens the loaded "header" and "lines" tables into one response object. The key is
        /// encrypted again so it round-trips with the Decrypt calls on input.
        /// </summary>
        private object generateTitleRateSheetResponse(ASObject data)
        {
            ASObject entity = new ASObject();

            ArrayList detailitems = new ArrayList();
            ASObject entityDetail = new ASObject();
            System.Data.DataTable dataTable = (System.Data.DataTable)data["header"];

            // One header row is expected. With zero rows the returned object is empty and carries
            // no lines. The lines table is attached whole and is not filtered per header row.
            foreach (System.Data.DataRow dr in dataTable.Rows)
            {
                entity.Add("titleRateSheetKey", Encrypt(Convert.ToString(dr["TitleRateSheetKey"])));
                entity.Add("rateSheetName", u.OverrideBlank(dr["RateSheetName"]));
                entity.Add("active", u.OverrideBlank(dr["Active"]));
                entity.Add("lastModified", u.OverrideBlank(dr["LastModified"]));
                System.Data.DataTable dataTableDetails = (System.Data.DataTable)data["lines"];
                entity.Add("lines", getArrayListFromDataTable(dataTableDetails));

            }
            return entity;
        }


        /// <summary>
        /// Process post requests
        /// </summary>
        public override void postHandler()
        {
            EDI ediImport = new EDI(EDI.ImportType.RateSheets, companyKey, userKey);
            ASObject digest = new ASObject();
            ASObject results = new ASObject();
            ASObject obj = new ASObject();

            // parms["array"] is read through dynamic so that Length resolves at run time. More
            // than 100 items is rejected with -500 and HTTP 429, and none at all with -501 and
            // HTTP 400. In both cases no item is processed.
            if (((dynamic)parms["array"]).Length > 100)
            {
                digest.Clear();
                digest.Add("error", responseErrors(Convert.ToInt32("-500"), "titleratesheets"));
                appendError(digest);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
            }
            else if (((dynamic)parms["array"]).Length <= 0)
            {
                digest.Clear();
                digest.Add("error", responseErrors(Convert.ToInt32("-501"), "titleratesheets"));
                appendError(digest);
                setupResponse(context, StatusCodes.BAD_REQUEST);
            }
            else
            {
                foreach (ASObject entity in (IEnumerable)parms["array"])
                {
                    // Fresh objects for each item keep one entity's results or digest from leaking
                    // into the next.
                    digest = new ASObject();
                    results = new ASObject();
                    obj = new ASObject();
                    addEntityFields(obj, entity);
                    // Parent-child mode is set before every ProcessData call so that the header
                    // fields and the details array built by addEntityFields are handed to the
                    // import together.
                    ediImport.parentChildMode = true;
                    results = ediImport.ProcessData(obj, false);

                    if (results.ContainsKey("errors"))
                    {
                        ASObject errorDetail = new ASObject();
                        // The entity's gridKey is stored in the shared gridKey field before the
                        // error is built. An item without one leaves whatever value an earlier
                        // failing item set.
                        if (u.OverrideBlank(entity["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(entity["gridKey"]);
                        }
                        errorDetail.Add("error", responseErrors(results, "titleratesheets", StatusCodes.BAD_REQUEST));
                        appendError(errorDetail);
                    }
                    else
                    {
                        // The new or affected key is encrypted into the digest only when the
                        // import returns one. The original entity is echoed back either way.
                        if (Convert.ToBoolean(((ASObject)results["data"]).ContainsKey("TitleRateSheetKey")))
                        {
                            ASObject resultsData = new ASObject();

                            resultsData = (ASObject)results["data"];
                            digest.Add("titleRateSheetKey", Encrypt(Convert.ToString(resultsData["TitleRateSheetKey"])));
                        }
                        digest.Add("data", entity);
                        appendSuccess(digest);
                    }
                }
            }
        }
        /// <summary>
        /// Process put requests
        /// </summary>
        public override void putHandler()
        {

            // Follows exactly the same path as postHandler: the same limits and error codes, the
            // same mapping and import call, and the same result for each item.
            EDI ediImport = new EDI(EDI.ImportType.RateSheets, companyKey, userKey);
            ASObject digest = new ASObject();
            ASObject results = new ASObject();
            ASObject obj = new ASObject();

            if (((dynamic)parms["array"]).Length > 100)
            {
                digest.Clear();
                digest.Add("error", responseErrors(Convert.ToInt32("-500"), "titleratesheets"));
                appendError(digest);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
            }
            else if (((dynamic)parms["array"]).Length <= 0)
            {
                digest.Clear();
                digest.Add("error", responseErrors(Convert.ToInt32("-501"), "titleratesheets"));
                appendError(digest);
                setupResponse(context, StatusCodes.BAD_REQUEST);
            }
            else
            {
                foreach (ASObject entity in (IEnumerable)parms["array"])
                {
                    digest = new ASObject();
                    results = new ASObject();
                    obj = new ASObject();
                    addEntityFields(obj, entity);
                    ediImport.parentChildMode = true;
                    results = ediImport.ProcessData(obj, false);
                    // A failure here is recorded and the loop moves on, so the items that come
                    // later in the batch are still imported.
                    if (results.ContainsKey("errors"))
                    {
                        ASObject errorDetail = new ASObject();
                        if (u.OverrideBlank(entity["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(entity["gridKey"]);
                        }

                        errorDetail.Add("error", responseErrors(results, "titleratesheets", StatusCodes.BAD_REQUEST));
                        appendError(errorDetail);
                    }
                    else
                    {
                        if (Convert.ToBoolean(((ASObject)results["data"]).ContainsKey("TitleRateSheetKey")))
                        {
                            ASObject resultsData = new ASObject();

                            resultsData = (ASObject)results["data"];
                            digest.Add("titleRateSheetKey", Encrypt(Convert.ToString(resultsData["TitleRateSheetKey"])));
                        }
                        digest.Add("data", entity);
                        appendSuccess(digest);
                    }
                }
            }
        }

        /// <summary>
        /// Copies client camelCase fields into the PascalCase names the import uses. When the
        /// source has no "details" key, the destination gets none either.
        /// </summary>
        private void addEntityFields(ASObject dest, ASObject src)
        {

            // isImport is carried over from the base instance so that the import call sees the
            // current request's mode.
            dest["isImport"] = isImport;
            ArrayList destDetails = new ArrayList();
            ASObject destDetail = new ASObject();

            addField(dest, src, "RateSheetName", "rateSheetName");
            addField(dest, src, "Active", "active");
            if (Convert.ToBoolean(src.ContainsKey("details")))
            {
                int ctr = 0;
                foreach (ASObject srcDetail in (ArrayList)src["details"])
                {

                    // The header's importMap is copied onto each detail. This changes the caller's
                    // detail objects, so the entity echoed back on success also carries it.
                    if (Convert.ToBoolean(src.ContainsKey("importMap")))
                    {
                        srcDetail["importMap"] = src["importMap"];
                    }

                    destDetail = new ASObject();
                    // The counter runs -1, -2, -3 and so on for the first, second and third
                    // detail, so each detail gets a distinct negative value for its detail key
                    // field.
                    ctr = ctr - 1;
                    addField(destDetail, srcDetail, "TitleRateSheetDetailKey", "titleRateSheetDetailKey", false, ctr);
                    addField(destDetail, srcDetail, "ChildGridKey", "childGridKey");
                    // TitleKey is filled twice, first from titleID and then from titleKey with the
                    // extra true argument. Because of this order, the second call is the one that
                    // acts last on TitleKey.
                    addField(destDetail, srcDetail, "TitleKey", "titleID");
                    addField(destDetail, srcDetail, "TitleKey", "titleKey", true);
                    addField(destDetail, srcDetail, "HourlyRate", "hourlyRate");
                    destDetails.Add(destDetail);
                }
                // Details are passed on as an object array, not as the ArrayList they were
                // gathered in.
                dest.Add("details", destDetails.ToArray());
            }
        }
    }
}
