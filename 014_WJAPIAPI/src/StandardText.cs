/*
 * Exposes standard purchasing texts as an HTTP resource, mapping each verb handler onto the
 * Purchasing module's StandardText object or the EDI importer. Delete works only when the
 * AllowAPIDeletes setting is on and needs a standardTextKey in the query string. Get returns one
 * text by that key, or the whole list when the key is absent. Post and put take an array of 1 to
 * 100 objects; each one is mapped by addStandardTextFields, passed to EDI.ProcessData, and
 * reported as its own success or error. Keys received in the query string are decrypted before
 * use, and keys returned after an import are encrypted.
 */
namespace WJAPI.API
{
    using System;
    using System.Collections;
    using System.Data;
    using com.TheSilentGroup.Fluorine;
    using MELVOTRO.Modules.Admin.Purchasing;
    using MELVOTRO.Framework.CommonObjects;
    using GALTEVIO.Framework;

    public class StandardText : APIBase
    {
        /// <summary>
        /// Only the path is stored here; companyKey, userKey, request, parms and the result
        /// collections used by the handlers come from APIBase.
        /// </summary>
        public StandardText(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // A missing or unparsable setting falls back to false, so deletes are refused unless
            // AllowAPIDeletes is explicitly turned on.
            bool apiDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!apiDeletes)
            {
                // Returning here means no module object is built and nothing is deleted.
                responseInvalid();
                return;
            }

            MELVOTRO.Modules.Admin.Purchasing.StandardText standardText = new MELVOTRO.Modules.Admin.Purchasing.StandardText();
            RemoteObjectRequest roRequest = new RemoteObjectRequest(companyKey, userKey);
            ASObject pParms = new ASObject();

            try
            {
                if (request.QueryString.HasKeys())
                {
                    // delete a text
                    if (request.QueryString["standardTextKey"] != null)
                    {
                        if (request.QueryString["standardTextKey"].Length > 0)
                        {
                            roRequest.clearParams();
                            // The client sends the key in the encrypted form that post and put
                            // return, so it is decrypted before being handed to the module.
                            roRequest.addParam("StandardTextKey", Decrypt(request.QueryString["standardTextKey"]));
                            standardText.deleteText(roRequest);
                            pParms.Add("message", "Standard Text Deleted.");
                            // Success is appended only after deleteText returns; if it throws,
                            // control jumps to the catch and no success entry is written.
                            appendSuccess(pParms);
                        }
                        else
                        {
                            // An empty key, a missing key and an empty query string all add the
                            // same -504 code.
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
                    // no URL parameters
                    errors.Add("-504");
                }
            }
            catch (Exception e)
            {
                // Any exception, including one from Decrypt or deleteText, becomes a single error
                // entry carrying the exception message.
                appendError("Unknown error: " + e.Message);
            }
        }

        public override void getHandler()
        {
            RemoteObjectRequest roRequest = new RemoteObjectRequest(companyKey, userKey);
            DataTable pData = new DataTable();
            long pStandardTextKey = 0;
            MELVOTRO.Modules.Admin.Purchasing.StandardText standardText = new MELVOTRO.Modules.Admin.Purchasing.StandardText();

            try
            {
                // Without standardTextKey the full list is returned.
                if (request.QueryString.HasKeys() && request.QueryString["standardTextKey"] != null)
                {
                    // return a text
                    if (request.QueryString["standardTextKey"] != null)
                    {
                        if (request.QueryString["standardTextKey"].Length > 0)
                        {
                            // If the decrypted text is not a whole number, Convert.ToInt64 throws
                            // and the request ends in the catch below with an "Unknown error"
                            // entry.
                            pStandardTextKey = Convert.ToInt64(Decrypt(request.QueryString["standardTextKey"]));
                            roRequest.clearParams();
                            roRequest.addParam("standardTextKey", pStandardTextKey);
                            ASObject fetchData = standardText.getData(roRequest);
                            // A single text comes back under data.table, while the list below
                            // comes from data.list.
                            pData = (DataTable)((ASObject)fetchData["data"])["table"];
                        }
                        else
                        {
                            // Required URL Parameters are missing
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    // return a list of texts
                    roRequest.clearParams();
                    ASObject resultObj = standardText.loadText(roRequest);
                    // The list request sends no parameters, so no filter or paging is applied
                    // here.
                    pData = (DataTable)((ASObject)resultObj["data"])["list"];
                }

                // if zapier, wrap in array
                if (u.OverrideBlank(request.QueryString["isZap"], 0L, "") == 1)
                {
                    ArrayList tmp = new ArrayList();
                    tmp.Add(getArrayListFromDataTable(pData));
                    data.Add("standardText", tmp);
                }
                else
                {
                    data.Add("standardText", getArrayListFromDataTable(pData));
                }
            }
            catch (Exception e)
            {
                appendError("Unknown error: " + e.Message);
            }
        }

        public override void postHandler()
        {
            // One importer instance is shared by every item in the loop below.
            EDI edi = new EDI(EDI.ImportType.StandardText, companyKey, userKey);
            ASObject importResult = new ASObject();
            ASObject newDataResult = new ASObject();
            ASObject newData = new ASObject();

            // check that we've received a minimal valid JSON object, and that it's not too big
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                importResult.Clear();
                importResult.Add("error", responseErrors(Convert.ToInt32("-500"), "standardText"));
                appendError(importResult);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                importResult.Clear();
                importResult.Add("error", responseErrors(Convert.ToInt32("-501"), "standardText"));
                appendError(importResult);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            // loop through the standard texts we've been sent
            foreach (ASObject obj in (IEnumerable)parms["array"])
            {
                // Fresh objects for each item keep one item's fields or results from carrying over
                // into the next.
                importResult = new ASObject();
                newDataResult = new ASObject();
                newData = new ASObject();
                addStandardTextFields(newData, obj);

                // Items are processed one by one, so earlier items stay imported even if a later
                // one fails.
                newDataResult = edi.ProcessData(newData);

                // if any errors, let the user know
                if (newDataResult.ContainsKey("errors"))
                {
                    ASObject tmp = new ASObject();
                    // gridKey is a shared field that is set only when the item carries a non-blank
                    // value, so an item without one leaves the value set by an earlier item in
                    // place.
                    if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(obj["gridKey"]);
                    }
                    tmp.Add("error", responseErrors(newDataResult, "standardText", StatusCodes.BAD_REQUEST));
                    appendError(tmp);
                }
                else
                {
                    if (newDataResult.ContainsKey("StandardTextKey"))
                    {
                        // The new key is encrypted so that clients can pass it straight back to
                        // get or delete, which decrypt it.
                        importResult.Add("standardTextKey", Encrypt(Convert.ToString(newDataResult["StandardTextKey"])));
                    }
                    // The response echoes the caller's original object, not the mapped fields.
                    importResult.Add("data", obj);
                    appendSuccess(importResult);
                }
            }
        }

        /// <summary>
        /// Runs exactly the same steps as postHandler, with the same limits, mapping and per-item
        /// reporting; this handler adds no separate insert or update logic of its own.
        /// </summary>
        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.StandardText, companyKey, userKey);
            ASObject importResult = new ASObject();
            ASObject newDataResult = new ASObject();
            ASObject newData = new ASObject();

            // check that we've received a minimal valid JSON object, and that it's not too big
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                importResult.Clear();
                importResult.Add("error", responseErrors(Convert.ToInt32("-500"), "standardText"));
                appendError(importResult);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                importResult.Clear();
                importResult.Add("error", responseErrors(Convert.ToInt32("-501"), "standardText"));
                appendError(importResult);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            // loop through the standard texts we've been sent
            foreach (ASObject obj in (IEnumerable)parms["array"])
            {
                importResult = new ASObject();
                newDataResult = new ASObject();
                newData = new ASObject();
                addStandardTextFields(newData, obj);

                newDataResult = edi.ProcessData(newData);

                // if any errors, let the user know
                if (newDataResult.ContainsKey("errors"))
                {
                    ASObject tmp = new ASObject();
                    if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(obj["gridKey"]);
                    }
                    tmp.Add("error", responseErrors(newDataResult, "standardText", StatusCodes.BAD_REQUEST));
                    appendError(tmp);
                }
                else
                {
                    if (newDataResult.ContainsKey("StandardTextKey"))
                    {
                        importResult.Add("standardTextKey", Encrypt(Convert.ToString(newDataResult["StandardTextKey"])));
                    }
                    importResult.Add("data", obj);
                    appendSuccess(importResult);
                }
            }
        }

        /// <summary>
        /// Copies the caller's camelCase fields onto the PascalCase names the EDI importer reads,
        /// and adds the isImport flag from the base class. Only StandardTextKey is passed to
        /// addField with the extra true argument.
        /// </summary>
        private void addStandardTextFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "StandardTextKey", "standardTextKey", true);
            addField(dest, (ASObject)src, "Type", "type");
            addField(dest, (ASObject)src, "TextName", "textName");
            addField(dest, (ASObject)src, "StandardText", "standardText");
            addField(dest, (ASObject)src, "Active", "active");
        }
    }
}
