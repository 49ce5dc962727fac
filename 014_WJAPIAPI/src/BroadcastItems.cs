/*
 * Exposes broadcast items over an HTTP-style API by overriding APIBase's delete, get, post and put
 * handlers. Item keys travel encrypted: incoming query-string keys go through Decrypt, and keys
 * returned after a write go through Encrypt. GET reads a single item through Item.getData, or
 * lists items of ItemType 2 for the company through Item.loadItems. POST and PUT map each element
 * of the request's "array" onto EDI import fields and pass it to EDI.ProcessData. Results build up
 * in inherited state (errors, data, gridKey) through appendSuccess and appendError.
 */
using System;
using System.Collections;
using System.Data.SqlClient;
using System.Web;
using System.Data;
using System.Collections.Generic;
using MELVOTRO.Modules.Admin;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.Purchasing;

using GALTEVIO.Framework;
using System.Resources;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public class BroadcastItems : APIBase
    {
        /// <summary>
        /// Only the path is stored here; request, parms, companyKey and userKey used by the
        /// handlers come from APIBase.
        /// </summary>
        public BroadcastItems(string path)
        {
            this.path = path;
        }
        public override void deleteHandler()
        {
            // Unless the AllowAPIDeletes setting converts to true, the request is answered through
            // responseInvalid and nothing is deleted.
            bool _deletesAllowed = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!_deletesAllowed)
            {
                responseInvalid();
                return;
            }
            Item objItem = new Item();
            RemoteObjectRequest robjItems = new RemoteObjectRequest(companyKey, userKey);
            ASObject robjResponse = new ASObject();
            try
            {
                // Three nested checks: the query string has keys, broadcastItemKey is present, and
                // it is non-empty. Failing any one adds "-504" to errors and skips the delete
                // without throwing.
                if (this.request.QueryString.HasKeys())
                {
                    if (this.request.QueryString["broadcastItemKey"] != null)
                    {
                        if (this.request.QueryString["broadcastItemKey"].Length > 0)
                        {
                            // Deletion goes through the update path: one row holding the decrypted
                            // ItemKey is placed in the DataManager's deletedItems and passed to
                            // updateItem as the "lines" parameter. Unlike in GET, the key stays as
                            // the decrypted string and is not converted to a number.
                            DataManager dm = new DataManager();
                            ArrayList gridLines = new ArrayList();
                            ASObject rowLines = new ASObject();
                            rowLines["ItemKey"] = Decrypt(request.QueryString["broadcastItemKey"]);
                            gridLines.Add(rowLines);
                            dm.deletedItems = gridLines.ToArray();
                            robjItems.clearParams();
                            robjItems.addParam("lines", dm.toASObject());
                            objItem.updateItem(robjItems);
                            // This message is reached only if updateItem returned without
                            // throwing.
                            robjResponse.Add("message", "Broadcast Item Deleted.");

                            appendSuccess(robjResponse);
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
                // Any exception, from Decrypt or updateItem alike, becomes a 500 error that
                // carries the exception message.
                appendError("Unknown error: " + ex.Message, "", 500);
            }
        }
        /// <summary>
        /// Returns one item when broadcastItemKey is supplied, otherwise the company's list of
        /// ItemType 2 items. Either way the rows end up under "broadcastItems" in data.
        /// </summary>
        public override void getHandler()
        {
            RemoteObjectRequest robjItems = new RemoteObjectRequest(companyKey, userKey);
            long ItemKey = 0;
            Item items = new Item();
            DataTable dt = new DataTable();
            try
            {
                if (this.request.QueryString["broadcastItemKey"] != null)
                {
                    if (this.request.QueryString["broadcastItemKey"] != null)
                    {
                        if (this.request.QueryString["broadcastItemKey"].Length > 0)
                        {
                            // If the decrypted text is not numeric, Convert.ToInt64 throws, and
                            // the catch below turns that into a 500.
                            ItemKey = Convert.ToInt64(Decrypt(this.request.QueryString["broadcastItemKey"]));
                            robjItems.clearParams();
                            robjItems.addParam("ItemKey", ItemKey);
                            ASObject robjResult = items.getData(robjItems);
                            dt = (DataTable)((ASObject)(robjResult["data"]))["table"];
                        }
                        else
                        {
                            // With an empty key, dt is still the empty DataTable created above, so
                            // execution continues and "broadcastItems" is written with no rows
                            // alongside the -504.
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    // The single-item path reads the "table" entry of the result, while this list
                    // path reads "list".
                    robjItems.clearParams();
                    robjItems.addParam("ItemType", 2);
                    robjItems.addParam("CompanyKey", companyKey);

                    ASObject robjResult = items.loadItems(robjItems);
                    dt = (DataTable)((ASObject)(robjResult["data"]))["list"];
                } 

                // When isZap resolves to 1, the row list is wrapped in one more ArrayList. For two
                // rows the result is [[row1,row2]] instead of [row1,row2].
                if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
                {
                    ArrayList tmp = new ArrayList();
                    tmp.Add(this.getArrayListFromDataTable(dt, null, null));
                    data.Add("broadcastItems", tmp);
                }
                else
                {
                    data.Add("broadcastItems", this.getArrayListFromDataTable(dt, null, null));
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message, "", 500);
            }
        }
        /// <summary>
        /// Checks the batch size before processing. An array of 101 or more elements is rejected
        /// whole with -500 and TOO_MANY_REQUESTS, 100 elements are processed, and an empty array
        /// gets -501 and BAD_REQUEST.
        /// </summary>
        public override void postHandler()
        {
            EDI cedi = new EDI(EDI.ImportType.BroadcastItem, companyKey, userKey);
            ASObject response = new ASObject();
            ASObject ediresp = new ASObject();
            ASObject edidata = new ASObject();
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-500"), "broadcastItems"));
                appendError(response);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-501"), "broadcastItems"));
                appendError(response);
                setupResponse(context, StatusCodes.BAD_REQUEST);
            }
            else
            {
                // Each element is handled on its own with fresh response objects. A failing
                // element appends an error and the loop moves on to the rest.
                foreach (ASObject item in (IEnumerable)parms["array"])
                {
                    response = new ASObject();
                    ediresp = new ASObject();
                    edidata = new ASObject();
                    addBroadcastItemFields(edidata, item);
                    // The false flag is the only difference from putHandler, which passes true.
                    ediresp = cedi.ProcessData(edidata, false);

                    // The key from ProcessData is encrypted before it is returned, matching the
                    // Decrypt used on incoming keys.
                    if (ediresp.ContainsKey("ItemKey"))
                    {
                        response.Add("broadcastItemKey", Encrypt(Convert.ToString(ediresp["ItemKey"])));
                    }

                    // On failure the encrypted key added above is dropped, because only objErrors
                    // is appended.
                    if (ediresp.Contains("errors"))
                    {
                        ASObject objErrors = new ASObject();
                        // A non-blank gridKey on the element is copied into the inherited gridKey
                        // field before responseErrors builds the error.
                        if (u.OverrideBlank(((Hashtable)item)["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString((((Hashtable)item)["gridKey"]));
                        }
                        objErrors.Add("error", responseErrors(ediresp, "broadcastItems", StatusCodes.BAD_REQUEST));
                        appendError(objErrors);
                    }
                    else
                    {
                        // On success the caller's original element is echoed back under "data",
                        // next to the encrypted broadcastItemKey.
                        response.Add("data", item);
                        appendSuccess(response);
                    }
                }
            }
        }
        /// <summary>
        /// Follows the same limits, per-element loop and responses as postHandler, except that
        /// ProcessData receives true.
        /// </summary>
        public override void putHandler()
        {
            EDI cedi = new EDI(EDI.ImportType.BroadcastItem, companyKey, userKey);
            ASObject response = new ASObject();
            ASObject ediresp = new ASObject();
            ASObject edidata = new ASObject();
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-500"), "broadcastItems"));
                appendError(response);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-501"), "broadcastItems"));
                appendError(response);
                setupResponse(context, StatusCodes.BAD_REQUEST);
            }
            else
            {
                foreach (ASObject item in (IEnumerable)parms["array"])
                {
                    response = new ASObject();
                    ediresp = new ASObject();
                    edidata = new ASObject();
                    addBroadcastItemFields(edidata, item);
                    // true here is the only difference from postHandler's call.
                    ediresp = cedi.ProcessData(edidata, true);

                    if (ediresp.ContainsKey("ItemKey"))
                    {
                        response.Add("broadcastItemKey", Encrypt(Convert.ToString(ediresp["ItemKey"])));
                    }

                    if (ediresp.Contains("errors"))
                    {
                        ASObject objErrors = new ASObject();
                        if (u.OverrideBlank(((Hashtable)item)["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString((((Hashtable)item)["gridKey"]));
                        }
                        objErrors.Add("error", responseErrors(ediresp, "broadcastItems", StatusCodes.BAD_REQUEST));
                        appendError(objErrors);
                    }
                    else
                    {
                        response.Add("data", item);
                        appendSuccess(response);
                    }
                }
            }
        }

        /// <summary>
        /// Copies request fields, named as the API receives them, onto the column names that the
        /// EDI import reads, and sets isImport first. src must be an ASObject, or the cast throws.
        /// The source name for unit cost is "UnitCost", capitalised, unlike the camelCase names
        /// around it. The last argument to addField is true only for ItemKey, CompanyKey and
        /// ClassKey.
        /// </summary>
        private void addBroadcastItemFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "DepartmentKey", "department", false);
            addField(dest, (ASObject)src, "ItemID", "itemID", false);
            addField(dest, (ASObject)src, "ItemName", "itemName", false);
            addField(dest, (ASObject)src, "Markup", "markup", false);
            addField(dest, (ASObject)src, "StandardDescription", "standardDescription", false);
            addField(dest, (ASObject)src, "WorkTypeKey", "workType", false);
            addField(dest, (ASObject)src, "ExpenseAccountKey", "expenseAccount", false);
            addField(dest, (ASObject)src, "SalesAccountKey", "salesAccount", false);
            addField(dest, (ASObject)src, "Taxable", "taxable", false);
            addField(dest, (ASObject)src, "Taxable2", "taxable2", false);
            addField(dest, (ASObject)src, "Active", "active", false);
            addField(dest, (ASObject)src, "UnitCost", "UnitCost", false);
            addField(dest, (ASObject)src, "UnitRate", "unitRate", false);
            addField(dest, (ASObject)src, "UseUnitRate", "useUnitRate", false);
            addField(dest, (ASObject)src, "AvalaraTaxCodeKey", "avalaraTaxCodeKey", false);
            addField(dest, (ASObject)src, "ItemKey", "itemKey", true);
            addField(dest, (ASObject)src, "CompanyKey", "companyKey", true);
            addField(dest, (ASObject)src, "ItemType", "itemType", false);
            addField(dest, (ASObject)src, "UnitDescription", "unitDescription", false);
            addField(dest, (ASObject)src, "ClassKey", "classKey", true);
            addField(dest, (ASObject)src, "QuantityOnHand", "quantityOnHand", false);
            addField(dest, (ASObject)src, "CalcAsArea", "calcAsArea", false);
            addField(dest, (ASObject)src, "ConversionMultiplier", "conversionMultiplier", false);
            addField(dest, (ASObject)src, "MinAmount", "minAmount", false);
            addField(dest, (ASObject)src, "UseDescription", "useDescription", false);

        }

    }
}
