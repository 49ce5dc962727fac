/*
 * Maintains two company lookup lists that need the adminsetup_purchasing right: purchase order
 * types and payment types. Each list has a load method, which returns the company's rows under the
 * name list. Each also has an update method that passes the client's lines to the inherited
 * updateDM with three callbacks: an insert method given as the ref delegate, an update method and
 * a delete method. Inserts return the new key read from an @oIdentity output parameter, while
 * updates return the procedure's return value. Parameters are declared with explicit SqlDbType
 * types, and every line method starts by calling RemoveParameters, because d is reused from call
 * to call.
 */
#region

using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using static GALTEVIO.Framework.DataManager;

// Import functions from framework

#endregion

namespace MELVOTRO.Modules.Admin.Purchasing
{
    public class Purchasing : GALTEVIO.Framework.RemoteObjectHandler
    {
        public ASObject loadPurchaseOrderTypes(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_purchasing")) return setResponseAccessDenied();
            packageSetup(data, "", "adminsetup_purchasing", "", "purchaseOrderTypesSetup");

            //bring in each detail line
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            // @Active is sent as DBNull, leaving any active-state filter to the list procedure.
            d.AddParameter("@Active", DBNull.Value);
            addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "list");


            return setResponse();
        }


        public ASObject updatePurchaseOrderType(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!hasRight("adminsetup_purchasing", true))
                return setResponseAccessDenied();

            // The ref delegate here is the insert method, unlike the media screens, so new lines
            // reach sptPurchaseOrderTypeInsert rather than the update procedure.
            UpdateMethodCall uc = insertPurchaseOrderTypeLine;
            response["keyMap"] = updateDM(
                (ASObject) parms["lines"],
                "lines",
                "PurchaseOrderTypeKey", ref uc,
                updatePurchaseOrderTypeLine,
                deletePurchaseOrderTypeLine);

            return setResponse();
        }


        private long insertPurchaseOrderTypeLine(ASObject dataItem)
        {
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey);
            d.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar, u.DBValue(dataItem["PurchaseOrderTypeName"]));
            d.AddParameter("@Description", SqlDbType.VarChar, u.DBValue(dataItem["Description"]));
            d.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, u.DBValue(dataItem["HeaderFieldSetKey"]));
            d.AddParameter("@DetailFieldSetKey", SqlDbType.Int, u.DBValue(dataItem["DetailFieldSetKey"]));
            d.AddParameter("@StandardHeaderTextKey", SqlDbType.Int, u.DBValue(dataItem["StandardHeaderTextKey"]));
            d.AddParameter("@StandardFooterTextKey", SqlDbType.Int, u.DBValue(dataItem["StandardFooterTextKey"]));
            // Active is taken from the line as sent, not through DBValue, and typed as TinyInt.
            d.AddParameter("@Active", SqlDbType.TinyInt, dataItem["Active"]);

            // Markup type and the subject, quantity, unit cost and six user date labels are not
            // read from the line. They are always sent as 0 and empty strings.
            d.AddParameter("@MarkupType", SqlDbType.SmallInt, 0);
            d.AddParameter("@SubjectLabel", SqlDbType.VarChar, "");
            d.AddParameter("@QtyLabel", SqlDbType.VarChar, "");
            d.AddParameter("@UnitCostLabel", SqlDbType.VarChar, "");
            d.AddParameter("@UserDate1Label", SqlDbType.VarChar, "");
            d.AddParameter("@UserDate2Label", SqlDbType.VarChar, "");
            d.AddParameter("@UserDate3Label", SqlDbType.VarChar, "");
            d.AddParameter("@UserDate4Label", SqlDbType.VarChar, "");
            d.AddParameter("@UserDate5Label", SqlDbType.VarChar, "");
            d.AddParameter("@UserDate6Label", SqlDbType.VarChar, "");

            // The output parameter is registered before execution so GetIdentity can read the new
            // key afterwards.
            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("sptPurchaseOrderTypeInsert");
            long pIdentity = d.GetIdentity("@oIdentity");
            // The return value is checked only when ErrorCount is zero. The identity is returned
            // whether or not an error was appended.
            if (Convert.ToInt32(d.ErrorCount) == 0)
                if (d.ReturnValue < 0)
                    appendError(d.ReturnValue.ToString(), "row",
                        Convert.ToString(dataItem["PurchaseOrderTypeKey"]),
                        "adminPurchaseOrderTypeUpdate");
            return pIdentity;
        }

        private long updatePurchaseOrderTypeLine(ASObject dataItem)
        {
            // The key uses OverrideBlank with 0 as the fallback, so a blank key is still sent.
            var pk = u.OverrideBlank(dataItem["PurchaseOrderTypeKey"], 0, "");
            try
            {
                d.RemoveParameters();
                d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, pk);
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey);
                d.AddParameter("@PurchaseOrderTypeName", SqlDbType.VarChar,
                    u.DBValue(dataItem["PurchaseOrderTypeName"]));
                d.AddParameter("@Description", SqlDbType.VarChar, u.DBValue(dataItem["Description"]));
                d.AddParameter("@HeaderFieldSetKey", SqlDbType.Int, u.DBValue(dataItem["HeaderFieldSetKey"]));
                d.AddParameter("@DetailFieldSetKey", SqlDbType.Int, u.DBValue(dataItem["DetailFieldSetKey"]));
                d.AddParameter("@StandardHeaderTextKey", SqlDbType.Int,
                    u.DBValue(dataItem["StandardHeaderTextKey"]));
                d.AddParameter("@StandardFooterTextKey", SqlDbType.Int,
                    u.DBValue(dataItem["StandardFooterTextKey"]));
                // As in the insert, Active is passed unchanged and typed as TinyInt.
                d.AddParameter("@Active", SqlDbType.TinyInt, dataItem["Active"]);

                // The same fixed values as the insert are sent, so an update also resets these
                // columns.
                d.AddParameter("@MarkupType", SqlDbType.SmallInt, 0);
                d.AddParameter("@SubjectLabel", SqlDbType.VarChar, "");
                d.AddParameter("@QtyLabel", SqlDbType.VarChar, "");
                d.AddParameter("@UnitCostLabel", SqlDbType.VarChar, "");
                d.AddParameter("@UserDate1Label", SqlDbType.VarChar, "");
                d.AddParameter("@UserDate2Label", SqlDbType.VarChar, "");
                d.AddParameter("@UserDate3Label", SqlDbType.VarChar, "");
                d.AddParameter("@UserDate4Label", SqlDbType.VarChar, "");
                d.AddParameter("@UserDate5Label", SqlDbType.VarChar, "");
                d.AddParameter("@UserDate6Label", SqlDbType.VarChar, "");

                d.ExecNonQuery("sptPurchaseOrderTypeUpdate");


            // The procedure's return value is passed back to updateDM unchanged.
            var ret = d.ReturnValue;

                // Any negative return is reported with the fixed code -1 against this row's key.
                if (d.ReturnValue<0)
                    appendError("-1", "row",
                        pk.ToString(),
                        "adminPurchaseOrderTypeUpdate");
                return ret;
            }
            catch (Exception ex)
            {
                // An exception message becomes a row error, and -1 is returned.
                appendError(ex.Message, "row", "", "");
                return -1;
            }
        }

        private void deletePurchaseOrderTypeLine(ASObject dataItem)
        {
            var pk = u.OverrideBlank(dataItem["PurchaseOrderTypeKey"], 0, "");
            d.RemoveParameters();
            d.AddParameter("@PurchaseOrderTypeKey", pk, 0, 0);
            d.ExecNonQuery("sptPurchaseOrderTypeDelete");
            // Return codes -1 and -2 map to error codes -101 and -102 and are reported against the
            // line's ItemKey field. Other non-zero codes add no error.
            if (d.ReturnValue != 0)
                switch (d.ReturnValue)
                {
                    case -1:
                        appendError("-101", "row", Convert.ToString(dataItem["ItemKey"]),
                            "adminPurchaseOrderTypeUpdate");
                        break;
                    case -2:
                        appendError("-102", "row", Convert.ToString(dataItem["ItemKey"]),
                            "adminPurchaseOrderTypeUpdate");
                        break;
                }
        }


        //PAYMENT TYPE
        public ASObject loadPaymentTypes(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_purchasing")) return setResponseAccessDenied();
            // This setup is registered under paymentTypesSetup. The rows below go out under list,
            // as with purchase order types.
            packageSetup(data, "", "adminsetup_purchasing", "", "paymentTypesSetup");

            //bring in each detail line
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            addTable(d.ExecuteDataTable("sptPaymentTypeGetList"), "list");


            return setResponse();
        }


        public ASObject updatePaymentType(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!hasRight("adminsetup_purchasing", true))
                return setResponseAccessDenied();

            // Payment types follow the same pattern: the insert method is the ref delegate, and
            // updates and deletes have their own callbacks.
            UpdateMethodCall uc = insertPaymentTypeLine;
            response["keyMap"] = updateDM(
                (ASObject) parms["lines"],
                "lines",
                "PaymentTypeKey", ref uc,
                updatePaymentTypeLine,
                deletePaymentTypeLine);

            return setResponse();
        }


        private long insertPaymentTypeLine(ASObject dataItem)
        {
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey);
            // Every client field goes through DBValue here, including Active, which is typed
            // VarChar.
            d.AddParameter("@PaymentType", SqlDbType.Int, u.DBValue(dataItem["PaymentType"]));
            d.AddParameter("@PaymentTypeName", SqlDbType.VarChar, u.DBValue(dataItem["PaymentTypeName"]));
            d.AddParameter("@Prefix", SqlDbType.VarChar, u.DBValue(dataItem["Prefix"]));
            d.AddParameter("@Active", SqlDbType.VarChar, u.DBValue(dataItem["Active"]));

            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("sptPaymentTypeInsert");
            // The new payment type key comes back through the same @oIdentity output mechanism as
            // the purchase order type insert.
            long pIdentity = d.GetIdentity("@oIdentity");
            // A negative return is reported only when ErrorCount is zero, using the line's
            // PaymentKey field.
            if (Convert.ToInt32(d.ErrorCount) == 0)
                if (d.ReturnValue < 0)
                    appendError(d.ReturnValue.ToString(), "row",
                        Convert.ToString(dataItem["PaymentKey"]),
                        "adminPurchaseOrderTypeUpdate");
            return pIdentity;
        }

        private long updatePaymentTypeLine(ASObject dataItem)
        {
            var pk = u.OverrideBlank(dataItem["PaymentTypeKey"], 0, "");
            try
            {
                d.RemoveParameters();
                d.AddParameter("@PaymentTypeKey", SqlDbType.Int, pk);
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey);
                d.AddParameter("@PaymentType", SqlDbType.Int, u.DBValue(dataItem["PaymentType"]));
                d.AddParameter("@PaymentTypeName", SqlDbType.VarChar, u.DBValue(dataItem["PaymentTypeName"]));
                d.AddParameter("@Prefix", SqlDbType.VarChar, u.DBValue(dataItem["Prefix"]));
                d.AddParameter("@Active", SqlDbType.VarChar, u.DBValue(dataItem["Active"]));


                d.ExecNonQuery("sptPaymentTypeUpdate");


                var ret = d.ReturnValue;

                // Any negative update result is reported as -1 against the row's key, and the raw
                // value is still returned.
                if (d.ReturnValue<0)
                    appendError("-1", "row",
                        pk.ToString(),
                        "adminPaymentTypeUpdate");
                return ret;
            }
            catch (Exception ex)
            {
                appendError(ex.Message, "row", "", "");
                return -1;
            }
        }

        private void deletePaymentTypeLine(ASObject dataItem)
        {
            var pk = u.OverrideBlank(dataItem["PaymentTypeKey"], 0, "");
            d.RemoveParameters();
            // Unlike the purchase order type delete, the company key is sent along with the row
            // key.
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey);
            d.AddParameter("@PaymentTypeKey", pk, 0, 0);
            d.ExecNonQuery("sptPaymentTypeDelete");
            // Only -1 produces a message, code -101. Other non-zero results add no error.
            if (d.ReturnValue != 0)
                switch (d.ReturnValue)
                {
                    case -1:
                        appendError("-101", "row", Convert.ToString(dataItem["ItemKey"]),
                            "adminPaymentTypeUpdate");
                        break;
                }
        }
    }
}
