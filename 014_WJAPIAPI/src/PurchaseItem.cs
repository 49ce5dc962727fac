/*
 * Serves purchase item requests, one handler per HTTP verb. GET returns a single item, found by
 * ItemID or by an encrypted purchaseItemKey, or returns a list of type 0 items when the query
 * string is empty. POST and PUT accept at most 100 items from parms["array"]. Each item is mapped
 * by addPurchaseItemFields into an import record and passed to the EDI import processor, and an
 * error or a success entry is recorded for each one. DELETE runs only when an app setting allows
 * it, and sends the decrypted key as a deleted line through the same updateItem call used for
 * edits. Results are not returned; they are written to inherited state such as data, errors and
 * gridKey.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public class PurchaseItem : APIBase
    {
        public PurchaseItem(string path) 
        {
            this.path = path;
        }

        /// <summary>
        /// No separate delete call is made. The item is placed in the deletedItems array of a line
        /// set, and that set is passed to updateItem.
        /// </summary>
        public override void deleteHandler() 
        {
            bool allowAPIDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            // A false or missing AllowAPIDeletes setting stops the handler here through
            // responseInvalid, before any object is built or any key is read.
            if (!allowAPIDeletes)
            {
                this.responseInvalid();
                return;
            }

            MELVOTRO.Modules.Admin.Purchasing.Item itemObj = new MELVOTRO.Modules.Admin.Purchasing.Item();
            GALTEVIO.Framework.RemoteObjectRequest itemData = new GALTEVIO.Framework.RemoteObjectRequest(this.companyKey, this.userKey);
            ASObject resultData = new ASObject() { };

            try
            {
                // All three missing-key cases add the same -504 code: no query string, no
                // purchaseItemKey, or an empty one. None of them adds a success entry.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["purchaseItemKey"] != null)
                    {
                        if (request.QueryString["purchaseItemKey"].Length > 0)
                        {
                            //Create Empty line items array
                            GALTEVIO.Framework.DataManager itemLines = new GALTEVIO.Framework.DataManager() { };
                            ArrayList lines = new ArrayList() { };

                            //By setting ItemKey we perform a delete
                            ASObject item = new ASObject() { { "ItemKey", APIBase.Decrypt(request.QueryString["purchaseItemKey"])} };
                            lines.Add(item);

                            itemLines.deletedItems = lines.ToArray();

                            itemData.clearParams();
                            itemData.addParam("lines", itemLines.toASObject());
                            itemObj.updateItem(itemData);

                            resultData.Add("message", "Purchase Item Deleted.");
                            this.appendSuccess(resultData);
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
                // Any exception lands here, including a failed decrypt or a failed update. It is
                // reported with code 500 and the exception message.
                appendError("Unknown error: " + ex.Message, "", 500, APIBase.StatusCodes.OK);
            }
        }
        /// <summary>
        /// Which lookup runs depends on the query string. ItemID uses dw.GetItem and
        /// purchaseItemKey uses getData. With no keys at all, the handler loads the item list. A
        /// query string that has keys but neither of these two adds nothing to data.
        /// </summary>
        public override void getHandler()
        {
            try
            {

                ASObject items = new ASObject() { };
                GALTEVIO.Framework.RemoteObjectRequest itemData = new GALTEVIO.Framework.RemoteObjectRequest(this.companyKey, this.userKey);
                MELVOTRO.Modules.Admin.Purchasing.Item itemObj = new MELVOTRO.Modules.Admin.Purchasing.Item();

                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["ItemID"] != null)
                    {
                        if (request.QueryString["ItemID"].Length > 0)
                        {
                            string itemId = request.QueryString["ItemID"].ToString();
                            // The whole row.Table is converted, so the response holds every row of
                            // the table that contains the returned row, not just that row.
                            DataRow row = dw.GetItem(this.companyKey, itemId);
                            this.data.Add("item", this.getArrayListFromDataTable(row.Table));
                        }
                    }

                    if (request.QueryString["purchaseItemKey"] != null)
                    {
                        if (request.QueryString["purchaseItemKey"].Length > 0)
                        {
                            // The encrypted key must decrypt to a numeric string; otherwise
                            // Convert.ToInt64 throws and the error is reported below, with no
                            // item in the response.
                            long itemKey = Convert.ToInt64(APIBase.Decrypt(request.QueryString["purchaseItemKey"]));
                            itemData.clearParams();
                            itemData.addParam("ItemKey", itemKey);
                            ASObject item = itemObj.getData(itemData);

                           
                            // getData's result must hold a DataTable at item["data"]["table"]. Any
                            // other shape fails a cast and is reported by the catch below.
                            this.data.Add("item", this.getArrayListFromDataTable((DataTable)((ASObject)((ASObject)item)["data"])["table"]));
                        }
                    }
                }
                else
                {
                    // ItemType 0 is the same value that addPurchaseItemFields writes, so the list
                    // holds items of the type this class creates.
                    itemData.addParam("ItemType", 0);
                    items.Add("items", itemObj.loadItems(itemData));

                    // The DataTable is taken from items["items"]["data"]["list"]; loadItems'
                    // result is nested under "items" one line above.
                    this.data.Add("items", getArrayListFromDataTable((DataTable)((ASObject)((ASObject)((ASObject)items)["items"])["data"])["list"]));
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message, "", 500, APIBase.StatusCodes.OK);
            }
        }
        /// <summary>
        /// Items are processed one at a time. A failed item does not stop the rest, so one response
        /// can mix error entries and success entries.
        /// </summary>
        public override void postHandler()
        {
            MELVOTRO.Framework.CommonObjects.EDI EDI = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.PurchaseItem, this.companyKey, this.userKey);
            ASObject purchaseItemData = new ASObject() { };
            ASObject purchaseItemResult = new ASObject() { };
            ASObject Data = new ASObject() { };
            // The counter starts at 1 and goes up for every item, whether it failed or not, so a
            // key name shows the item's position in the input. With three items where the second
            // fails, the keys are itemKey1 and itemKey3.
            int counter = 1;
            // An array of more than 100 items returns -900 with TOO_MANY_REQUESTS. An empty array
            // returns -901 with BAD_REQUEST. In both cases no item is processed; exactly 100 items
            // still pass.
            if (((dynamic)parms["array"]).Length > 100)
            {
                Data.Clear();
                Data.Add("error", responseErrors(Convert.ToInt32("-900"), "purchaseItems", StatusCodes.OK));
                appendError(Data);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }
            if (((dynamic)parms["array"]).Length == 0)
            {
                Data.Clear();
                Data.Add("error", responseErrors(Convert.ToInt32("-901"), "purchaseItems", StatusCodes.OK));
                appendError(Data);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }
            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                // The three objects are cleared so that no entries carry over from the previous
                // item.
                Data.Clear();
                purchaseItemResult.Clear();
                purchaseItemData.Clear();

                addPurchaseItemFields(purchaseItemData, item);

                // Passing false here, against true in putHandler, is the only difference in the
                // ProcessData call; both handlers use the same field mapping.
                purchaseItemResult = EDI.ProcessData(purchaseItemData, false);

                if (purchaseItemResult.Contains("errors"))
                {
                    // A non-blank gridKey from the failed item is copied to the shared gridKey
                    // field before responseErrors runs. A blank one leaves the value set by an
                    // earlier item in place.
                    if (u.OverrideBlank(item["gridKey"]).Length > 0)
                    {
                        this.gridKey = Convert.ToString(item["gridKey"]);
                    }
                    Data.Add("error", this.responseErrors(purchaseItemResult, "purchaseItems", APIBase.StatusCodes.BAD_REQUEST));
                    this.appendError(Data);
                }
                else
                {
                    // Only the first keyMap entry's NewKey is used. It is encrypted below, so the
                    // caller gets the same form that GET and DELETE accept as purchaseItemKey.
                    dynamic key = u.OverrideBlank(((dynamic)purchaseItemResult["keyMap"])[0].NewKey, 0);

                    Data.Add("itemKey" + counter.ToString(), APIBase.Encrypt(Convert.ToString(key)));
                    // The input item is echoed back next to its new key.
                    Data.Add("data", item);
                    appendSuccess(Data);
                }
                counter++;
            }
        }
        /// <summary>
        /// Same limits and per-item flow as postHandler, with three differences: itemKey is sent
        /// when present, ProcessData gets true, and success entries hold only the echoed item, with
        /// no key and no counter.
        /// </summary>
        public override void putHandler()
        {
            MELVOTRO.Framework.CommonObjects.EDI EDI = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.PurchaseItem, this.companyKey, this.userKey);
            ASObject purchaseItemData = new ASObject() { };
            ASObject purchaseItemResult = new ASObject() { };
            ASObject Data = new ASObject() { };

            if (((dynamic)parms["array"]).Length > 100)
            {
                Data.Clear();
                Data.Add("error", responseErrors(Convert.ToInt32("-900"), "purchaseItems", StatusCodes.OK));
                appendError(Data);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }
            if (((dynamic)parms["array"]).Length == 0)
            {
                Data.Clear();
                Data.Add("error", responseErrors(Convert.ToInt32("-901"), "purchaseItems", StatusCodes.OK));
                appendError(Data);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                // New objects are made for each item here, where postHandler clears and reuses the
                // same ones.
                Data = new ASObject() { };
                purchaseItemResult = new ASObject() { };
                purchaseItemData = new ASObject() { };

                // ItemKey is added only when itemKey is non-blank, and it goes in before the
                // shared fields. Without it, the record holds only the mapped fields.
                if (u.OverrideBlank(item["itemKey"]).Length > 0)
                {
                    this.addField(purchaseItemData, item, "ItemKey", "itemKey", true);
                }

                addPurchaseItemFields(purchaseItemData, item);

                purchaseItemResult = EDI.ProcessData(purchaseItemData, true);
                if (purchaseItemResult.Contains("errors"))
                {
                    if (u.OverrideBlank(item["gridKey"]).Length > 0)
                    {
                        this.gridKey = Convert.ToString(item["gridKey"]);
                    }
                    Data.Add("error", this.responseErrors(purchaseItemResult, "purchaseItems", APIBase.StatusCodes.BAD_REQUEST));
                    this.appendError(Data);
                }
                else
                {
                    Data.Add("data", item);
                    appendSuccess(Data);
                }
            }
        }

        /// <summary>
        /// Maps camelCase input names to import record names. Several key fields are filled from
        /// readable values: DepartmentKey from departmentName, ExpenseAccountKey and
        /// SalesAccountKey from account numbers, WorkTypeKey from billingItemID, and ClassKey from
        /// classID.
        /// </summary>
        private void addPurchaseItemFields(ASObject purchaseItemData, object item)
        {
            // isImport is copied from the inherited field each time, so every record carries the
            // handler's current setting.
            purchaseItemData["isImport"] = this.isImport;
            this.addField(purchaseItemData, (ASObject)item, "ItemID", "itemID");
            this.addField(purchaseItemData, (ASObject)item, "ItemName", "itemName");
            this.addField(purchaseItemData, (ASObject)item, "UnitCost", "unitCost");
            this.addField(purchaseItemData, (ASObject)item, "UnitRate", "unitRate");
            this.addField(purchaseItemData, (ASObject)item, "UseUnitRate", "useUnitRate");
            this.addField(purchaseItemData, (ASObject)item, "Markup", "markup");
            this.addField(purchaseItemData, (ASObject)item, "UnitDescription", "unitDescription");
            this.addField(purchaseItemData, (ASObject)item, "StandardDescription", "standardDescription");
            this.addField(purchaseItemData, (ASObject)item, "DepartmentKey", "departmentName");
            this.addField(purchaseItemData, (ASObject)item, "ExpenseAccountKey", "expenseAccountNumber");
            this.addField(purchaseItemData, (ASObject)item, "SalesAccountKey", "salesAccountNumber");
            this.addField(purchaseItemData, (ASObject)item, "WorkTypeKey", "billingItemID");
            this.addField(purchaseItemData, (ASObject)item, "QuantityOnHand", "quantityOnHand");
            this.addField(purchaseItemData, (ASObject)item, "Taxable", "taxable");
            this.addField(purchaseItemData, (ASObject)item, "Taxable2", "taxable2");
            this.addField(purchaseItemData, (ASObject)item, "Active", "active");
            this.addField(purchaseItemData, (ASObject)item, "ClassKey", "classID");
            this.addField(purchaseItemData, (ASObject)item, "AvalaraTaxCodeKey", "avalaraTaxCodeKey");
            // ItemType and GLCompanyKeys are set last and have no input mapping, so callers cannot
            // change them. Every created or updated item gets ItemType 0, the type that getHandler
            // lists.
            purchaseItemData["ItemType"] = 0;
            purchaseItemData["GLCompanyKeys"] = "";
        }
    }
}
