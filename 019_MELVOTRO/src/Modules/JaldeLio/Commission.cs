/*
 * Serves the commission payment screens: each public handler initialises the request, checks a
 * right, calls one or more stored procedures through the shared data helper d, and returns the
 * collected data through setResponse. addPayment creates a batch and sweeps in unpaid commissions.
 * updateBatch edits a batch, addUnpaid extends it and removeDetail trims it, while loadDashboard
 * and loadBatch list batches for a year via getBatch. Because d keeps its parameter list between
 * calls, each procedure call is preceded by RemoveParameters unless the earlier parameters are
 * meant to be reused. commitInvoice loads an invoice and, when it carries a sales-tax transaction
 * ID, posts it to AvaTax and records the commit date.
 */
using System;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using System.Collections;
using System.Data;

/*
 * Supported Actions
 * 
 * commission.dashboard.load
 *      - Loads commission and payment dashboard
 * 
 * commission.batch.load
 *      - Loads the commission payment batches for a year
 *      - Fields:
 *          batchKey - year, defaults to the current year
 * 
 * commission.batch.update
 *      - Updates the commission payment transaction
 *      - Fields:
 *          AffiliatePaymentKey
 *          CheckNumber
 *          PaymentDate
 * 
 * commission.payment.add
 *      - Adds a commission batch
 *      - Fields:
 *          none
 * 
 * commission.payment.load
 *      - Loads a particular payment
 *      - Fields:
 *          AffiliatePaymentKey
 *          
 * commission.unpaid.add
 *      - Adds all unpaid commissions to the current payment
 *      - Fields:
 *          AffiliatePaymentKey
 * 
 * commission.commitInvoice
 *      - commits the invoice to AvaTax system for taxing purpose
 *      - Fields:
 *          invoice
 *          
 * commission.detail.remove
 *      - Removes an invoice from a commission batch
 *      - Fields:
 *          AffiliatePaymentKey
 *          InvoiceKey
 *
 */

namespace MELVOTRO.Modules.JaldeLio
{
    public class Commission : RemoteObjectHandler
    {
        /// <summary>
        /// Loads the batch list for the current calendar year and passes the edit and delete right
        /// names to packageSetup; unlike loadBatch it never reads the year from the request.
        /// </summary>
        public ASObject loadDashboard(ASObject request)
        {
            // When initRequest returns false, response already holds the failure and is returned
            // as is; the same guard opens every handler in this class.
            if (!initRequest(request, true)) { return response; }
            if (!hasRight("bill_commissions")) { return setResponseAccessDenied(); }

            packageSetup(data, "", "bill_commissionsedit,bill_commissionsdelete");

            getBatch(System.DateTime.Now.Year);

            return setResponse();
        }
        
        public ASObject loadBatch(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }
            if (!hasRight("bill_commissions")) { return setResponseAccessDenied(); }

            // A blank batchKey falls back to the current year, so a request with no fields returns
            // the same batch list as the dashboard.
            getBatch(u.OverrideBlank(parms["batchKey"], (long)System.DateTime.Now.Year));

            return setResponse();
        }

        /// <summary>
        /// Clears any earlier parameters, then fills the "batches" table with the payment batches
        /// for the given year.
        /// </summary>
        private void getBatch(long year)
        {
            d.RemoveParameters();

            d.AddParameter("@Year", year);

            addTable(d.ExecuteDataTable("sptAffiliatePaymentGetList"), "batches");
        }

        public ASObject addPayment(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }
            if (!hasRight("bill_commissions")) { return setResponseAccessDenied(); }

            // Create the batch ------------------------------------------------
            d.RemoveParameters();

            // The batch is inserted with no affiliate and no check number; the check number is set
            // later through updateBatch.
            d.AddParameter("@AffiliateKey", SqlDbType.Int, 16, DBNull.Value);
            d.AddParameter("@CheckNumber", SqlDbType.VarChar, 50, DBNull.Value);
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
            d.ExecNonQuery("sptAffiliatePaymentInsert");
            // The new key goes into data, so it is returned to the caller and also feeds the next
            // procedure call.
            data["AffiliatePaymentKey"] = d.GetParameterValue("@oIdentity");

            // Add all unpaid commissions to this batch ------------------------
            d.RemoveParameters();

            // Same procedure that addUnpaid runs, so a new batch starts with the unpaid
            // commissions already attached.
            d.AddParameter("@AffiliatePaymentKey", data["AffiliatePaymentKey"]);
            d.ExecNonQuery("sptAffiliatePaymentAddUnselected");

            return setResponse();
        }

       
        public ASObject loadPayment(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }
            if (!hasRight("bill_commissions")) { return setResponseAccessDenied(); }

            packageSetup(data, "", "bill_commissionsedit,bill_commissionsdelete,bill_invoicing");

            d.RemoveParameters();
            d.AddParameter("@AffiliatePaymentKey", parms["AffiliatePaymentKey"]);
            addTable(d.ExecuteDataTable("sptAffiliatePaymentDetailGetList"), "payments");

            // Parameters are not cleared before this call, so the @AffiliatePaymentKey added for
            // the detail list is reused to fetch the payment header.
            data["payment"] = d.ExecuteASObject("sptAffiliatePaymentGet");

            return setResponse();
        }

        public ASObject updateBatch(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }
            if (!hasRight("bill_commissions")) { return setResponseAccessDenied(); }

            d.RemoveParameters();

            d.AddParameter("@AffiliatePaymentKey", SqlDbType.Int, 16, parms["AffiliatePaymentKey"]);
            // AffiliateKey is always sent as null, matching the value used when the batch was
            // inserted.
            d.AddParameter("@AffiliateKey", SqlDbType.Int, 16, DBNull.Value);
            d.AddParameter("@CheckNumber", SqlDbType.VarChar, 50, u.DBValue(parms["CheckNumber"]));
            d.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, u.DBValue(parms["PaymentDate"]));
            
            d.ExecNonQuery("sptAffiliatePaymentUpdate");

            return setResponse();
        }

        /// <summary>
        /// Adds Unpaid commissions to the current batch
        /// </summary>
        /// <param name="request"></param>
        /// <returns></returns>
        public ASObject addUnpaid(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }
            if (!hasRight("bill_commissions")) { return setResponseAccessDenied(); }

            // Add all unpaid commissions to this batch ------------------------
            d.RemoveParameters();

            // Same procedure addPayment runs right after creating a batch, here applied to an
            // existing batch key taken from the request.
            d.AddParameter("@AffiliatePaymentKey", parms["AffiliatePaymentKey"]);
            d.ExecNonQuery("sptAffiliatePaymentAddUnselected");

            return setResponse();
        }

        public ASObject removeDetail(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }
            // Holding either the edit right or the delete right is enough to remove an invoice
            // from a batch.
            if (!hasRight("bill_commissionsedit") && !hasRight("bill_commissionsdelete")) { return setResponseAccessDenied(); }

            d.RemoveParameters();
            // Blank keys become 0 rather than null, so the delete procedure always receives
            // numeric keys.
            d.AddParameter("@AffiliatePaymentKey", u.OverrideBlank(parms["AffiliatePaymentKey"], 0L));
            d.AddParameter("@InvoiceKey", u.OverrideBlank(parms["InvoiceKey"], 0L));
            d.ExecNonQuery("sptAffiliatePaymentDetailDelete");

            return setResponse();
        }



        public ASObject commitInvoice(ASObject request)
        {
            if (!initRequest(request, true)) { return response; }

            // Package setup runs only when the loaded flag is not set, and it happens before the
            // invoicing edit right is checked.
            if (!loaded("loaded"))
                packageSetup(data);
            if (!hasRight("bill_invoicingedit")) { return setResponseAccessDenied(); }
            ASObject invoice = (ASObject)parms["invoice"];

            d.RemoveParameters();
            // The key is read under either capitalisation, InvoiceKey first; if neither is present
            // an empty string is sent.
            d.AddParameter("@InvoiceKey", u.OverrideNull(invoice["InvoiceKey"], u.OverrideNull(invoice["invoiceKey"],"")));
            data["invoiceHeader"] = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"),false);

            // Parameters are not cleared, so the line list uses the same @InvoiceKey as the header
            // lookup.
            ArrayList invoiceLines = d.ExecuteArrayList("sptInvoiceLineGetList");
            data["invoiceLines"] = invoiceLines.ToArray();

            AvalaraAvaTax AvaTax = new AvalaraAvaTax();
            AvaTaxResponse aResposne = new AvaTaxResponse(null);
            // AvaTax is contacted only when SalesTaxTransactionID converts to a non-empty string;
            // otherwise the method just returns the loaded header and lines.
            if (Convert.ToString(invoice["SalesTaxTransactionID"]) != "")
            {
                aResposne = AvaTax.createSalesTaxTransaction(response, true);
                // On an AvaTax error the message is appended and the document date is left
                // unchanged; the response is still returned through setResponse.
                if (aResposne.hasError)
                {
                    appendError(aResposne.errorMessage, "row");
                }
                else
                {
                    d.RemoveParameters();
                    d.AddParameter("@InvoiceKey", u.OverrideNull(invoice["InvoiceKey"], u.OverrideNull(invoice["invoiceKey"],""))); 
                    // On success the invoice's document date is updated from CommissionBatchDate,
                    // with the current user and a component tag recorded for the change.
                    d.AddParameter("@CommissionBatchDate", invoice["CommissionBatchDate"]);
                    d.AddParameter("@UserKey", userKey);
                    d.AddParameter("@UpdatedByComponent", "jaldelio.commission.edit - commitInvoice - sptInvoiceUpdateDocDateOnCommit");
                    d.ExecNonQuery("sptInvoiceUpdateDocDateOnCommit");
                }
            }
           
             return setResponse();
        }

        /// <summary>
        /// Writes a timestamped message to the commission log, except on localhost.
        /// </summary>
        /// <param name="msg"></param>
        private void LogMessage(string msg)
        {
            // The localhost check is a substring match on PublicSiteAddress; a non-blank
            // CommissionLogFile setting replaces the default log path.
            String baseUrl = u.GetAppSetting("PublicSiteAddress");
            if (baseUrl.Contains("localhost"))
            {
                return;
            }
            else
                WriteToFile(u.OverrideBlank(u.GetAppSetting("CommissionLogFile"), "D:\\Websites\\Admin Plat\\platinum\\jaldelio\\logs\\commission.wjlog"), System.DateTime.Now.ToString() + " " + msg, true); 
        }

        /// <summary>
        /// With bAppend true the text is added to the end of the file followed by a line break;
        /// with false the file is overwritten and the text is written without one.
        /// </summary>
        private void WriteToFile(string sPath, string sText, bool bAppend = false)
        {
            System.IO.StreamWriter oStream;

            oStream = new System.IO.StreamWriter(sPath, bAppend);
            if (bAppend)
            {
                oStream.WriteLine(sText);
            }
            else
            {
                oStream.Write(sText);
            }
            oStream.Close();
        }
    }
}
