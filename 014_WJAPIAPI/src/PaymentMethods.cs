using System;
using System.Windows;
using GALTEVIO.Framework;
using System.Xml.Serialization;
using System.Web;
using MELVOTRO.Framework.CommonObjects;
using System.Collections;
using System.Collections.Generic;
using System.Web.Services;
using com.TheSilentGroup.Fluorine;
using System.Data;
using MELVOTRO.Modules.Admin.Billing;


namespace WJAPI.API
{
    /// <summary>
    /// Exposes payment methods over the API: GET reads them, POST and PUT send batches of request
    /// items through the EDI payment-method import one item at a time, and DELETE removes a single
    /// record. Record keys travel encrypted in both directions, so each handler calls Decrypt on a
    /// key it receives and Encrypt on a key it returns.
    /// </summary>
    public class PaymentMethods : APIBase
    {

        /// <summary>
        /// Stores the route path on the inherited field; nothing else is set up here, since the
        /// request, the company and user keys and the response collections come from APIBase.
        /// </summary>
        public PaymentMethods(String path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {

            // Deletion is off unless the AllowAPIDeletes app setting reads as true; false is
            // passed as the fallback, so a missing setting counts as off.
            bool allowDelete = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            if (!allowDelete)
            {
                // Returns before any data object is built, so nothing is removed when deletes are
                // disabled.
                responseInvalid();
                return;
            }

            // The billing module class has the same simple name as this API class, so the full
            // namespace is needed to pick the module rather than this handler.
            MELVOTRO.Modules.Admin.Billing.PaymentMethods aJobs = new MELVOTRO.Modules.Admin.Billing.PaymentMethods();
            GALTEVIO.Framework.RemoteObjectRequest rrp = new GALTEVIO.Framework.RemoteObjectRequest(this.companyKey, this.userKey);
            ASObject retd = new ASObject();

            try
            {
                // There are three separate ways to get -504: no query string at all, no
                // paymentMethodKey, or an empty paymentMethodKey. All three add the same code and
                // delete nothing.
                if (this.request.QueryString.HasKeys())
                {
                    if (this.request.QueryString["paymentMethodKey"] != null)
                    {
                        if (this.request.QueryString["paymentMethodKey"].Length > 0)
                        {
                            DataManager dm = new DataManager();
                            ArrayList al = new ArrayList();
                            ASObject aso = new ASObject();
                            // The module's delete path expects the row key under CheckMethodKey,
                            // so the decrypted value is stored under that name and not under the
                            // API's paymentMethodKey name.
                            aso["CheckMethodKey"] = Decrypt(this.request.QueryString["paymentMethodKey"]);

                            al.Add(aso);
                            // The delete is sent as a one-row deletedItems change set, wrapped as
                            // the "lines" parameter of updateData, and not through a separate
                            // delete call.
                            dm.deletedItems = al.ToArray();
                            rrp.clearParams();
                            rrp.addParam("lines", dm.toASObject());
                            aJobs.updateData(rrp);
                            retd.Add("message", "Payment Method Deleted.");
                            appendSuccess(retd);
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
                // Any exception, including a key that fails to decrypt, is turned into an error
                // entry instead of being thrown out of the handler.
                appendError("Unknown error: " + ex.Message);
            }
            finally
            {
            }
        }

        /// <summary>
        /// With paymentMethodKey present this returns that one record; without it, the full list.
        /// </summary>
        public override void getHandler()
        {

            GALTEVIO.Framework.RemoteObjectRequest rrp = new GALTEVIO.Framework.RemoteObjectRequest(this.companyKey, this.userKey);
            long batchkey = 0;
            MELVOTRO.Modules.Admin.Billing.PaymentMethods aPaymentMethods = new MELVOTRO.Modules.Admin.Billing.PaymentMethods();
            DataTable rsPaymentMethods = new DataTable();
            try
            {
                // If paymentMethodKey is missing, the handler falls through to the full list. A
                // key that is present but empty adds -504 instead, and an empty table is still
                // returned below.
                if (this.request.QueryString.HasKeys() && this.request.QueryString["paymentMethodKey"] != null)
                {
                    if (this.request.QueryString["paymentMethodKey"] != null)
                    {
                        if (this.request.QueryString["paymentMethodKey"].Length > 0)
                        {
                            // The decrypted key must parse as a 64-bit integer. Otherwise
                            // Convert.ToInt64 throws, and the catch below reports the exception.
                            batchkey = Convert.ToInt64(Decrypt(this.request.QueryString["paymentMethodKey"]));
                            rrp.clearParams();
                            rrp.addParam("paymentMethodKey", batchkey);
                            ASObject retl = aPaymentMethods.getData(rrp);
                            // A single lookup returns its rows under data.table, while the list
                            // call returns them under data.list, so each branch reads its own
                            // path.
                            rsPaymentMethods = (DataTable)((ASObject)((ASObject)retl)["data"])["table"];
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    rrp.clearParams();
                    ASObject retO = aPaymentMethods.loadPaymentMethods(rrp);
                    rsPaymentMethods = (DataTable)((ASObject)((ASObject)retO)["data"])["list"];
                }
                // When isZap is 1, the converted rows are nested inside one more list, giving
                // paymentMethod = [[rows]] instead of [rows]. A missing or blank isZap counts as
                // 0.
                if (u.OverrideBlank(this.request.QueryString["isZap"], 0,"") == 1)
                {
                    ArrayList al = new ArrayList();
                    al.Add(getArrayListFromDataTable(rsPaymentMethods));
                    ((System.Collections.Hashtable)this.data).Add("paymentMethod",al);
                }
                else
                {
                    ((System.Collections.Hashtable)this.data).Add("paymentMethod", getArrayListFromDataTable(rsPaymentMethods));
                }

            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message);
            }
            finally
            {
            }
        }

        public override void postHandler()
        {
           
            EDI edi_utilities = new EDI(EDI.ImportType.PaymentMethods, this.companyKey, this.userKey);
            ASObject result = new ASObject();
            ASObject res = new ASObject();
            ASObject importData = new ASObject();


            // The whole batch is checked before any item is processed. For example, 101 items are
            // all rejected with -500 and Too Many Requests, while exactly 100 items pass.
            if (Convert.ToBoolean(((dynamic)((Hashtable)this.parms)["array"]).Length > 100))
            {
                result.Clear();
                result.Add("error", responseErrors(Convert.ToInt32("-500"),"paymentMethods"));
                appendError(result);
                setupResponse(this.context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }

            // An empty array is rejected with -501 and Bad Request. Because this check comes after
            // the size check, the two errors cannot both be added.
            if (Convert.ToBoolean(((dynamic)((Hashtable)this.parms)["array"]).Length == 0))
            {
                result.Clear();
                result.Add("error", responseErrors(Convert.ToInt32("-501"), "paymentMethods"));
                appendError(result);
                setupResponse(this.context, StatusCodes.BAD_REQUEST);
                return;
            }

            foreach (ASObject item in (System.Collections.IEnumerable)((Hashtable)this.parms)["array"])
            {
                // Fresh result objects are made on every pass, so fields from one item never leak
                // into the next item's response entry.
                result= new ASObject();
                res = new ASObject();
                importData = new ASObject();
                addPaymentMethodFields(importData, item);
                 // Each item goes through the import one at a time. A failed item adds an error
                 // entry and the loop goes on, so one response can mix successes and errors.
                 res = edi_utilities.ProcessData(importData);

                if (((Hashtable)res).ContainsKey("errors")) {
                    ASObject error = new ASObject();
                    // When the failing item has a gridKey, it is copied into the inherited gridKey
                    // field before responseErrors runs, so that field holds this item's value at
                    // that moment.
                    if (u.OverrideBlank(((Hashtable)item)["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(((Hashtable)item)["gridKey"]);
                    }
                    error.Add("error", responseErrors(res, "paymentMethods", StatusCodes.BAD_REQUEST));
                    appendError(error);
                }
                else {

                    if (((Hashtable)res).ContainsKey("PaymentMethodKey")) {
                        // The new record key is encrypted before it is returned, matching the
                        // encrypted keys that GET and DELETE accept.
                        result.Add("paymentMethodKey", Encrypt(Convert.ToString(((Hashtable)res)["PaymentMethodKey"])));
                    }

                    // The success entry echoes the item exactly as it was sent, alongside the
                    // encrypted key.
                    result.Add("data", item);
                    appendSuccess(result);
                }
            }
            

        }

        public override void putHandler()
        {

            EDI edi_utilities = new EDI(EDI.ImportType.PaymentMethods, this.companyKey, this.userKey);
            ASObject result = new ASObject();
            ASObject res = new ASObject();
            ASObject importData = new ASObject();

            // These are the same batch limits as POST: more than 100 items gives -500 and Too Many
            // Requests, and zero items gives -501 and Bad Request. Both checks run before any
            // import.
            if (Convert.ToBoolean(((dynamic)((Hashtable)this.parms)["array"]).Length > 100))
            {
                result.Clear();
                result.Add("error", responseErrors(Convert.ToInt32("-500"), "paymentMethods"));
                appendError(result);
                setupResponse(this.context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }

            if (Convert.ToBoolean(((dynamic)((Hashtable)this.parms)["array"]).Length == 0))
            {
                result.Clear();
                result.Add("error", responseErrors(Convert.ToInt32("-501"), "paymentMethods"));
                appendError(result);
                setupResponse(this.context, StatusCodes.BAD_REQUEST);
                return;
            }

            foreach (ASObject item in (System.Collections.IEnumerable)((Hashtable)this.parms)["array"])
            {
                result = new ASObject();
                res = new ASObject();
                importData = new ASObject();
                addPaymentMethodFields(importData, item);
                // Updates use the same EDI import type and field mapping as POST, with each item
                // processed and reported on its own.
                res = edi_utilities.ProcessData(importData);

                if (((Hashtable)res).ContainsKey("errors")) {
                    ASObject error = new ASObject();
                    if (u.OverrideBlank(((Hashtable)item)["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(((Hashtable)item)["gridKey"]);
                    }
                    error.Add("error", responseErrors(res, "paymentMethods", StatusCodes.BAD_REQUEST));
                    appendError(error);
                }
                else {

                    if (((Hashtable)res).ContainsKey("PaymentMethodKey"))
                    {
                        result.Add("paymentMethodKey", Encrypt(Convert.ToString(((Hashtable)res)["PaymentMethodKey"])));
                    }

                    result.Add("data", item);
                    appendSuccess(result);
                }
                
            }


        }

        /// <summary>
        /// Builds the import record from one request item. The isImport flag is copied first, then
        /// each capitalised import column is paired with the lower-camel request field of the same
        /// name.
        /// </summary>
        private void addPaymentMethodFields(ASObject dest, object src)
        {
            ((Hashtable)dest)["isImport"] = this.isImport;
            this.addField(dest, (ASObject)src, "CheckMethod", "checkMethod", false);
            this.addField(dest, (ASObject)src, "Active", "active", false);
        }

    }
}
