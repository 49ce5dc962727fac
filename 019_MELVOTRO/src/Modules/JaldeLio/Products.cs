/*
 * Admin-only remote calls that list products and apply a batch of product edits. updateData wraps
 * the client's lines object in a DataManager and hands updateDM the key column ProductKey plus
 * three callbacks: insertProduct for new rows, updateProduct for changed rows and deleteProduct
 * for removed rows. updateDM's result goes back as keyMap. Each callback binds the row's fields as
 * parameters, calls the matching stored procedure and reports failure through appendError after a
 * negative ReturnValue. Each callback also stamps userKey, companyKey and a fixed component label
 * on its call.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.JaldeLio
{
    public class Products : TransactionEntryBase
    {
        public ASObject loadProducts(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            d.RemoveParameters();
            // Product rows go back under the table name list.
            addTable(d.ExecuteDataTable("sptProductGetList"), "list");

            return setResponse();
        }

        public override ASObject updateData(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            // parms must hold a lines entry that casts to ASObject; otherwise this cast throws
            // before any row is handled.
            DataManager dm = new DataManager((ASObject)parms["lines"]);
            // The insert callback is passed by ref as an UpdateMethodCall delegate, while the
            // update and delete callbacks go as plain method groups.
            DataManager.UpdateMethodCall ueocm = new DataManager.UpdateMethodCall(insertProduct);
            response["keyMap"] = updateDM(dm, "lines", "ProductKey", ref ueocm, updateProduct, deleteProduct);

            return setResponse();
        }

        public override ASObject deleteData(ASObject request)
        {
            return setResponse();
        }

        /// <summary>
        /// Returns 0 on success and -1 only when a call throws. A negative ReturnValue from
        /// sptProductUpdate adds an error but still returns 0, so the caller sees no failure code
        /// in that case.
        /// </summary>
        private long updateProduct(ASObject item)
        {
            try
            {
                d.RemoveParameters();
                d.AddParameter("@ProductKey", u.OverrideBlank(item["ProductKey"], 0, ""));
                d.AddParameter("@ProductCode", SqlDbType.VarChar, 10, u.DBValue(item["ProductCode"]));
                d.AddParameter("@ProductDesc", SqlDbType.VarChar, 100, u.DBValue(item["Description"]));
                d.AddParameter("@InvoiceLineText", SqlDbType.VarChar, 200, u.DBValue(item["InvoiceLineText"]));
                d.AddParameter("@DefaultAmount", u.DBValue(item["DefaultAmount"]));
                d.AddParameter("@CM_CommissionPercentage", u.DBValue(item["CM_CommissionPercentage"]));
                d.AddParameter("@SL_CommissionPercentage", u.DBValue(item["SL_CommissionPercentage"]));
                d.AddParameter("@ExternalProductCode", SqlDbType.VarChar, 8, u.DBValue(item["ExternalProductCode"]));
                d.AddParameter("@ExternalDescription", SqlDbType.VarChar, 200, u.DBValue(item["ExternalDescription"]));
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item["Active"], 0, ""));
                d.AddParameter("@Comments", SqlDbType.VarChar, 500, u.DBValue(item["Comments"]));
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@CompanyKey", companyKey);
                // The label names this module, the method and the procedure it calls; insert and
                // delete follow the same pattern.
                d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.products.edit - updateProduct - sptProductUpdate");
                d.ExecNonQuery("sptProductUpdate");
                long r = d.ReturnValue;
                if (r < 0)
                    appendError("Error updating this record.", "row", "", "adminUpdateProducts");
            }
            catch (Exception ex)
            {
                appendError(ex.Message, "row", "", "");
                return -1;
            }

            return 0;
        }
        /// <summary>
        /// Returns sptProductInsert's ReturnValue unchanged, so updateDM receives the procedure's
        /// own number. A return of -1 records error code -1000 with the row's ProductCode as
        /// context. For example, -1 for code ABC adds -1000 tagged ABC and returns -1, while -2
        /// returns -2 with no error added. Unlike updateProduct, this method has no try block, so
        /// exceptions propagate to the caller.
        /// </summary>
        private long insertProduct(ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@ProductCode", SqlDbType.VarChar, 10, u.DBValue(item["ProductCode"]));
            d.AddParameter("@ProductDesc", SqlDbType.VarChar, 100, u.DBValue(item["Description"]));
            d.AddParameter("@InvoiceLineText", SqlDbType.VarChar, 200, u.DBValue(item["InvoiceLineText"]));
            d.AddParameter("@DefaultAmount", u.DBValue(item["DefaultAmount"]));
            d.AddParameter("@CM_CommissionPercentage", u.DBValue(item["CM_CommissionPercentage"]));
            d.AddParameter("@SL_CommissionPercentage", u.DBValue(item["SL_CommissionPercentage"]));
            d.AddParameter("@ExternalProductCode", SqlDbType.VarChar, 8, u.DBValue(item["ExternalProductCode"]));
            d.AddParameter("@ExternalDescription", SqlDbType.VarChar, 200, u.DBValue(item["ExternalDescription"]));
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item["Active"], 0, ""));
            d.AddParameter("@Comments", SqlDbType.VarChar, 500, u.DBValue(item["Comments"]));
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.products.edit - insertProduct - sptProductInsert");
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
            d.ExecNonQuery("sptProductInsert");

            long l = d.ReturnValue;
            if (l < 0)
                switch (l)
                {
                    case -1:
                        appendError("-1000", "row", Convert.ToString(item["ProductCode"]), "adminInsertProducts");
                        break;
                    default:
                        break;
                }

            return l;
        }

        /// <summary>
        /// Unlike the other callbacks, this one is public and returns nothing. Failure shows only
        /// through appendError when ReturnValue is negative, with ProductKey as the context value
        /// and a message saying the code is tied to an existing invoice.
        /// </summary>
        public void deleteProduct(ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@ProductKey", item["ProductKey"]);
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.products.edit - deleteProduct - sptProductDelete");
            d.AddParameter("@ProductCode", SqlDbType.VarChar, 10, u.DBValue(item["ProductCode"]));
            d.AddParameter("@CompanyKey", companyKey);
            d.ExecNonQuery("sptProductDelete");
            if (d.ReturnValue<0)
                appendError("Product code cannot be deleted as it is currently tied to an existing invoice", "row", Convert.ToString(item["ProductKey"]), "adminDeleteProducts");
                
        }
    }

}
