/*
 * Serves expense report items over HTTP: GET returns one item or the company's items of type 3,
 * POST and PUT import batches of items through an EDI processor, and DELETE removes one item when
 * an app setting allows it. Each handler reads the request state inherited from APIBase (request,
 * parms, companyKey, userKey) and reports through the inherited errors, data, appendSuccess and
 * appendError. POST and PUT run the same batch checks and the same field mapping in
 * addExpenseReportItemFields. They differ only in the flag passed to ProcessData. Item keys arrive
 * encrypted and are decrypted before use, and keys returned to the caller are encrypted.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using MELVOTRO.Framework.CommonObjects;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    public class ExpenseReportItems : APIBase
    {
        /// <summary>
        /// Only stores the path; the rest of the request state is already held in inherited members
        /// when a handler runs.
        /// </summary>
        public ExpenseReportItems(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// Deletes one item by sending an update whose deleted-items list holds just that item's
        /// key.
        /// </summary>
        public override void deleteHandler()
        {
            // Deletion is gated by configuration: unless AllowAPIDeletes converts to true, the
            // request gets responseInvalid and nothing is touched.
            bool AllowDeleteAPI = System.Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!AllowDeleteAPI)
                responseInvalid();
            else
            {
                MELVOTRO.Modules.Admin.Purchasing.Item item = new MELVOTRO.Modules.Admin.Purchasing.Item();
                GALTEVIO.Framework.RemoteObjectRequest req = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
                ASObject expReportItemDataResponse = new ASObject();
                try
                {
                    // A missing query string, a missing key and an empty key each add the same
                    // -504 code and skip the delete with no success message.
                    if (request.QueryString.HasKeys())
                    {
                        if ((request.QueryString["expenseReportItemKey"] != null))
                        {
                            if (request.QueryString["expenseReportItemKey"].Length > 0)
                            {
                                DataManager dm = new DataManager();
                                ArrayList items = new ArrayList();

                                ASObject rt = new ASObject();
                                // The key is decrypted before it is stored as ItemKey. A value
                                // that does not decrypt raises an exception, which the catch below
                                // turns into a 500.
                                rt["ItemKey"] = Decrypt(request.QueryString["expenseReportItemKey"]);
                                items.Add(rt);
                                // The delete goes through updateItem with a "lines" payload built
                                // by DataManager. Only deletedItems is filled, so the update
                                // carries nothing but this one removal.
                                dm.deletedItems = items.ToArray();
                                req.clearParams();
                                req.addParam("lines", dm.toASObject());
                                item.updateItem(req);
                                expReportItemDataResponse.Add("message", "Expense Report Item Deleted.");
                                appendSuccess(expReportItemDataResponse);
                            }
                            else
                                errors.Add("-504");
                        }
                        else
                            errors.Add("-504");
                    }
                    else
                        errors.Add("-504");
                }
                catch (Exception e)
                {
                    // Any failure, from decryption or from updateItem, becomes a single 500 error
                    // carrying the exception message.
                    appendError("Unknown error: " + e.Message, "", 500, StatusCodes.INTERNAL_SERVER_ERROR);
                }
            }
        }

        /// <summary>
        /// Looks up one item when expenseReportItemKey is given; otherwise lists all items of type
        /// 3 for the company. Both paths end in the same conversion into
        /// data["expenseReportItems"].
        /// </summary>
        public override void getHandler()
        {
            RemoteObjectRequest req = new RemoteObjectRequest(companyKey, userKey);
            long runningItemKey = 0;
            MELVOTRO.Modules.Admin.Purchasing.Item item = new MELVOTRO.Modules.Admin.Purchasing.Item();
            DataTable items = new DataTable();
            try
            {
                if (request.QueryString.HasKeys() && request.QueryString["expenseReportItemKey"] != null)
                {
                    if ((request.QueryString["expenseReportItemKey"] != null))
                    {
                        // If the key is present but empty, -504 is added and items stays an empty
                        // DataTable. The code below still adds an empty expenseReportItems entry.
                        if (request.QueryString["expenseReportItemKey"].Length > 0)
                        {
                            // The decrypted text must parse as a 64-bit integer. Otherwise
                            // Convert.ToInt64 throws, and the request ends as a 500 through the
                            // catch.
                            runningItemKey = Convert.ToInt64(Decrypt(request.QueryString["expenseReportItemKey"]));
                            req.clearParams();
                            req.addParam("ItemKey", runningItemKey);
                            ASObject itemData = item.getData(req);
                            // A single-item lookup reads data.table, while the list path reads
                            // data.list. Either way the result is a DataTable cast straight from
                            // the returned ASObject.
                            items = (DataTable)((ASObject)itemData["data"])["table"];
                        }
                        else
                            errors.Add("-504");
                    }
                }
                else
                {
                    req.clearParams();
                    req.addParam("ItemType", 3);
                    req.addParam("CompanyKey", companyKey);
                    ASObject list = item.loadItems(req);
                    items = (DataTable)((ASObject)list["data"])["list"];
                }

                // When isZap evaluates to 1, the converted rows are wrapped in one more ArrayList.
                // With two rows, for example, the caller gets an array of length one whose only
                // element holds both rows.
                if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
                {
                    System.Collections.ArrayList aListExpReportItems = new System.Collections.ArrayList();
                    aListExpReportItems.Add(getArrayListFromDataTable(items, null, null));
                    data.Add("expenseReportItems", aListExpReportItems);

                }
                else
                    data.Add("expenseReportItems", getArrayListFromDataTable(items, null, null));

            }
            catch (Exception e)
            {
                appendError("Unknown error: " + e.Message, "", 500, StatusCodes.INTERNAL_SERVER_ERROR);
            }
        }

        /// <summary>
        /// Creates items in a batch. Each entry is mapped, processed and reported on its own, so a
        /// failing entry does not stop the rest.
        /// </summary>
        public override void postHandler()
        {
            EDI edi = new EDI(EDI.ImportType.EXPENSEREPORTITEM, companyKey, userKey);
            ASObject response = new ASObject();
            ASObject data = new ASObject();
            ASObject expReportItemInfo = new ASObject();

            // More than 100 entries rejects the whole batch with -500 and status 429 before any
            // entry is processed. For example, 101 entries produce one error and no imports.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-500"), "expenseReportItems"));
                appendError(response);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }
            // An empty array is rejected with -501 and status 400. Together with the check above,
            // a batch must hold 1 to 100 entries.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-501"), "expenseReportItems"));
                appendError(response);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                // Fresh objects for each entry keep fields and results from the previous entry
                // from leaking into this one.
                response = new ASObject();
                data = new ASObject();
                expReportItemInfo = new ASObject();
                addExpenseReportItemFields(expReportItemInfo, item);

                // false here and true in putHandler is the only difference between creating and
                // updating.
                data = edi.ProcessData(expReportItemInfo, false);
                // The encrypted ItemKey is added whenever ProcessData returns one, but this
                // response is only sent when the entry has no errors.
                if (data.ContainsKey("ItemKey"))
                {
                    response.Add("expenseReportItemKey", Encrypt(Convert.ToString(data["ItemKey"])));
                }
                if (data.Contains("errors"))
                {
                    ASObject error = new ASObject();
                    // A non-blank gridKey on the entry overwrites the inherited gridKey field. An
                    // entry without one leaves the value from an earlier entry in place.
                    if (u.OverrideBlank(((ASObject)item)["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(((ASObject)item)["gridKey"]);
                    }
                    // Only the first error is examined. Its errorType, if present, becomes the
                    // label for the error response; otherwise the label falls back to
                    // "expenseReportItems".
                    ASObject responseErrors1 = (ASObject)((IList)data["errors"])[0];
                    if (responseErrors1["errorType"] == null)
                    {
                        error.Add("error", responseErrors(data, "expenseReportItems", StatusCodes.BAD_REQUEST));
                    }
                    else {
                        error.Add("error", responseErrors(data, Convert.ToString(responseErrors1["errorType"]), StatusCodes.BAD_REQUEST));
                        
                    }
                    appendError(error);
                    
                }
                else
                {
                    // A success echoes the submitted entry back under "data", next to the
                    // encrypted key when one was produced.
                    response.Add("data", ((ASObject)item));
                    appendSuccess(response);
                }
            }
        }

        /// <summary>
        /// Updates items in a batch, with the same limits and per-entry reporting as postHandler.
        /// </summary>
        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.EXPENSEREPORTITEM, companyKey, userKey);
            ASObject response = new ASObject();
            ASObject data = new ASObject();
            ASObject expReportItemInfo = new ASObject();
            // Batches over 100 entries fail with -500 and status 429 before any update.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-500"), "expenseReportItems"));
                appendError(response);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }
            // An empty batch fails with -501 and status 400.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-501"), "expenseReportItems"));
                appendError(response);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }
            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                response = new ASObject();
                data = new ASObject();
                expReportItemInfo = new ASObject();
                addExpenseReportItemFields(expReportItemInfo, item);

                // true marks this as an update, the only point where this handler departs from
                // postHandler.
                data = edi.ProcessData(expReportItemInfo, true);
                if (data.ContainsKey("ItemKey"))
                {
                    response.Add("expenseReportItemKey", Encrypt(Convert.ToString(data["ItemKey"])));
                }
                if (data.Contains("errors"))
                {
                    ASObject error = new ASObject();
                    // As in postHandler, the inherited gridKey keeps its last non-blank value
                    // across entries.
                    if (u.OverrideBlank(((ASObject)item)["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(((ASObject)item)["gridKey"]);
                    }
                    // Only the first error's errorType decides the label; without one,
                    // "expenseReportItems" is used.
                    ASObject responseErrors1 = (ASObject)((IList)data["errors"])[0];
                    if (responseErrors1["errorType"] == null)
                    {
                        error.Add("error", responseErrors(data, "expenseReportItems",StatusCodes.BAD_REQUEST));
                    }
                    else
                    {
                        error.Add("error", responseErrors(data, Convert.ToString(responseErrors1["errorType"]), StatusCodes.BAD_REQUEST));

                    }
                    appendError(error);

                }
                else
                {
                    response.Add("data", ((ASObject)item));
                    appendSuccess(response);
                }
            }
        }

        /// <summary>
        /// Builds the EDI input from one request entry. It sets isImport, then copies each
        /// camelCase request field to its PascalCase EDI name through addField. ItemKey, CompanyKey
        /// and ClassKey are the only fields passed the extra true argument. The cast to ASObject
        /// throws if an entry is not an ASObject.
        /// </summary>
        private void addExpenseReportItemFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "ItemID", "itemID");
            addField(dest, (ASObject)src, "ItemName", "itemName");
            addField(dest, (ASObject)src, "UnitCost", "unitCost");
            addField(dest, (ASObject)src, "Markup", "markup");
            addField(dest, (ASObject)src, "UnitRate", "unitRate");
            addField(dest, (ASObject)src, "UseUnitRate", "useUnitRate");
            addField(dest, (ASObject)src, "StandardDescription", "standardDescription");
            addField(dest, (ASObject)src, "UseDescription", "useDescription");
            addField(dest, (ASObject)src, "WorkTypeKey", "workTypeKey");
            addField(dest, (ASObject)src, "DepartmentKey", "departmentKey");
            addField(dest, (ASObject)src, "ExpenseAccountKey", "expenseAccountKey");
            addField(dest, (ASObject)src, "SalesAccountKey", "salesAccountKey");
            addField(dest, (ASObject)src, "Taxable", "taxable");
            addField(dest, (ASObject)src, "Taxable2", "taxable2");
            addField(dest, (ASObject)src, "Active", "active");
            addField(dest, (ASObject)src, "AvalaraTaxCodeKey", "avalaraTaxCodeKey");
            addField(dest, (ASObject)src, "ItemKey", "itemKey", true);
            addField(dest, (ASObject)src, "CompanyKey", "companyKey", true);
            addField(dest, (ASObject)src, "ItemType", "itemType");
            addField(dest, (ASObject)src, "UnitDescription", "unitDescription");
            addField(dest, (ASObject)src, "ClassKey", "classKey", true);
            addField(dest, (ASObject)src, "QuantityOnHand", "quantityOnHand");
            addField(dest, (ASObject)src, "CalcAsArea", "calcAsArea");
            addField(dest, (ASObject)src, "ConversionMultiplier", "conversionMultiplier");
            addField(dest, (ASObject)src, "MinAmount", "minAmount");
        }
    }
}
