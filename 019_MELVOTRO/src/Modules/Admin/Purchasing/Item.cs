// Purchase, print, broadcast and expense items: the C# module the WJAPI endpoints call (ported from WJAPP.Modules.Admin.Item, which 014 cannot reach).
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using static GALTEVIO.Framework.DataManager;

namespace MELVOTRO.Modules.Admin.Purchasing
{
    /// <summary>
    /// Serves list, single-record and batch save or delete requests for company items, where
    /// ItemType values 0 to 3 select purchase, print, broadcast or expense items. Each public
    /// method starts with initRequest and returns the shared response at once if it fails.
    /// loadItems and updateItem then check rights before any database call. updateItem gives the
    /// "lines" batch to updateDM, with updateItemLine for inserts and updates and deleteItemLine
    /// for deletions, and puts the returned key map in response. Every stored procedure call goes
    /// through the shared d, so each method clears its parameters first.
    /// </summary>
    public class Item : GALTEVIO.Framework.RemoteObjectHandler
    {
        /// <summary>
        /// These numbers are the ItemType values the client sends and sptItemGetList receives, and
        /// loadItems casts them to long to compare them.
        /// </summary>
        public enum ItemType
        {
            PurchaseItem = 0,
            PrintItem = 1,
            BroadcastItem = 2,
            ExpenseItem = 3
        }

        public ASObject loadItems(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!checkAccess("", 0, "adminsetup_purchasing,adminsetup_media"))
                return setResponseAccessDenied();

            // A missing or blank ItemType becomes -1, which matches no case below, so the caller
            // gets access denied instead of a list. For example, ItemType 2 selects
            // broadcastItemsSetup.
            long itemTypeValue = u.OverrideBlank(parms["ItemType"], -1L);
            const string userSettingsSection = "adminUserSettings";
            const string userSettingsKeyList = "RestrictToGLCompany,UseDepartment,UseClass,AvalaraEnabled";

            // Every case packages the same user settings keys and differs only in the setup name.
            // The default branch returns before any query runs.
            switch (itemTypeValue)
            {
                case (long)ItemType.PurchaseItem: packageSetup(data, "", userSettingsSection, userSettingsKeyList, "purchaseItemsSetup"); break;
                case (long)ItemType.PrintItem: packageSetup(data, "", userSettingsSection, userSettingsKeyList, "printItemsSetup"); break;
                case (long)ItemType.BroadcastItem: packageSetup(data, "", userSettingsSection, userSettingsKeyList, "broadcastItemsSetup"); break;
                case (long)ItemType.ExpenseItem: packageSetup(data, "", userSettingsSection, userSettingsKeyList, "expenseItemsSetup"); break;
                default: return setResponseAccessDenied();
            }

            // Clears parameters left on d by earlier calls, so the list procedure gets only the
            // two parameters below.
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@ItemType", itemTypeValue);
            addTable(d.ExecuteDataTable("sptItemGetList"), "list");
            return response;
        }

        public ASObject updateItem(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("adminsetup_purchasing,adminsetup_media"))
                return setResponseAccessDenied();

            // insert is passed by ref and starts as updateItemLine, the same method used for
            // updates, so new and existing rows go through one stored procedure.
            UpdateMethodCall insert = updateItemLine;
            response["keyMap"] = updateDM((ASObject)parms["lines"], "lines", "ItemKey", ref insert, updateItemLine, deleteItemLine);
            return setResponse();
        }

        private long updateItemLine(ASObject dataItem)
        {
            try
            {
                d.RemoveParameters();
                // A blank ItemKey is sent as 0.
                d.AddParameter("@ItemKey", SqlDbType.Int, u.OverrideBlank(dataItem["ItemKey"], 0L));
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey);
                d.AddParameter("@ItemType", SqlDbType.Int, 16, u.DBValue(dataItem["ItemType"]));
                d.AddParameter("@ItemID", u.DBValue(dataItem["ItemID"]));
                d.AddParameter("@ItemName", u.DBValue(dataItem["ItemName"]));
                d.AddParameter("@UnitCost", SqlDbType.Money, u.DBValue(dataItem["UnitCost"]));
                d.AddParameter("@UnitRate", SqlDbType.Money, u.DBValue(dataItem["UnitRate"]));
                d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(dataItem["Markup"]), 24, 4);
                d.AddParameter("@UnitDescription", u.DBValue(dataItem["UnitDescription"]));
                d.AddParameter("@StandardDescription", u.DBValue(dataItem["StandardDescription"]));
                d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(dataItem["WorkTypeKey"]));
                d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(dataItem["DepartmentKey"]));
                d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem["ExpenseAccountKey"]));
                d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, u.DBValue(dataItem["SalesAccountKey"]));
                d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(dataItem["ClassKey"]));
                d.AddParameter("@QuantityOnHand", SqlDbType.Decimal, 16, u.DBValue(dataItem["QuantityOnHand"]), 24, 4);
                d.AddParameter("@Active", SqlDbType.SmallInt, u.DBValue(dataItem["Active"]));
                d.AddParameter("@Taxable", SqlDbType.SmallInt, u.DBValue(dataItem["Taxable"]));
                d.AddParameter("@Taxable2", SqlDbType.SmallInt, u.DBValue(dataItem["Taxable2"]));
                d.AddParameter("@UseUnitRate", SqlDbType.SmallInt, u.DBValue(dataItem["UseUnitRate"]));
                d.AddParameter("@CalcAsArea", SqlDbType.SmallInt, u.DBValue(dataItem["CalcAsArea"]));
                d.AddParameter("@ConversionMultiplier", SqlDbType.Decimal, 16, u.DBValue(dataItem["ConversionMultiplier"]), 24, 4);
                d.AddParameter("@MinAmount", SqlDbType.Money, u.DBValue(dataItem["MinAmount"]));
                d.AddParameter("@UseDescription", SqlDbType.SmallInt, u.DBValue(dataItem["UseDescription"]));
                d.AddParameter("@AvalaraTaxCodeKey", u.DBValue(dataItem["AvalaraTaxCodeKey"]));
                // @UseMarkup is added only when the row has that key, so a row without it sends no
                // such parameter at all.
                if (dataItem.ContainsKey("UseMarkup"))
                    d.AddParameter("@UseMarkup", u.DBValue(dataItem["UseMarkup"]));

                d.ExecNonQuery("sptItemUpdate");
                // The procedure's return value is taken as the item key. When it is -1 an error is
                // recorded against the incoming ItemKey, but the code carries on, so -1 is still
                // used below and returned.
                long itemKey = d.ReturnValue;
                if (itemKey == -1)
                    appendError(d.ReturnValue.ToString(), "row", Convert.ToString(dataItem["ItemKey"]), "adminItemUpdate");

                // Company access rights for a purchase item
                if (dataItem.ContainsKey("GLCompanyKeys") && dataItem["GLCompanyKeys"] != null)
                    updateChildEntityTable("tGLCompanyAccess", "tItem", itemKey, "GLCompanyKey", Convert.ToString(dataItem["GLCompanyKeys"]));

                // Each call overwrites this entry, so for a batch it holds the key of the last
                // processed row.
                response["ItemKey"] = itemKey;
                return itemKey;
            }
            catch (Exception ex)
            {
                // Any exception here, including one from updateChildEntityTable, is reported by
                // its message only, and the row returns -1 instead of throwing into updateDM.
                appendError(ex.Message);
                return -1;
            }
        }

        private void deleteItemLine(ASObject dataItem)
        {
            // With no try here, a missing or non-numeric ItemKey makes Convert.ToInt64 throw to
            // the caller.
            long itemKey = Convert.ToInt64(dataItem["ItemKey"]);
            d.RemoveParameters();
            d.AddParameter("@ItemKey", itemKey);
            d.ExecNonQuery("sptItemDelete");
            // Only a negative return value counts as a failed delete.
            if (d.ReturnValue < 0)
                appendError(d.ReturnValue.ToString(), "row", itemKey.ToString(), "adminItemDelete");
        }

        public ASObject getData(ASObject request)
        {
            if (!initRequest(request))
                return response;

            d.RemoveParameters();
            // Both ItemKey and ItemID are always sent, and a blank ItemKey becomes 0.
            d.AddParameter("@ItemKey", u.OverrideBlank(parms["ItemKey"], 0L));
            d.AddParameter("@ItemID", u.OverrideBlank(parms["ItemID"]));
            d.AddParameter("@CompanyKey", companyKey);
            // The result is returned under the name "table", while loadItems uses "list".
            addTable(d.ExecuteDataTable("sptItemGet"), "table");
            return setResponse();
        }
    }
}
