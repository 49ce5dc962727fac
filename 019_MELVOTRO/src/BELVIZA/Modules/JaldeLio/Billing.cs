/*
 * Handles billing requests for batches, invoices, invoice lines, card charges, invoice emails,
 * sales tax and hosted-server activation counts. Each request handler takes an ASObject request,
 * runs initRequest and usually a right check, calls stored procedures or SQL text through the
 * shared data object d, and returns setResponse, with results placed in the data hashtable or
 * added with addTable. Failures are reported through appendError with numeric codes, and many
 * write paths catch exceptions and turn them into such a code. Because d keeps its parameter list
 * between calls, RemoveParameters runs before each new call is built, and a few list reads run
 * with the parameters left over from the call before them. Payments recorded by updateInvoice,
 * BillCreditCard and UpdateACHPaidDate all pass through PostPaymentProcessing, which compares
 * before and after rows and then raises follow-up issues, prepay records, emails and invoice
 * comments.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Xml;
using Chilkat;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Framework.Converters;
using MELVOTRO.Modules.JaldeLio;

namespace BELVIZA.Modules.JaldeLio
{
    /// <summary>
    /// The handlers use initRequest, hasRight, packageSetup, addTable, appendError, setResponse and
    /// the members d, u, parms, data, response, userKey and companyKey, none of which are declared
    /// in this class, so they come from TransactionEntryBase or further up its chain.
    /// </summary>
    public class Billing : GALTEVIO.Framework.TransactionEntryBase
    {
        //////////////////////
        // INVOICE METHODS ///
        //////////////////////

        public ASObject loadDashboard(ASObject request)
        {
            // When initRequest rejects the request, the response it already prepared is returned
            // and no query runs; most handlers below open with this same guard.
            if (!initRequest(request))
                return response;

            packageSetup(data, "", "", "", "", "");
            // DateTime.Now.Year is an int and widens to the long that getBatchList takes.
            getBatchList(DateTime.Now.Year);

            return setResponse();
        }

        /// <summary>
        /// Reloads the batch list for the year in parms["year"]. OverrideBlank supplies the current
        /// year when that value is blank, so an empty year field gives the same list as
        /// loadDashboard.
        /// </summary>
        public ASObject loadBatch(ASObject request)
        {
            if (!initRequest(request))
                return response;

            getBatchList(u.OverrideBlank(parms["year"], (long)DateTime.Now.Year));

            return setResponse();
        }

        private void getBatchList(long year)
        {
            d.RemoveParameters();
            d.AddParameter("@BatchYear", year);
            addTable(
                d.ExecuteDataTable("sptBatchGetList"),
                "batches");
        }

        /// <summary>
        /// Returns a single batch by key. The edit, delete and admin right names are handed to
        /// packageSetup before the batch table is added under the name batch.
        /// </summary>
        public ASObject getBatch(ASObject request)
        {
            if (!initRequest(request))
                return response;

            string sRights = "bill_invoicingedit,bill_invoicingdelete,sys_admin";
            packageSetup(data, "", sRights, "", "", "");

            d.RemoveParameters();
            // The batch key is passed exactly as the client sent it, without DBValue conversion,
            // unlike the write methods below.
            d.AddParameter("@BatchKey", parms["batchKey"]);
            addTable(
                    d.ExecuteDataTable("sptBatchGet"),
                    "batch");

            return setResponse();
        }

        /// <summary>
        /// Saves the editable batch fields from parms["batch"] and needs bill_invoicingedit. A
        /// missing BatchKey goes to the procedure as 0 through DBValue. Any exception inside the
        /// try, including a null batch object failing on its first index, becomes error -100
        /// instead of leaving the method.
        /// </summary>
        public ASObject updateBatch(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject batchObj = (ASObject)parms["batch"];
            try
            {
                d.RemoveParameters();
                // The (long)0 argument gives DBValue a numeric default for the key, while the
                // date, comment and month/year fields below are converted without a default.
                d.AddParameter("@BatchKey", u.DBValue(batchObj["BatchKey"], (long)0));
                d.AddParameter("@BatchDate", u.DBValue(batchObj["BatchDate"]));
                d.AddParameter("@DefaultComment", u.DBValue(batchObj["DefaultComment"]));
                d.AddParameter("@BillingMonth", u.DBValue(batchObj["BillingMonth"]));
                d.AddParameter("@BillingYear", u.DBValue(batchObj["BillingYear"]));

                d.ExecNonQuery("sptBatchUpdate");
            }
            catch (Exception)
            {
                appendError("-100", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        public ASObject addNewBatch(ASObject request)
        {
            long iNewKey = 0;

            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject batchObj = (ASObject)parms["batch"];
            try
            {
                d.RemoveParameters();
                d.AddParameter("@BatchDate", u.DBValue(batchObj["BatchDate"]));
                d.AddParameter("@DefaultComment", u.DBValue(batchObj["DefaultComment"]));
                d.AddParameter("@BillingMonth", u.DBValue(batchObj["BillingMonth"]));
                d.AddParameter("@BillingYear", u.DBValue(batchObj["BillingYear"]));
                // The output parameter must be declared before ExecNonQuery so the procedure has
                // somewhere to write the new identity.
                d.AddParameter("@oIdentity", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Output);

                d.ExecNonQuery("sptBatchInsert");

                // A null output value becomes 0 through OverrideNull.
                iNewKey = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0L);
            }
            catch (Exception)
            {
                appendError("-101", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        /// <summary>
        /// Copies an existing batch through sptBatchCopy, passing the old key, the current user and
        /// a component label, and then reports the new batch key to the client through addIdentity.
        /// </summary>
        public ASObject copyBatch(ASObject request)
        {
            long iNewKey = 0;

            if (!initRequest(request))
                return response;

            try
            {
                ASObject batchObj = (ASObject)parms["batch"];
                d.RemoveParameters();
                // These parameters are typed explicitly with SqlDbType and a size, unlike most
                // calls in this class, which let the data object infer the type from the value.
                d.AddParameter("@OldBatchKey", System.Data.SqlDbType.Int, 16, u.DBValue(batchObj["BatchKey"]));
                d.AddParameter("@UserKey", System.Data.SqlDbType.Int, 16, userKey);
                d.AddParameter("@UpdatedByComponent", System.Data.SqlDbType.VarChar, 200, "Billing.vb - CopyBatch - sptBatchCopy");
                d.AddParameter("@NewBatchKey", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Output);
                d.ExecNonQuery("sptBatchCopy");

                // Return codes are read only when the data object recorded no errors, and
                // ErrorCount is converted to a number for that test. A ReturnValue of -1 maps to
                // -102, any other negative value maps to -103, and zero or above means
                // @NewBatchKey holds the new key.
                if (Convert.ToDouble(d.ErrorCount) == 0)
                {
                    if (d.ReturnValue < 0)
                    {
                        if (d.ReturnValue == -1)
                        {
                            appendError("-102", "row", "", "NJAdmin");
                        }
                        else
                        {
                            appendError("-103", "row", "", "NJAdmin");
                        }
                    }
                    else
                    {
                        iNewKey = Convert.ToInt64(d.GetParameterValue("@NewBatchKey"));
                    }
                }

                // Runs on every path that does not throw, so a failed copy or a copy with data
                // errors reports identity 0.
                addIdentity(iNewKey);
            }
            catch (Exception)
            {
                // Any exception, including a failed conversion of @NewBatchKey, becomes -104.
                appendError("-104", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        /// <summary>
        /// Returns invoice aging for the caller's own companyKey member, not for a company named in
        /// the request.
        /// </summary>
        public ASObject loadInvoiceAging(ASObject request)
        {
            if (!initRequest(request))
                return response;

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            addTable(
                d.ExecuteDataTable("sptInvoiceAgingGet"),
                "invoiceAging");

            return setResponse();
        }

        /// <summary>
        /// Loads one invoice for the edit form. A full load also returns its line items and
        /// activations and stores payment fields in the user's session, while an invoiceOnly load
        /// returns just the header row.
        /// </summary>
        public ASObject loadInvoice(ASObject request)
        {
            // result IType base invoice
            if (!initRequest(request))
                return response;

            // The package setup, with the form state name and the three invoicing right names,
            // runs only while the loaded flag is unset, so later calls from the same form skip it.
            if (!loaded("loaded"))
            {
                packageSetup(data, "InvoiceEditFormState",
                    "bill_invoicing,bill_invoicingedit,bill_invoicingdelete",
                    "", "", "");
            }

            // Viewing needs only bill_invoicing, and this check runs after the setup above.
            if (!hasRight("bill_invoicing"))
                return setResponseAccessDenied();

            bool bInvoiceOnly = false;

            // Invoice Only is set to true when the next or prev arows are pressed
            // The invoice needs to be loaded, and with the next or prev arrow, the line items
            // are not needed, so this is basically a cheat to make it go faster
            bInvoiceOnly = u.OverrideBlank(parms["invoiceOnly"], false);

            d.RemoveParameters();
            d.AddParameter("@InvoiceKey", parms["invoiceKey"]);
            // Reads the header row. The @InvoiceKey added here stays in d, and the two list
            // queries below run with it because they do not clear parameters first.
            DataRow drInvoice = d.ExecuteDataRow("sptInvoiceGet");

            // Card numbers are stored encrypted. When one is present it is decrypted and replaced
            // in the returned row by a fixed mask plus its last four characters, so a number
            // ending 4321 reaches the client as the mask followed by 4321.
            if (u.OverrideBlank(drInvoice["CCNumber"]).ToString().Length > 0)
            {
                string sCCNum = u.Decrypt(drInvoice["CCNumber"].ToString());
                drInvoice["CCNumber"] = "**** **** **** " + sCCNum.Substring(sCCNum.Length - 4);
            }

            if (!bInvoiceOnly)
            {
                // Full loads save the current paid reference and paid date in the user's
                // AppSession, keyed by the user key, with nulls saved as empty strings.
                AppSession objAppSession = new AppSession("user", userKey.ToString());
                objAppSession.setValue("PaidReference", u.OverrideNull(drInvoice["PaidReference"], ""));
                objAppSession.setValue("DatePaid", u.OverrideNull(drInvoice["DatePaid"], ""));
                ((Hashtable)data)["lineitems"] = d.ExecuteDataTable("sptInvoiceLineGetList");
                ((Hashtable)data)["activations"] = d.ExecuteDataTable("sptInvoiceGetActivations");
                // Captures the value data held under invoice before the next line replaces it with
                // the row just read.
                originalInvoiceObj = (ASObject)((Hashtable)data)["invoice"];
            }
            ((Hashtable)data)["invoice"] = u.getASObjectFromDataRow(drInvoice);

            return setResponse();
        }

        /// <summary>
        /// Returns every invoice in the batch named by parms["batchKey"] under the table name
        /// invoices.
        /// </summary>
        public ASObject loadInvoicesForBatch(ASObject request)
        {
            // result IType lAR
            if (!initRequest(request))
                return response;

            // The batch key is passed as sent, with no conversion.
            d.RemoveParameters();
            d.AddParameter("@BatchKey", parms["batchKey"]);
            addTable(
                d.ExecuteDataTable("sptInvoiceGetList"),
                "invoices");

            return setResponse();
        }

        /// <summary>
        /// Saves a full invoice edit and needs bill_invoicingedit. It reads the stored row first,
        /// writes every field through sptInvoiceUpdate, maps negative return codes to client errors
        /// and, on success, runs payment follow-up against the before and after rows. Exceptions
        /// become -113.
        /// </summary>
        public ASObject updateInvoice(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject invoiceObj = (ASObject)parms["invoice"];
            ASObject oldInvoice = null;


            // Get the old version of the data
            if (u.OverrideBlank(invoiceObj["InvoiceKey"], (long)0) > 0)
            {
                d.RemoveParameters();
                d.AddParameter("@InvoiceKey", u.DBValue(invoiceObj["InvoiceKey"], (long)0));
                oldInvoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"));
            }

            try
            {
                d.RemoveParameters();
                // Key and amount fields default to 0 through DBValue with a long default; text and
                // date fields go through DBValue without a default; Emailed and Quote use
                // DBBoolValue.
                d.AddParameter("@InvoiceKey", u.DBValue(invoiceObj["InvoiceKey"], (long)0));
                d.AddParameter("@BatchKey", u.DBValue(invoiceObj["BatchKey"], (long)0));
                d.AddParameter("@CompanyKey", u.DBValue(invoiceObj["CompanyKey"], (long)0));
                d.AddParameter("@InvoiceType", u.DBValue(invoiceObj["InvoiceType"], (long)0));
                d.AddParameter("@InvoiceNumber", u.DBValue(invoiceObj["InvoiceNumber"]));
                d.AddParameter("@InvoiceCreationDate", u.DBValue(invoiceObj["InvoiceCreationDate"]));
                d.AddParameter("@InvoiceDate", u.DBValue(invoiceObj["InvoiceDate"]));
                d.AddParameter("@HeaderComment", u.DBValue(invoiceObj["HeaderComment"]));
                d.AddParameter("@InvoiceAmount", u.DBValue(invoiceObj["InvoiceAmount"], (long)0));
                d.AddParameter("@CommissionAmount", u.DBValue(invoiceObj["CommissionAmount"], (long)0));
                d.AddParameter("@AppCommission", u.DBValue(invoiceObj["AppCommission"], (long)0));
                d.AddParameter("@PaidReference", u.DBValue(invoiceObj["PaidReference"]));
                d.AddParameter("@Emailed", u.DBBoolValue(invoiceObj["Emailed"]));
                d.AddParameter("@CollectionComment", u.DBValue(invoiceObj["CollectionComment"]));
                d.AddParameter("@Comment", u.DBValue(invoiceObj["Comment"]));
                d.AddParameter("@PaymentType", u.DBValue(invoiceObj["PaymentType"]));
                d.AddParameter("@DatePaid", u.DBValue(invoiceObj["DatePaid"]));
                d.AddParameter("@TrainingHours", u.DBValue(invoiceObj["TrainingHours"], (long)0));
                d.AddParameter("@ReconciliationDate", u.DBValue(invoiceObj["ReconciliationDate"]));
                d.AddParameter("@InvoiceIssuesKey", u.DBValue(invoiceObj["InvoiceIssuesKey"], (long)0));
                d.AddParameter("@DeclinedCount", u.DBValue(invoiceObj["DeclinedCount"], (long)0));
                d.AddParameter("@Quote", u.DBBoolValue(invoiceObj["Quote"]));
                d.AddParameter("@SalesTaxDocDate", u.DBValue(invoiceObj["SalesTaxDocDate"]));
                d.AddParameter("@SalesTaxDate", u.DBValue(invoiceObj["SalesTaxDate"]));
                d.AddParameter("@UserKey", userKey);
                // The component label and user key are passed to the procedure together with the
                // invoice fields.
                d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Update - sptInvoiceUpdate");

                d.ExecNonQuery("sptInvoiceUpdate");
                // Negative return codes map to client codes: -2 gives -111, -1 gives -110, and any
                // other negative value gives -112. The invoice line methods also report -111 for
                // their own -2.
                if (d.ReturnValue < 0)
                {
                    switch (d.ReturnValue)
                    {
                        case -2:
                            {
                                appendError("-111", "row", "", "NJAdmin");
                                break;
                            }

                        case -1:
                            {
                                appendError("-110", "row", "", "NJAdmin");
                                break;
                            }

                        default:
                            {
                                appendError("-112", "row", "", "NJAdmin");
                                break;
                            }
                    }
                }
                else
                {
                    // On success the row is read back so that PostPaymentProcessing works from the
                    // stored values rather than the client's object. This is the only caller that
                    // passes sendPaidEmail as true, so only this path can send the paid invoice
                    // email from PostPaymentProcessing.
                    d.RemoveParameters();
                    d.AddParameter("@InvoiceKey", u.DBValue(invoiceObj["InvoiceKey"], (long)0));
                    invoiceObj = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"));

                    PostPaymentProcessing(invoiceObj, oldInvoice, true);
                }
            }
            catch (Exception)
            {
                appendError("-113", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        /// <summary>
        /// Deletes an invoice and needs the separate bill_invoicingdelete right. Any negative
        /// ReturnValue becomes -114, and an exception becomes -115.
        /// </summary>
        public ASObject deleteInvoice(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingdelete"))
                return setResponseAccessDenied();

            ASObject invoiceObject = (ASObject)parms["invoice"];
            try
            {
                d.RemoveParameters();
                // The key is taken straight from the request object, without DBValue conversion.
                d.AddParameter("@InvoiceKey", invoiceObject["InvoiceKey"]);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Delete - sptInvoiceDelete");
                d.ExecNonQuery("sptInvoiceDelete");
                if (d.ReturnValue < 0)
                {
                    appendError("-114", "row", "", "NJAdmin");
                }
            }
            catch (Exception)
            {
                appendError("-115", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        // Loads shared info for note add
        public ASObject loadAddModule(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            DateTime dtStart;

            dtStart = DateTime.Now.ToUniversalTime();
            ((Hashtable)data)["start"] = dtStart;
            d.RemoveParameters();
            d.AddParameter("@InvoiceKey", ParameterDirection.Input);
            ((Hashtable)data)["lineitems"] = d.ExecuteDataTable("sptInvoiceLineGetList");

            return setResponse();
        }

        /// <summary>
        /// Reads the invoice header and its line items from the request and hands both to
        /// insertInvoice; needs bill_invoicingedit.
        /// </summary>
        public ASObject newInvoice(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject invoiceObj = (ASObject)parms["invoice"];
            // The cast expects lineItems to arrive as a List<ASObject>, and it runs outside any
            // try block.
            List<ASObject> lineItems = (List<ASObject>)parms["lineItems"];

            insertInvoice(invoiceObj, lineItems);

            return setResponse();
        }

        /// <summary>
        /// A public helper with no initRequest or right check of its own, so it uses whatever
        /// request state the caller has set up. It picks the next invoice number itself, inserts
        /// the header with payment fields empty, stores the new key and number in data, and then
        /// adds the lines through insertLine. Any exception becomes -118.
        /// </summary>
        public ASObject insertInvoice(ASObject invoice, List<ASObject> lineItems)
        {
            try
            {
                // The next number is one past the highest existing InvoiceNumber. A maximum of
                // 20457 gives 20458; an empty table returns a single null row, which gives 20000 +
                // 1 = 20001; and a query that returns no row at all gives 20000.
                string sSQLStmt = "Select Max(InvoiceNumber) as NextNum from tInvoice";
                string sNextNum;
                DataRow drNextNum = d.ExecuteDataRow(CommandType.Text, sSQLStmt);
                if (d.Populated)
                {
                    sNextNum = (u.OverrideNull(drNextNum["NextNum"], 20000L) + 1).ToString();
                }
                else
                {
                    sNextNum = 20000.ToString();
                }


                d.RemoveParameters();
                d.AddParameter("@BatchKey", u.DBValue(invoice["BatchKey"], (long)0));
                d.AddParameter("@CompanyKey", u.DBValue(invoice["CompanyKey"], (long)0));
                d.AddParameter("@InvoiceType", u.DBValue(invoice["InvoiceType"], (long)0));
                d.AddParameter("@InvoiceNumber", sNextNum);
                // The invoice date comes from the Today member as a short date string, not from
                // the request.
                d.AddParameter("@InvoiceDate", Today.ToShortDateString());
                d.AddParameter("@HeaderComment", u.DBValue(invoice["HeaderComment"]));
                d.AddParameter("@InvoiceAmount", ParameterDirection.Input);
                d.AddParameter("@CommissionAmount", ParameterDirection.Input);
                d.AddParameter("@AppCommission", ParameterDirection.Input);
                // Payment, collection, reconciliation and issue fields start as DBNull because the
                // new invoice has no payment recorded yet.
                d.AddParameter("@PaidReference", DBNull.Value);
                d.AddParameter("@Emailed", ParameterDirection.Input);
                d.AddParameter("@CollectionComment", DBNull.Value);
                d.AddParameter("@Comment", DBNull.Value);
                d.AddParameter("@PaymentType", DBNull.Value);
                d.AddParameter("@DatePaid", DBNull.Value);
                d.AddParameter("@TrainingHours", ParameterDirection.Input);
                d.AddParameter("@ReconciliationDate", DBNull.Value);
                d.AddParameter("@InvoiceIssuesKey", DBNull.Value);
                d.AddParameter("@DeclinedCount", ParameterDirection.Input);
                // Quote is passed through DBValue here, while updateInvoice sends it through
                // DBBoolValue.
                d.AddParameter("@Quote", u.DBValue(invoice["Quote"]));
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@UpdatedByComponent", "jaldelio.billing.add - Insert - sptInvoiceInsert");
                // The output parameter receives the new invoice key from sptInvoiceInsert.
                d.AddParameter("@oIdentity", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Output);

                d.ExecNonQuery("sptInvoiceInsert");

                // A return code of -1 maps to -116 and any other negative code maps to -117. In
                // both cases no key is stored and no lines are inserted.
                if (d.ReturnValue < 0)
                {
                    switch (d.ReturnValue)
                    {
                        case -1:
                            {
                                appendError("-116", "row", "", "NJAdmin");
                                break;
                            }

                        default:
                            {
                                appendError("-117", "row", "", "NJAdmin");
                                break;
                            }
                    }
                }
                else
                {
                    // The identity comes back as an object: a null value becomes 0 before the
                    // narrowing cast to int. The key is written to the response data and back into
                    // the caller's invoice object so later steps see the new key.
                    int iInvoiceKey = (int)u.OverrideNull(d.GetParameterValue("@oIdentity"), (long)0);
                    ((Hashtable)data)["invoiceKey"] = iInvoiceKey;
                    ((Hashtable)data)["invoiceNum"] = sNextNum;
                    ((Hashtable)invoice)["InvoiceKey"] = iInvoiceKey;

                    if (u.OverrideBlank("lineItems", 0L) > 0)
                    {
                        // One ASObject is reused for every line. Each pass overwrites its
                        // ProductCode, Amount, Subject and InvoiceKey before insertLine copies
                        // them into parameters. Because LevelKey is never copied, the level
                        // billing branch in insertLine does not run for lines added this way.
                        ASObject ao1 = new ASObject();
                        foreach (ASObject ao2 in lineItems)
                        {
                            ((Hashtable)ao1)["ProductCode"] = ((Hashtable)ao2)["ProductCode"];
                            ((Hashtable)ao1)["Amount"] = ((Hashtable)ao2)["Amount"];
                            ((Hashtable)ao1)["Subject"] = ((Hashtable)ao2)["Subject"];
                            ((Hashtable)ao1)["InvoiceKey"] = iInvoiceKey;
                            insertLine(ao1);
                        }
                    }
                }
            }
            catch (Exception)
            {
                appendError("-118", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        /// <summary>
        /// Saves invoice line edits sent as a DataManager payload under parms["lines"] and needs
        /// bill_invoicingedit. updateDM receives insertLine, updateLine and deleteLine as callbacks
        /// and InvoiceKey as the key field name, and its result goes back to the client as keyMap.
        /// </summary>
        public override ASObject updateData(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            // The save is skipped when errors were already recorded earlier in this request.
            if (!errorsExist)
            {
                // These are invoice lines
                DataManager dmInvoiceLines = new DataManager((ASObject)parms["lines"]);
                // The insert callback is passed by ref, so it must be held in a local delegate
                // variable; the update and delete callbacks are passed as method groups.
                DataManager.UpdateMethodCall dmtempInsertLine = insertLine;

                ((Hashtable)response)["keyMap"] = updateDM(
                    dmInvoiceLines,
                    "lines",
                    "InvoiceKey",
                    ref dmtempInsertLine,
                    updateLine,
                    deleteLine);
            }

            return setResponse();
        }

        /// <summary>
        /// Overrides the base delete entry point; it only runs initRequest and returns the
        /// response.
        /// </summary>
        public override ASObject deleteData(ASObject request)
        {
            if (!initRequest(request))
                return response;

            // Not Implemented
            return setResponse();
        }

        /// <summary>
        /// Updates one invoice line and, when the stored line uses level billing, refreshes its
        /// company level record. It returns 0 in every case and reports problems only through
        /// appendError: -1 gives -119, -2 gives -111, and an exception gives -120.
        /// </summary>
        private long updateLine(ASObject item)
        {
            try
            {
                d.RemoveParameters();
                d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
                d.AddParameter("@InvoiceKey", u.DBValue(item["InvoiceKey"]));
                d.AddParameter("@ProductCode", u.DBValue(item["ProductCode"]));
                d.AddParameter("@Subject", u.DBValue(item["Subject"]));
                d.AddParameter("@Amount", u.DBValue(item["Amount"]));
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - UpdateLine - sptInvoiceLineUpdate");

                d.ExecNonQuery("sptInvoiceLineUpdate");

                // The two checks are independent ifs, so a negative code other than -1 or -2
                // records no error and skips the read-back below.
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-119", "row", "", "NJAdmin");
                    }

                    if (d.ReturnValue == -2)
                    {
                        appendError("-111", "row", "", "NJAdmin");
                    }
                }
                else
                {
                    // The line is read back because LevelBilling comes from the stored row, not
                    // from the request item.
                    d.RemoveParameters();
                    d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
                    DataRow dr = d.ExecuteDataRow("sptInvoiceLineGet");
                    if (d.Populated)
                    {
                        int iLevelBilling = (int)u.OverrideNull(dr["LevelBilling"], (long)0);
                        int iCompanyLevelKey = 0;

                        // With level billing on, the existing company level key for the line is
                        // looked up and stays 0 when none is found. sptCompanyLevelUpdate then
                        // gets the request's LevelKey, its UserCount (default 0) and its
                        // Percentage (default 18 when the item has none).
                        if (iLevelBilling > 0)
                        {
                            d.RemoveParameters();
                            d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
                            dr = d.ExecuteDataRow("sptCompanyLevelGet");
                            if (d.Populated)
                            {
                                if (dr != null) { 
                                    iCompanyLevelKey = (int)u.OverrideNull(dr["CompanyLevelKey"], 0L);
                                }
                            }

                            d.RemoveParameters();
                            d.AddParameter("@CompanyLevelKey", iCompanyLevelKey);
                            d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
                            d.AddParameter("@LevelKey", item["LevelKey"]);
                            d.AddParameter("@Users", u.OverrideNull(item["UserCount"], (long)0));
                            d.AddParameter("@Percentage", u.OverrideNull(item["Percentage"], (long)18));
                            d.ExecNonQuery("sptCompanyLevelUpdate");
                        }
                    }
                }
            }
            catch (Exception)
            {
                appendError("-120", "row", "", "NJAdmin");
            }

            return 0;
        }

        /// <summary>
        /// Deletes one invoice line with user and component audit values. A return of -1 gives
        /// -121, -2 gives -111, other negative codes record nothing, and an exception gives -122.
        /// </summary>
        private void deleteLine(ASObject item)
        {
            try
            {
                d.RemoveParameters();
                d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - Delete - sptInvoiceLineDelete");
                d.ExecNonQuery("sptInvoiceLineDelete");
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-121", "row", "", "NJAdmin");
                    }

                    if (d.ReturnValue == -2)
                    {
                        appendError("-111", "row", "", "NJAdmin");
                    }
                }
            }
            catch (Exception)
            {
                appendError("-122", "row", "", "NJAdmin");
            }
        }

        /// <summary>
        /// Inserts one invoice line and returns 0 in every case. A blank Amount becomes 0.0. The
        /// new line key is stored in data under invoicelinekey, so after several inserts that entry
        /// holds the last one. Errors: -1 gives -123, -2 gives -111, and an exception gives -124.
        /// </summary>
        private long insertLine(ASObject item)
        {
            try
            {
                d.RemoveParameters();
                d.AddParameter("@InvoiceKey", u.DBValue(item["InvoiceKey"]));
                d.AddParameter("@ProductCode", u.DBValue(item["ProductCode"]));
                d.AddParameter("@Subject", u.DBValue(item["Subject"]));
                d.AddParameter("@Amount", u.OverrideBlank(item["Amount"], 0.0d));
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - Insert - sptInvoiceLineInsert");
                d.AddParameter("@oIdentity", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Output);

                d.ExecNonQuery("sptInvoiceLineInsert");

                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-123", "row", "", "NJAdmin");
                    }

                    if (d.ReturnValue == -2)
                    {
                        appendError("-111", "row", "", "NJAdmin");
                    }
                }
                else
                {
                    ((Hashtable)data)["invoicelinekey"] = d.GetParameterValue("@oIdentity");
                    d.RemoveParameters();
                    // The new key is read back from data rather than from a local variable; the
                    // company level call below uses it the same way.
                    d.AddParameter("@InvoiceLineKey", ((Hashtable)data)["invoicelinekey"]);
                    DataRow dr = d.ExecuteDataRow("sptInvoiceLineGet");
                    // The company level record is written only when the caller's item has a
                    // LevelKey entry and the stored line's LevelBilling is above 0. A blank
                    // LevelKey is sent as 0, missing UserCount as 0, and missing Percentage as 18.
                    if (d.Populated && ((Hashtable)item).ContainsKey("LevelKey"))
                    {
                        int iLevelBilling = (int)u.OverrideNull(dr["LevelBilling"], (long)0);
                        if (iLevelBilling > 0)
                        {
                            d.RemoveParameters();
                            d.AddParameter("@CompanyLevelKey", ParameterDirection.Input);
                            d.AddParameter("@InvoiceLineKey", ((Hashtable)data)["invoicelinekey"]);
                            d.AddParameter("@LevelKey", u.OverrideBlank(item["LevelKey"], 0L));
                            d.AddParameter("@Users", u.OverrideNull(item["UserCount"], (long)0));
                            d.AddParameter("@Percentage", u.OverrideNull(item["Percentage"], (long)18));
                            d.ExecNonQuery("sptCompanyLevelUpdate");
                        }
                    }
                }
            }
            catch (Exception)
            {
                appendError("-124", "row", "", "NJAdmin");
            }

            return 0;
        }


        ///////////////////////////
        ///// EXTRA STUFF           ///
        ///////////////////////////

        public ASObject backupDB(ASObject request)
        {
            // Runs a company backup and needs bill_invoicing. Database errors are reported as
            // readable HTML text, while exceptions become -190.
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicing"))
                return setResponseAccessDenied();

            try
            {
                // The backup uses its own DAL built from the HostedConnectionString setting rather
                // than d, so it runs against that connection. The company key comes straight from
                // the request, and the BackupPath setting is passed through u.EndsWith with a
                // backslash.
                DAL objDAL = new DAL(u.GetAppSetting("HostedConnectionString"));
                bool hasError = false;

                objDAL.RemoveParameters();
                objDAL.AddParameter("@CompanyKey", parms["companyKey"]);
                objDAL.AddParameter("@BackupPath", u.EndsWith(u.GetAppSetting("BackupPath"), "\\"));
                objDAL.ExecNonQuery("spCompanyBackup");
                // This DAL's ErrorCount is compared with the string "0". Any other value adds a
                // row error that includes its ErrorsHTML listing.
                if (objDAL.ErrorCount != "0")
                {
                    appendError("Backup Database Error: " + objDAL.ErrorsHTML(), "row");
                }

                objDAL = null;
            }
            catch (Exception)
            {
                appendError("-190", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        /// <summary>
        /// Builds the detail for one invoice from the batch, company and invoice keys in
        /// parms["invoice"], with user and component audit values; needs bill_invoicingedit. An
        /// exception becomes -140.
        /// </summary>
        public ASObject generateDetail(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject invoice = (ASObject)parms["invoice"];

            try
            {
                d.RemoveParameters();
                d.AddParameter("@BatchKey", invoice["BatchKey"]);
                d.AddParameter("@CompanyKey", invoice["CompanyKey"]);
                d.AddParameter("@InvoiceKey", invoice["InvoiceKey"]);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateDetail - sptBatchGenerateDetail");
                d.ExecNonQuery("sptBatchGenerateDetail");
            }
            catch (Exception)
            {
                appendError("-140", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        /// <summary>
        /// Generates one invoice for a single company in a batch, with invoice type fixed at 1;
        /// needs bill_invoicingedit. There is no try block, so an exception from the procedure
        /// leaves this method.
        /// </summary>
        public ASObject generateInvoice(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject company = (ASObject)parms["company"];
            ASObject batch = (ASObject)parms["batch"];

            d.RemoveParameters();
            d.AddParameter("@BatchKey", batch["BatchKey"]);
            d.AddParameter("@CompanyKey", company["CompanyKey"]);
            d.AddParameter("@InvoiceType", 1);
            d.AddParameter("@BackupCost", ParameterDirection.Input);

            d.ExecNonQuery("sptBatchGenerateInvoice");

            return setResponse();
        }

        /// <summary>
        /// Generates the invoices for a whole batch in one procedure call; needs
        /// bill_invoicingedit.
        /// </summary>
        public ASObject generateInvoices(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject batch = (ASObject)parms["batch"];

            // The command timeout is raised to 6000 for this long batch procedure. The setting
            // stays on d for any later call made with it in the same object.
            d.CommandTimeOut = 6000;
            d.RemoveParameters();
            d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
            // The user key and component label are typed explicitly, unlike the annual, hosted and
            // new purchase variants below.
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
            d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "batch_detail.aspx.vb - GenerateInvoices - sptBatchGenerateInvoices");
            d.ExecNonQuery("sptBatchGenerateInvoices");

            return setResponse();
        }

        /// <summary>
        /// Annual variant of the batch generation. It uses the same timeout and right, and passes
        /// user key and label untyped.
        /// </summary>
        public ASObject generateAnnualInvoices(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject batch = (ASObject)parms["batch"];

            d.CommandTimeOut = 6000;
            d.RemoveParameters();
            d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateAnnualInvoices - sptBatchGenerateAnnualInvoices");
            d.ExecNonQuery("sptBatchGenerateAnnualInvoices");

            return setResponse();
        }

        /// <summary>
        /// Hosted variant of the batch generation, using the same pattern and the same 6000
        /// timeout.
        /// </summary>
        public ASObject generateHostedInvoices(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject batch = (ASObject)parms["batch"];

            d.CommandTimeOut = 6000;
            d.RemoveParameters();
            d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateHostedInvoices - sptBatchGenerateHostedInvoices");
            d.ExecNonQuery("sptBatchGenerateHostedInvoices");

            return setResponse();
        }

        /// <summary>
        /// SMA variant of the annual generation. The batch object is read before the right check,
        /// but nothing is written until after it.
        /// </summary>
        public ASObject generateAnnualSMAInvoices(ASObject request)
        {
            if (!initRequest(request))
                return response;

            ASObject batch = (ASObject)parms["batch"];

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            d.CommandTimeOut = 6000;
            d.RemoveParameters();
            d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit- GenerateAnnualSMA - sptBatchGenerateAnnualSMA");
            d.ExecNonQuery("sptBatchGenerateAnnualSMA");

            return setResponse();
        }

        private double GetFileStorageFromServer(string sServerAddress, long lHostedKey, short Port, bool UseSSL)
        {
            return 0;
        }

        /// <summary>
        /// Generates new purchase invoices for the batch, using the same timeout and audit
        /// parameters as the other batch generators.
        /// </summary>
        public ASObject generateNewPurchaseInvoices(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject batch = (ASObject)parms["batch"];

            d.CommandTimeOut = 6000;
            d.RemoveParameters();
            d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateNewPurchaseInvoices - sptBatchGenerateNewPurchaseInvoices");
            d.ExecNonQuery("sptBatchGenerateNewPurchaseInvoices");

            return setResponse();
        }

        public ASObject generateCustomInvoices(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject batch = (ASObject)parms["batch"];

            d.CommandTimeOut = 6000;
            d.RemoveParameters();
            d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
            d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "batch_detail.aspx.vb - GenerateCustomInvoices - sptBatchGenerateCustomInvoices");
            d.ExecNonQuery("sptBatchGenerateCustomInvoices");

            return setResponse();
        }

        /// <summary>
        /// Deletes a batch and needs bill_invoicingadmindelete, a stricter right than the other
        /// batch writes. Only a ReturnValue of -1 with no recorded data errors produces a client
        /// error (-105); other negative codes record nothing, and there is no try block.
        /// </summary>
        public ASObject deleteBatch(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicingadmindelete"))
                return setResponseAccessDenied();

            ASObject batch = (ASObject)parms["batch"];

            d.RemoveParameters();
            d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
            d.ExecNonQuery("sptBatchDelete");
            if (Convert.ToDouble(d.ErrorCount) == 0)
            {
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-105", "row", "", "NJAdmin");
                    }
                }
            }

            return setResponse();
        }

        /// <summary>
        /// Lists the servers whose activations can be pulled for the batch, under the table name
        /// serverList.
        /// </summary>
        public ASObject getServersForActivations(ASObject request)
        {
            if (!initRequest(request))
                return response;

            ASObject batch = (ASObject)parms["batch"];

            d.RemoveParameters();
            d.AddParameter("@BatchKey", batch["BatchKey"]);
            addTable(d.ExecuteDataTable("sptServerGetList2"), "serverList");

            return setResponse();
        }

        /// <summary>
        /// Pulls one hosted company's activations for the invoice's billing month from its server
        /// through Tools.callServer and stores the matching ones against the batch. It then writes
        /// an update log row for the invoice. A missing server key gives -160, and exceptions are
        /// logged with their stack trace and become -161.
        /// </summary>
        public ASObject GetActivationsFromServer(ASObject request)
        {
            if (!initRequest(request))
                return response;

            ASObject invoice = (ASObject)parms["invoice"];
            string server, sDate1, sDate2;
            Int64 ServerKey, HostedKey;
            Boolean UseSSL;
            Int64 BatchKey;
            ASObject companies = new ASObject();
            Boolean smaOnly = false;
            WJsonSerializer jsos = new WJsonSerializer();

            // Builds the month's last day as month/day/year text: DaysInMonth supplies the day, so
            // billing month 2 of a leap year gives 2/29/year and month 4 gives 4/30/year.
            sDate1 = Convert.ToString(invoice["BillingMonth"] + "/")
                + DateTime.DaysInMonth(Convert.ToInt32(invoice["BillingYear"]), Convert.ToInt32(invoice["BillingMonth"]))
                .ToString()
                + "/" + invoice["BillingYear"];

            // Convert.ToDateTime parses that text with the current culture. Adding a day and then
            // subtracting a minute turns midnight of the last day into 23:59 of that same day, so
            // Date1 covers the whole final day.
            DateTime date1Time = Convert.ToDateTime(sDate1);
            date1Time = date1Time.AddDays(1);
            date1Time = date1Time.AddMinutes(-1);
            sDate1 = date1Time.ToString();

            // Date2 is the first of the billing month, left as unparsed month/1/year text.
            sDate2 = Convert.ToString(invoice["BillingMonth"] + "/1/" + invoice["BillingYear"]);

            // Without a server key, error -160 is returned before any logging or remote call.
            ServerKey = u.OverrideNull(invoice["ServerKey"], 0L);
            if (ServerKey == 0L)
            {
                appendError("-160", "row", "", "NJAdmin");
                return setResponse();
            }

            // These conversions run outside the try block, so an invalid HostedKey or BatchKey
            // throws out of the method rather than becoming -161.
            HostedKey = Convert.ToInt64(invoice["HostedKey"]);
            BatchKey = Convert.ToInt64(invoice["BatchKey"]);
            UseSSL = u.DBBool(invoice["UseSSL"]);
            server = Convert.ToString(invoice["Address"]);

            LogMessage("GetActivationsFromServer - HostedKey: " + HostedKey);
            LogMessage("GetActivationsFromServer - BatchKey: " + BatchKey);
            LogMessage("GetActivationsFromServer - UseSSL: " + UseSSL);
            LogMessage("GetActivationsFromServer - ServerAddress: " + server);

            string port = "";
            if (Convert.ToInt64(invoice["Port"]) != 80)
            {
                port = ":" + invoice["Port"];
            }

            ((Hashtable)companies)["Date1"] = sDate1;
            ((Hashtable)companies)["Date2"] = sDate2;

            try
            {
                Tools objTools = new Tools();
                // The remote call receives the invoice object together with the date pair, stored
                // under Date1 and Date2.
                ASObject obj = objTools.callServer(invoice, "GetActivations", companies);

                // A null result is only logged, and the method returns without any client error.
                if (obj == null)
                {
                    LogMessage("Return from GetActivations is nothing");
                    // Stop if we don't get a result, as there are probably issues with HostedWMBiz
                    return setResponse();
                }
                else
                {
                    LogMessage("Return from GetActivations is " + obj.ToString());

                    if (obj.ToString().Length > 0)
                    {
                        d.RemoveParameters();
                        foreach (ASObject activation in (Hashtable)obj)
                        {
                            // Only activations owned by this invoice's HostedKey are stored.
                            // OwnerCompanyKey is used when present, falling back to CompanyKey and
                            // then 0, so a row with no owner but CompanyKey equal to HostedKey
                            // still counts.
                            if (u.OverrideNull(activation["OwnerCompanyKey"], u.OverrideNull(activation["CompanyKey"], 0L)) == HostedKey)
                            {
                                d.RemoveParameters();
                                d.AddParameter("@BatchKey", u.DBValue((object)BatchKey));
                                d.AddParameter("@HostedKey", u.DBValue(u.OverrideNull(activation["OwnerCompanyKey"], u.OverrideNull(activation["CompanyKey"], 0L))));
                                d.AddParameter("@ServerKey", ServerKey);
                                // The stored user name is the first and last name joined by a
                                // single space.
                                d.AddParameter("@UserName", u.DBValue((object)(activation["FirstName"] + " " + activation["LastName"])));
                                d.AddParameter("@DateActivated", u.DBValue(activation["DateActivated"]));
                                d.AddParameter("@DateDeactivated", u.DBValue(activation["DateDeactivated"]));
                                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                                d.ExecNonQuery("sptActivationsInsert");
                            }
                        }

                        // After the activations are stored, one log row with action U records that
                        // the invoice was updated from the server.
                        d.RemoveParameters();
                        d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"]));
                        d.AddParameter("@UserKey", u.DBValue(userKey));
                        d.AddParameter("@Action", u.DBValue("U"));
                        d.AddParameter("@UpdatedByComponent", u.DBValue("jaldelio.billing.GetActivationsFromServer"));
                        d.ExecNonQuery("sptInvoiceUpdateLogInsert");
                    }
                }
            }


            catch (Exception ex)
            {
                LogMessage("EXCEPTION-GetActivationsFromServer - " + ex.Message + " - " + ex.StackTrace);
                appendError("-161", "row", "", "NJAdmin");
            }

            return setResponse();
        }

        /// <summary>
        /// Server-wide variant of the activation pull. It posts an XML GetActivations request
        /// straight to the server for the batch's billing month and stores every returned row for
        /// the batch and server, with no hosted-key filter. It then requests per-company user
        /// counts from the same server and writes them to tCompany.
        /// </summary>
        public ASObject getActivationsForServer(ASObject request)
        {
            if (!initRequest(request))
                return response;

            ASObject server = (ASObject)parms["server"];
            ASObject billingObj = (ASObject)parms["batch"];
            string server1, sDate1, sDate2;
            Int64 BatchKey, ServerKey;
            Int64 ServerHostedKey;
            Boolean UseSSL;

            // Same month range as in GetActivationsFromServer: Date1 ends at 23:59 on the last day
            // of the month and Date2 is the first of the month.
            sDate1 = Convert.ToString(billingObj["BillingMonth"] + "/")
                + DateTime.DaysInMonth(Convert.ToInt32(billingObj["BillingYear"]), Convert.ToInt32(billingObj["BillingMonth"])).ToString()
                + "/" + billingObj["BillingYear"];

            DateTime date1Time = Convert.ToDateTime(sDate1);
            date1Time = date1Time.AddDays(1);
            date1Time = date1Time.AddMinutes(-1);
            sDate1 = date1Time.ToString();

            sDate2 = Convert.ToString(billingObj["BillingMonth"] + "/1/" + billingObj["BillingYear"]);

            BatchKey = Convert.ToInt64(billingObj["BatchKey"]);
            ServerKey = Convert.ToInt64(server["ServerKey"]);
            ServerHostedKey = Convert.ToInt64(server["HostedServer"]);
            UseSSL = Convert.ToBoolean(server["UseSSL"]);
            server1 = Convert.ToString(server["Address"]);

            string port1 = "";
            if (Convert.ToInt64(server["Port"]) != 80)
            {
                port1 = ":" + server["Port"];
            }

            ASObject temp = new ASObject();
            temp["Date1"] = sDate1;
            temp["Date2"] = sDate2;

            // The request is a single Request element with Type, Date1 and Date2 attributes.
            // Chilkat.Xml builds it, and GetXml serializes it as the post body.
            Chilkat.Xml XMLProduct = new Chilkat.Xml();
            string result;
            DataSet ds = new DataSet();

            XMLProduct.Tag = "Request";
            XMLProduct.AddAttribute("Type", "GetActivations");
            XMLProduct.AddAttribute("Date1", sDate1);
            XMLProduct.AddAttribute("Date2", sDate2);

            // HTTPPost returns an empty string for a missing or non-200 response, and that skips
            // everything in the block below.
            result = HTTPPost(Convert.ToString(server1), XMLProduct.GetXml(), Convert.ToInt16(server["Port"]), UseSSL, "/services/site_admin.aspx");

            if (result.Length > 0)
            {
                // The response body is read into a DataSet, and only its first table is used.
                ds.ReadXml(new System.IO.StringReader(result));

                if (ds.Tables.Count > 0)
                {
                    DataView dt = ds.Tables[0].DefaultView;
                    // The RightLevel column is optional in the response. When it is missing, the
                    // parameter is still added, with no value, because the procedure requires it.
                    bool hasRightLevel = ds.Tables[0].Columns.Contains("RightLevel");
                    foreach (DataRowView drv in dt)
                    {
                        d.RemoveParameters();
                        d.AddParameter("@BatchKey", SqlDbType.Int, 16, u.DBValue((object)BatchKey));
                        // The hosted key uses the same fallback as above: OwnerCompanyKey, then
                        // CompanyKey, then 0.
                        d.AddParameter("@HostedKey", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(drv["OwnerCompanyKey"], u.OverrideNull(drv["CompanyKey"], 0L))));
                        d.AddParameter("@ServerKey", SqlDbType.Int, 16, ServerKey);
                        d.AddParameter("@UserName", SqlDbType.VarChar, 100, u.DBValue((object)(drv["FirstName"] + " " + u.DBValue(drv["LastName"]))));

                        if (hasRightLevel)
                        {
                            d.AddParameter("@RightLevel", SqlDbType.Int, 16, u.OverrideNull(drv["RightLevel"], 0L));
                        }
                        else
                        {
                            // Create blank as this column is neeeded in the sproc
                            d.AddParameter("@RightLevel", (object)System.Data.SqlDbType.Int, (short)16);
                        }

                        // Activation dates are sent as SmallDateTime values.
                        d.AddParameter("@DateActivated", SqlDbType.SmallDateTime, 16, u.DBValue(drv["DateActivated"]));
                        d.AddParameter("@DateDeactivated", SqlDbType.SmallDateTime, 16, u.DBValue(drv["DateDeactivated"]));
                        d.AddParameter("@oIdentity", System.Data.SqlDbType.Int, ParameterDirection.Output);
                        d.ExecNonQuery("sptActivationsInsert");
                    }
                }

                // Update the actual number of users based on activations
                // subtract the number of non-user activations

                XMLProduct = new Chilkat.Xml();

                // A fresh Request element with Type GetUserCount and no dates asks the same server
                // for per-company user counts.
                XMLProduct.Tag = "Request";
                XMLProduct.AddAttribute("Type", "GetUserCount");

                result = HTTPPost(Convert.ToString(server1), XMLProduct.GetXml(), Convert.ToInt16(server["Port"]), UseSSL, "/services/site_admin.aspx");
                ds = new DataSet();
                ds.ReadXml(new System.IO.StringReader(result));

                if (ds.Tables.Count > 0)
                {
                    DataView dt2 = ds.Tables[0].DefaultView;
                    foreach (DataRowView drv in dt2)
                    {
                        d.RemoveParameters();
                        // Each count row sets CurrentUserCount on the company whose HostedKey and
                        // ServerKey match. A blank UserCount or CompanyKey becomes 0, and both
                        // values are longs written into the SQL text as numbers.
                        d.ExecNonQuery(CommandType.Text, "Update tCompany Set CurrentUserCount = " +
                                             u.OverrideBlank(drv["UserCount"], 0L) +
                                             " Where HostedKey = " + u.OverrideBlank(drv["CompanyKey"], 0L) +
                                             " and ServerKey = " + ServerKey, true);

                    }
                }
            }

            return setResponse();
        }

        /// <summary>
        /// Sends Body as a form POST to Server and returns the response text, or an empty string
        /// when no 200 answer arrives. Page defaults to the site admin service page.
        /// </summary>
        private string HTTPPost(
            string Server,
            string Body,
            Int16 Port,
            Boolean UseSSL, string Page = "/services/site_admin.aspx")
        {
            Chilkat.Http http = new Chilkat.Http();
            Chilkat.HttpRequest req = new Chilkat.HttpRequest();
            Chilkat.Http http1 = new Chilkat.Http();
            Chilkat.HttpRequest req1 = new Chilkat.HttpRequest();
            Chilkat.HttpResponse resp;
            Chilkat.Global objGlobal = new Chilkat.Global();

            // The Chilkat bundle is unlocked before the request is built.
            objGlobal.UnlockBundle("CHILKAT_UNLOCK_CODE");

            // A path included in the server value is moved in front of the page before the request
            // path is set.
            fixSiteAndPage(ref Server, ref Page);

            req1.Path = Page;
            req1.UsePost();
            // The XML goes as a single form field named xml.
            req1.AddParam("xml", Body);

            // The connect and read timeouts are both set to 180.
            http1.ConnectTimeout = 180;
            http1.ReadTimeout = 180;

            // A server flagged for SSL but left on port 80 is switched to 443; any other port is
            // used as given.
            if (UseSSL && Port == 80)
            {
                Port = 443;
            }

            // A null response and a non-200 status both give an empty string, so callers cannot
            // tell a connection failure from an HTTP error.
            resp = http1.SynchronousRequest(Server, Port, UseSSL, req1);
            if (resp == null)
            {
                return "";
            }
            else if (resp.StatusCode != 200)
            {
                return "";
            }
            else
            {
                return resp.BodyStr;
            }
        }

        /// <summary>
        /// Splits a server value that includes a path: "host/app" with page "/services/x.aspx"
        /// becomes server "host" and page "/app/services/x.aspx".
        /// </summary>
        private void fixSiteAndPage(ref string server, ref string page)
        {
            Int64 pos = server.IndexOf("/");
            // Only a slash after the first character counts. No slash (-1) or a leading slash (0)
            // leaves both values unchanged.
            if (pos > 0)
            {
                page = server.Substring((int)pos) + page;
                server = server.Substring(0, (int)pos);
            }
        }

        /// <summary>
        /// Runs the activation cleanup procedure for the batch in parms["batch"], with the key
        /// typed as an int.
        /// </summary>
        public ASObject activationsCleanupMultiple(ASObject request)
        {
            if (!initRequest(request))
                return response;

            ASObject batch = (ASObject)parms["batch"];

            d.RemoveParameters();
            d.AddParameter("@BatchKey", SqlDbType.Int, 16, batch["BatchKey"]);
            d.ExecNonQuery("sptActivationsCleanupMultiple");

            return setResponse();
        }

        /// <summary>
        /// Returns the companies due for invoicing in the batch, under the table name
        /// companiesToInvoice.
        /// </summary>
        public ASObject getCompaniesForInvoicing(ASObject request)
        {
            if (!initRequest(request))
                return response;

            ASObject batch = (ASObject)parms["batch"];

            d.RemoveParameters();
            d.AddParameter("@BatchKey", batch["BatchKey"]);
            addTable(d.ExecuteDataTable("sptBatchGetCompanyList"), "companiesToInvoice");

            return setResponse();
        }

        /// <summary>
        /// Emails one invoice using the To list and message from parms["emailOverrides"], which
        /// must be present; needs bill_invoicing. Charge error code 0 means the body is chosen from
        /// the invoice's payment state.
        /// </summary>
        public ASObject emailInvoice(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicing"))
                return setResponseAccessDenied();

            ASObject invoice = (ASObject)parms["invoice"];
            ASObject emailOverrides = (ASObject)parms["emailOverrides"];

            LogMessage("Calling SendEmail from emailInvoice for " + invoice["InvoiceNumber"]);

            SendEmail(invoice, 0L, Convert.ToString(emailOverrides["emailToAddresses"]), Convert.ToString(emailOverrides["emailMessage"]));

            return setResponse();
        }

        public ASObject emailInvoices(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicing"))
                return setResponseAccessDenied();

            // Emails each selected invoice with the default recipients and no extra message. The
            // log line reads the number from the Invoice_Number key of each item.
            List<ASObject> selectedInvoiceList = (List<ASObject>)parms["selectedInvoices"];

            for (int i = 0; i <= selectedInvoiceList.Count - 1; i++)
            {
                LogMessage("Calling SendEmail from emailInvoices for " + selectedInvoiceList[i]["Invoice_Number"]);
                SendEmail(selectedInvoiceList[i]); // Send email with default email settings
            }

            return setResponse();
        }

        /// <summary>
        /// Renders the invoice report for parms["InvoiceKey"] (0 when blank) and returns the file's
        /// path relative to the report folder; needs bill_invoicing.
        /// </summary>
        public ASObject printInvoice(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicing"))
                return setResponseAccessDenied();

            long invoiceKey = u.OverrideBlank(parms["InvoiceKey"], 0L);
            GALTEVIO.Reports.Admin.Billing invoiceReport = new GALTEVIO.Reports.Admin.Billing();
            string fileName = invoiceReport.printInvoice(invoiceKey);
            // IndexOf finds report_files, and removing 13 characters from there strips those 12
            // letters plus the following separator; backslashes then become forward slashes. A
            // path ending report_files\sub\a.pdf returns sub/a.pdf.
            fileName = fileName.Remove(0, fileName.IndexOf("report_files") + 13).Replace("\\", "/");   // <<< This is all to remove the server path to the report

            response.Add("fileName", fileName);

            return setResponse();
        }

        /// <summary>
        /// Renders the invoice report, picks a body text by payment state, mails it with the report
        /// attached, marks the invoice emailed and notes the recipients in the invoice comment.
        /// Send info and comments use the InvoiceKey of the invoice stored in data, not the
        /// argument, so callers must put the target invoice there first. Exceptions are caught and
        /// turned into a comment and a log line.
        /// </summary>
        private void SendEmail(object invoice, long ChargeErrorCode = 0L, string EmailToOverride = "", string EmailMessageOverride = "")
        {
            try
            {
                GALTEVIO.Reports.Admin.Billing invoiceReport = new GALTEVIO.Reports.Admin.Billing();
                string sFilePath;

                // Print the invoice
                sFilePath = invoiceReport.printInvoice((int.Parse(invoice.ToString())));
                // An empty report path only adds a comment; the method carries on and still tries
                // to send.
                if (sFilePath.Length == 0)
                {
                    UpdateComment(int.Parse(invoice.ToString()), "There was an error sending the email (file not found)");
                }

                // Get info to send
                d.RemoveParameters();
                // The key comes from data's invoice entry, with a blank key becoming 0.
                d.AddParameter("@InvoiceKey", u.OverrideBlank(((ASObject)((Hashtable)data)["invoice"])["InvoiceKey"], 0L));
                DataRow drSend = d.ExecuteDataRow("sptInvoiceGetSendInfo");
                // Missing send info and a missing contact address each add only a comment; neither
                // stops the send attempt.
                if (!(d.Populated))
                {
                    UpdateComment(u.OverrideBlank(((ASObject)((Hashtable)data)["invoice"])["InvoiceKey"], 0L), "There was an error sending the email (no info to send)");
                }

                if (u.OverrideNull(drSend["ContactEmail"]).Length == 0)
                {
                    UpdateComment(u.OverrideBlank(((ASObject)((Hashtable)data)["invoice"])["InvoiceKey"], 0L), "There was an error sending the email (no to address to send email to)");
                }

                // See if it is CCInvoice and mask CCNum and throw error
                string sInv;
                // ACH accounts are used as stored, while card numbers are decrypted first; in both
                // cases only the last four characters stay visible.
                if (u.OverrideNull(drSend["InvoicePaymentType"], "") == "ACH")
                {
                    sInv = u.OverrideNull(drSend["ACHAccount"], "");
                }
                else
                {
                    sInv = u.OverrideNull(drSend["CCNumber"], "");
                }

                string sStars = "";
                if (sInv.Length > 0)
                {
                    if (u.OverrideNull(drSend["InvoicePaymentType"], "") != "ACH")
                    {
                        sInv = u.Decrypt(sInv);
                    }

                    // Every character before the last four becomes an asterisk. A 9-character
                    // value gives five asterisks followed by its last four characters, and a value
                    // of four or fewer characters is shown in full.
                    for (int i = 0; i <= sInv.Length - 1; i++)
                    {
                        if (i < sInv.Length - 4)
                        {
                            sStars += "*";
                        }
                        else
                        {
                            sStars += sInv.Substring(i, 1);
                        }
                    }
                }

                string sText = "";

                // Send it
                GALTEVIO.Framework.SMTP objSMTP;

                sText = @"<font face=""Helvetica Neue, Helvetica, Arial, sans-serif""><span style=""font-size:12px;letter-spacing:0.5px"">";
                // A caller-supplied message goes first, followed by a blank line, ahead of the
                // standard text.
                if (EmailMessageOverride.Length > 0)
                {
                    sText += EmailMessageOverride;
                    sText += "<br><br>";
                }

                // The body is chosen in order: a paid reference means paid text, then charge error
                // codes, then invoice type 4, then scheduled charge types, then a duplicate-copy
                // notice, and otherwise a plain payment request.
                if (u.OverrideNull(drSend["PaidReference"], "").Length > 0)
                {
                    sText += "Attached is your paid invoice from Evrebex.";
                    sText += "<br><br>";
                    sText += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
                    sText += "<br><br>";
                    sText += "Thank you,";
                }
                else if (ChargeErrorCode == 12)
                {
                    sText += "Attached is your recent invoice from Evrebex. The credit card on file in the name of " + drSend["CCName"] + ", with the last four digits of " + sStars + "has been declined.";
                    sText += "<br><br>";
                    sText += "Please complete the payment form below with an updated payment method and email it back to <a href=\"mailto:accounting@vendor.example\" target=\"_blank\">accounting@vendor.example</a>.";
                    sText += "<br><br>";
                    sText += "<a href=\"https://www.vendor.example/hubfs/PaymentForm.pdf\" target=\"_blank\">https://www.vendor.example/hubfs/PaymentForm.pdf</a>";
                    sText += "<br><br>";
                    sText += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
                    sText += "<br><br>";
                    sText += "Thank you very much for your prompt attention to this matter.";
                }
                else if (ChargeErrorCode == 500)
                {
                    sText += "Attached is your recent invoice from Evrebex. The credit card on file in the name of " + drSend["CCName"] + ", with the last four digits of " + sStars + "is invalid.";
                    sText += "<br><br>";
                    sText += "Please complete the payment form below with an updated payment method and email it back to <a href=\"mailto:accounting@vendor.example\" target=\"_blank\">accounting@vendor.example</a>.";
                    sText += "<br><br>";
                    sText += "<a href=\"https://www.vendor.example/hubfs/PaymentForm.pdf\" target=\"_blank\">https://www.vendor.example/hubfs/PaymentForm.pdf</a>";
                    sText += "<br><br>";
                    sText += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
                    sText += "<br><br>";
                    sText += "Thank you very much for your prompt attention to this matter.";
                }
                else if (u.OverrideBlank(drSend["InvoiceType"], (long)0) == 4L)
                {
                    sText += "Attached is your invoice from Evrebex.";
                    sText += "<br><br>";
                    sText += "We accept Checks, EFTs, and ACH direct debit payments for customizations.";
                    sText += "<br><br>";
                    sText += "Can you please confirm the payment method that you will use for this invoice?";
                    sText += "<br><br>";
                    sText += "Thank you,";
                }
                else if (u.OverrideNull(drSend["InvoicePaymentType"], "") == "ACH" | u.OverrideNull(drSend["InvoicePaymentType"], "") == "VISA" | u.OverrideNull(drSend["InvoicePaymentType"], "") == "MC" | u.OverrideNull(drSend["InvoicePaymentType"], "") == "AMEX")
                {
                    sText += "Attached is your invoice from Evrebex. This invoice is set to be charged to the account on file ending in " + sStars + " on the due date of " + Convert.ToString(u.OverrideNull(drSend["InvoiceDate"], "")) + ". If the due date is on a weekend or holiday, it will be charged on the previous business day.";
                    sText += "<br><br>";
                    sText += "If you need to make a change to the payment method for this invoice, please reply to this email or give us a call at the number below.";
                    sText += "<br><br>";
                    sText += "Thank you,";
                }
                else if (Convert.ToBoolean(drSend["Emailed"]))
                {
                    sText += "Attached is your invoice from Evrebex. This is a duplicate copy of an invoice that was previously sent out. Please remit payment at your earliest convenience.";
                    sText += "<br><br>";
                    sText += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
                    sText += "<br><br>";
                    sText += "Thank you,";
                }
                else
                {
                    sText += "Attached is your invoice from Evrebex. Please remit payment at your earliest convenience.";
                    sText += "<br><br>";
                    sText += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
                    sText += "<br><br>";
                    sText += "Thank you,";
                }

                // Closes the font and span opened at the start of the body before the signature is
                // appended.
                sText += @"</span></font><br><br><br>";

                string sSignature;
                sSignature = "";
                // The signature HTML is built separately and appended after the body for both
                // sending modes.
                sSignature += @"<p><div><font color=""#00aeef"" face=""Helvetica Neue, Helvetica, Arial, sans-serif""><span style=""font-size:14px;letter-spacing:0.5px""><b>Evrebex Admin Team</b></span></font>";
                sSignature += "<br>";
                sSignature += @"<a href=""mailto:billing@vendor.example"" style=""color:rgb(129,130,134);font-family:&quot;Helvetica Neue&quot;,Helvetica,Arial,sans-serif;font-size:14px;letter-spacing:0.5px;text-decoration-line:none"" target=""_blank"">billing@vendor.example</a></div></p>";
                sSignature += @"<font face=""Helvetica Neue, Helvetica, Arial, sans-serif""><span style=""font-size:12px;letter-spacing:0.5px"">";
                sSignature += "<p><div>100 Main St.</div>";
                sSignature += "<div>Springfield, ST 00000</div>";
                sSignature += "<div>d:\u00A0\u00A0555.010.0100 x6</div></p>";
                sSignature += "<p><div>Join our exclusive <a href=\"https://support.vendor.example/hc/en-us/community/topics\" target=\"_blank\">Evrebex User Community</a></div>";
                sSignature += "<div><span style=\"font-size:10px;letter-spacing:0.5px\">The Evrebex name and logo are exclusive trademarks of Example Holdings, Inc. and are registered in the USPTO.</br></span></div></p>";
                sSignature += @"</span></font>";

                objSMTP = new GALTEVIO.Framework.SMTP(0L);
                // In development mode the subject is marked as a test and names the intended
                // contact address, and no blind copy is added. The production branch below adds a
                // fixed blind-copy mailbox.
                if (u.GetAppSetting("DevelopmentMode").ToLower() == "true")
                {
                    Array arrEmailTo;
                    if (EmailToOverride.Length > 0)
                    {
                        // Recipients form a comma-separated list, and a non-empty override
                        // replaces the contact address entirely. Split does not trim, so a space
                        // after a comma stays in front of the next address.
                        arrEmailTo = EmailToOverride.Split(',');
                    }
                    else
                    {
                        arrEmailTo = u.OverrideNull(drSend["ContactEmail"]).Split(',');
                    }

                    foreach (object item in arrEmailTo)
                        objSMTP.AddTo(Convert.ToString(item));

                    objSMTP.Subject = "TEST--" + u.OverrideNull(drSend["ContactEmail"], "NO EMAIL") + "--Evrebex Invoice " + drSend["InvoiceNumber"] + " - " + u.OverrideNull(drSend["CompanyName"]);
                    objSMTP.From = "billing@vendor.example";
                    objSMTP.SetHTMLBody(sText + sSignature);
                    objSMTP.AddAttachment(sFilePath);
                    // SendIndividual is false, so all recipients go into a single message.
                    objSMTP.SendIndividual = false;
                    objSMTP.SendMail("", "", 0L, false, 0L, true);
                }
                else
                {
                    Array arrEmailTo;
                    if (EmailToOverride.Length > 0)
                    {
                        arrEmailTo = EmailToOverride.Split(',');
                    }
                    else
                    {
                        arrEmailTo = u.OverrideNull(drSend["ContactEmail"]).Split(',');
                    }

                    foreach (object item1 in arrEmailTo)
                        objSMTP.AddTo(Convert.ToString(item1));

                    objSMTP.AddBcc("bills@vendor.example");
                    objSMTP.Subject = "Evrebex Invoice " + drSend["InvoiceNumber"] + " - " + u.OverrideNull(drSend["CompanyName"]);
                    objSMTP.From = "billing@vendor.example";
                    objSMTP.SetHTMLBody(sText + sSignature);
                    objSMTP.AddAttachment(sFilePath);
                    objSMTP.SendIndividual = false;
                    objSMTP.SendMail("", "", 0L, false, 0L, true);
                }

                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
                d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - SendEmail - sptInvoiceMarkEmailed");
                d.ExecNonQuery("sptInvoiceMarkEmailed");

                // The comment names the override list, or the contact address when no override was
                // given.
                UpdateComment(u.OverrideBlank(((ASObject)((Hashtable)data)["invoice"])["InvoiceKey"], 0L), "Emailed to " + u.OverrideBlank(EmailToOverride, u.OverrideNull(drSend["ContactEmail"])));
            }
            catch(Exception ex)
            {
                // Any failure in the steps above ends up here as a generic comment plus a log line
                // with the exception message.
                UpdateComment(u.OverrideBlank(((ASObject)((Hashtable)data)["invoice"])["InvoiceKey"], 0L), "There was an unexpected error sending the email");
                LogMessage("There was an unexpected error sending the email - " + ex.Message.ToString());
            }
        }

        /// <summary>
        /// Prepends a timestamped note to the invoice's Comment and adds Declined to DeclinedCount
        /// in one SQL text update. Newest notes come first: an existing comment A plus a new note B
        /// gives "&lt;now&gt; B A". Single quotes in both parts are doubled because the text sits
        /// inside a quoted SQL literal. A Declined of 1 turns a null count into 1.
        /// </summary>
        private void UpdateComment(long lInvoiceKey, string sComment, short Declined = 0)
        {
            // Add comment
            d.RemoveParameters();
            // The key is a long, so it goes into the query as a number.
            DataRow drInvoice = (d.ExecuteDataRow(CommandType.Text, "Select * from tInvoice Where InvoiceKey = " + lInvoiceKey));
            if (!(drInvoice["Comment"] is DBNull))
            {
                sComment = Convert.ToString(DateTime.Now) + " " + sComment.Replace("'", "''") + " " + Convert.ToString(drInvoice["Comment"]).Replace("'", "''");
            }
            else
            {
                sComment = Convert.ToString(DateTime.Now) + " " + sComment.Replace("'", "''");
            }

            d.ExecNonQuery(CommandType.Text, "Update tInvoice Set Comment = '" + sComment + "', DeclinedCount = ISNULL(DeclinedCount, 0) + " + Declined + " where InvoiceKey = " + lInvoiceKey, true);
        }

        /// <summary>
        /// Charges the card on one invoice, or on each invoice in parms["invoices"] when that value
        /// is present; needs bill_invoicing. A failed check in BillCreditCard returns early for
        /// that invoice only, so the loop moves on to the next one.
        /// </summary>
        public ASObject billCC(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicing"))
                return setResponseAccessDenied();

            ASObject invoiceItem = (ASObject)parms["invoice"];

            // OverrideBlank with an empty-string default serves as the presence test; the value is
            // then cast to an object array whose items are ASObjects.
            if (!string.IsNullOrEmpty(u.OverrideBlank(parms["invoices"], "")))
            {
                var selectedInvoicesArray = (object[])parms["invoices"];
                if (selectedInvoicesArray.Length > 0)
                {
                    foreach (ASObject so in selectedInvoicesArray)
                    {
                        invoiceItem = so;

                        // Bill the card for each invoice item
                        BillCreditCard(invoiceItem);
                    }
                }
            }
            else
            {
                // Just process the card for a single invoice
                BillCreditCard(invoiceItem);
            }

            return setResponse();
        }

        /// <summary>
        /// Validates an invoice's stored card details, charges InvoiceTotalWithTax, records the
        /// paid reference, optionally emails the paid invoice and runs payment follow-up. Checks
        /// stop at the first failure with a client error code. In development mode no charge is
        /// sent and a test reference is written instead.
        /// </summary>
        private void BillCreditCard(ASObject invoice)
        {
            GALTEVIO.Framework.ChargeMgr objChargeMgr = new GALTEVIO.Framework.ChargeMgr();

            // Get CC info
            d.RemoveParameters();
            // The key comes straight from the request item.
            d.AddParameter("@InvoiceKey", invoice["InvoiceKey"]);
            DataRow drInfo = d.ExecuteDataRow("sptInvoiceGetSendInfo");

            // Validate CC payment type
            string sPaymentType = u.OverrideNull(drInfo["InvoicePaymentType"]);
            // Only amex, mc and visa, in any letter case, can be charged; any other payment type
            // gives -170.
            if (sPaymentType.ToLower() != "amex" & sPaymentType.ToLower() != "mc" & sPaymentType.ToLower() != "visa")
            {
                appendError("-170", "row", "", "NJAdmin");
                return;
            }

            // Invoice type 4 is charged only when the request item has IsIndividualInvoice set to
            // true; otherwise the result is -177.
            if (u.OverrideBlank(drInfo["InvoiceType"], 0L) == 4 && !Convert.ToBoolean(invoice["IsIndividualInvoice"]))
            {
                appendError("-177", "row", "", "NJAdmin");
                return;
            }

            // Validation
            if (u.OverrideNull(drInfo["CCNumber"]).Length == 0)
            {
                // Checks run in order: no stored card gives -171, an existing paid reference gives
                // -172, and a missing street, ZIP or CVV adds an invoice comment and gives -175.
                appendError("-171", "row", "", "NJAdmin");
                return;
            }
            else if (u.OverrideNull(drInfo["PaidReference"]).Length > 0)
            {
                appendError("-172", "row", "", "NJAdmin");
                return;
            }
            else if (
                    u.OverrideNull(drInfo["CCStreet"]).Length == 0
                    || u.OverrideNull(drInfo["CCZIP"]).Length == 0
                    || u.OverrideNull(drInfo["CCCCV"]).Length == 0
                )
            {
                UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "The Street, Zip, or CCV is missing from the Credit Card information.  2% will be 4%");
                appendError("-175", "row", "", "NJAdmin");
                return;
            }
            else if (u.OverrideBlank(drInfo["InvoiceAmount"], 0L) > 0)
            {
                // Build CC structure
                string sCompanyName = Convert.ToString(drInfo["CompanyName"]);
                // The charge runs only when InvoiceAmount is above 0; the fields below fill the
                // charge object from the stored send info.
                objChargeMgr.Address = u.OverrideNull(drInfo["CCStreet"]);
                objChargeMgr.PostalCode = u.OverrideNull(drInfo["CCZIP"]);
                // The charge comment is the company name cut to at most 128 characters, with each
                // & then replaced by "and". Because the cut happens first, each & adds two
                // characters back.
                objChargeMgr.Comment = sCompanyName.Substring(0, Math.Min(128, sCompanyName.Length)).Replace("&", "and");
                objChargeMgr.CCLoginID = "paypal";
                // The decrypted card number goes only into the charge object and into the last
                // five characters of the paid reference.
                objChargeMgr.CCNumber = u.Decrypt(Convert.ToString(drInfo["CCNumber"]));
                objChargeMgr.CVV = u.OverrideNull(drInfo["CCCCV"]);
                // The expiry value is split by position: its first two characters are the month
                // and everything after them is the year.
                objChargeMgr.ExpMonth = drInfo["CCExpDate"].ToString().Substring(0, 2);
                objChargeMgr.ExpYear = drInfo["CCExpDate"].ToString().Substring(2);
                // The charged amount is InvoiceTotalWithTax rounded to 2 decimal places, so tax is
                // included even though the gate above tests InvoiceAmount. A null total becomes 0.
                objChargeMgr.Amount = Math.Round(((double)u.OverrideNull(drInfo["InvoiceTotalWithTax"], (double)0d)), 2);
                objChargeMgr.CardHolderName = Convert.ToString(drInfo["CCName"]);
                objChargeMgr.InvoiceNumber = Convert.ToString(drInfo["InvoiceNumber"]);

                // When the CreditCardTestMode setting is "true" in any case, the charge object is
                // put in test mode.
                if (u.GetAppSetting("CreditCardTestMode").ToLower() == "true")
                    objChargeMgr.TestMode = true;

                // In development mode ProcessCharge is never called, and the invoice is marked
                // paid with a test reference.
                if (u.GetAppSetting("DevelopmentMode").ToLower() == "true")
                {
                    // DevTransactionID
                    bool blnSuccess = true; // Emulate true or false for successful/unsuccessful charge push
                    DateTime today = DateTime.Now;

                    d.RemoveParameters();
                    d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"]));
                    // The test reference is TEST_TRANSACTIONID_ followed by month, day, year,
                    // hour, minute and second run together without padding, then "/...." and the
                    // last five characters of the decrypted card number.
                    d.AddParameter("@PaidReference", "TEST_TRANSACTIONID_" + today.Month + today.Day + today.Year + today.Hour + today.Minute + today.Second + "/...."
                                                + u.Decrypt(drInfo["CCNumber"].ToString()).Substring(u.Decrypt(drInfo["CCNumber"].ToString()).Length - 5));
                    d.AddParameter("@UserKey", userKey);
                    d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - BillCreditCard - sptInvoiceUpdatePaid");

                    d.ExecNonQuery("sptInvoiceUpdatePaid");

                    // A SendPaidInvoice of 0 or null means no email, only a "Not emailing paid
                    // invoice" comment.
                    if (u.OverrideNull(drInfo["SendPaidInvoice"], (long)0) == 0)
                    {
                        LogMessage("Not emailing paid invoice (1) for " + invoice["InvoiceNumber"]);
                        UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "Not emailing paid invoice");
                    }
                    else
                    {
                        LogMessage("Calling SendEmail from BillCreditCard(Dev1) for " + invoice["InvoiceNumber"]);
                        SendEmail(invoice);
                    }


                    // The paid row is read back and passed to PostPaymentProcessing with the
                    // request item as the before image. sendPaidEmail stays false, so that step
                    // adds its own not-emailing comment instead of sending a second copy.
                    d.RemoveParameters();
                    d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"], 0L));
                    ASObject updatedInvoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"));
                    PostPaymentProcessing(updatedInvoice, invoice);
                }
                else
                {
                    // ProcessCharge(true) sends the real charge; true means the card was charged.
                    if (objChargeMgr.ProcessCharge(true))
                    {
                        d.RemoveParameters();
                        d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"]));
                        // The real reference is the gateway transaction ID, then "/....", then the
                        // last five characters of the decrypted card number.
                        d.AddParameter("@PaidReference", objChargeMgr.TransactionID + "/...."
                                                + u.Decrypt(Convert.ToString(drInfo["CCNumber"])).ToString().Substring(u.Decrypt(drInfo["CCNumber"].ToString()).Length - 5));
                        d.AddParameter("@UserKey", userKey);
                        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - BillCreditCard - sptInvoiceUpdatePaid");

                        d.ExecNonQuery("sptInvoiceUpdatePaid");

                        if (u.OverrideNull(drInfo["SendPaidInvoice"], (long)0) == 0)
                        {
                            LogMessage("Not emailing paid invoice (2) for " + invoice["InvoiceNumber"]);
                            UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "Not emailing paid invoice");
                        }
                        else
                        {
                            LogMessage("Calling SendEmail from BillCreditCard(Prod1) for " + invoice["InvoiceNumber"]);
                            SendEmail(invoice);
                        }

                        d.RemoveParameters();
                        d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"], 0L));
                        ASObject updatedInvoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"));
                        PostPaymentProcessing(updatedInvoice, invoice);
                    }
                    else
                    {
                        // Response codes 23 and 24 add the gateway error to the comment and send
                        // the invalid-card email, without a client error.
                        if (Convert.ToDouble(objChargeMgr.ResponseCode) == 23 | Convert.ToDouble(objChargeMgr.ResponseCode) == 24)
                        {
                            UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), objChargeMgr.get_ErrorHTML(false));
                            SendEmail(invoice, 500L);
                        }
                        else if (objChargeMgr.ValidationError)
                        {
                            // Validation errors count as a decline (Declined 1 increments
                            // DeclinedCount), send the invalid-card email and return the gateway
                            // error to the client.
                            UpdateComment(Convert.ToInt64(invoice["InvoiceKey"]), objChargeMgr.get_ErrorHTML(false), 1);
                            SendEmail(invoice, 500L);
                            appendError("There was an error processing the charge: " + objChargeMgr.get_ErrorHTML(false), "row");
                        }
                        else
                        {
                            // Any other failure counts as a decline and returns the error, but
                            // sends no email.
                            UpdateComment(Convert.ToInt64(invoice["InvoiceKey"]), objChargeMgr.get_ErrorHTML(false), 1);
                            appendError("There was an error processing the charge: " + objChargeMgr.get_ErrorHTML(false), "row");
                        }
                    }
                }
            }
            else if (Convert.ToInt64(invoice["InvoiceKey"]) < 0L)
            {
                // Reached only when InvoiceAmount is 0 or less. A negative InvoiceKey gets the
                // review comment and -176, and any other key returns with nothing recorded.
                UpdateComment(Convert.ToInt64(invoice["InvoiceKey"]), "Review - The invoice amount is less than 0");
                appendError("-176", "row", "", "NJAdmin");
                return;
            }
        }

        /// <summary>
        /// Runs follow-up work once a payment has appeared on an invoice: optionally emails the
        /// paid invoice, then makes independent checks that can each raise an issue through
        /// sptIssueInsertFromMonitor or record a prepay period. Several issues can come from one
        /// payment. An exception stops the remaining checks, is logged and becomes -173.
        /// </summary>
        private void PostPaymentProcessing(ASObject updatedInvoice, ASObject originalInvoice = null, bool sendPaidEmail = false)
        {
            // Build a log variable to keep track of companyKey - invoice key (just so it's in one spot)
            string logVariable = Convert.ToString(updatedInvoice["CompanyKey"] + "-" + updatedInvoice["InvoiceKey"]) + ": ";
            try
            {
                LogMessage("**** Start PostPaymentProcessing ****");
                LogMessage("CompanyKey - InvoiceKey: " + logVariable);
                // check if a payment has been added (if payref and paydate were added/updated)
                if (HasPaymentBeenAdded(updatedInvoice, originalInvoice))
                {
                    // All follow-up below requires HasPaymentBeenAdded to be true; otherwise only
                    // a log line is written.
                    LogMessage(logVariable + "Payment Has Been Added");

                    // If and only if they want to send the paid invoice and the invoice amount is greater than $0
                    if ((u.OverrideNull(updatedInvoice["SendPaidInvoice"], (long)0) == 1) & ((u.OverrideNull(updatedInvoice["InvoiceAmount"], (long)0)) > 0) & sendPaidEmail)
                    {
                        // Emails only when SendPaidInvoice is 1, InvoiceAmount is above 0 and the
                        // caller passed sendPaidEmail as true; if any of these is false, a
                        // not-emailing comment is added instead.
                        LogMessage("Calling SendEmail from PostPaymentProcessing for " + updatedInvoice["InvoiceNumber"]);
                        SendEmail(updatedInvoice);
                    }
                    else
                    {
                        LogMessage("Not emailing paid invoice (3) for " + updatedInvoice["InvoiceNumber"]);
                        UpdateComment(Convert.ToInt64(updatedInvoice["InvoiceKey"]), "Not emailing paid invoice");
                    }


                    // When the invoice carries an issue key, an issue is opened from the invoice's
                    // own issue description, instructions and assigned user.
                    if (Convert.ToInt64(updatedInvoice["InvoiceIssuesKey"]) > 0L)
                    {
                        LogMessage(Convert.ToString(logVariable + "Invoice Issue Key = " + updatedInvoice["InvoiceIssuesKey"]));
                        d.RemoveParameters();
                        d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
                        d.AddParameter("@CustomerContactKey", (DBNull.Value));   // Eventually this should be the contact inputting the issue, or just from the person
                        d.AddParameter("@Subject", updatedInvoice["InvoiceIssuesDescription"]);
                        d.AddParameter("@Description", updatedInvoice["InvoiceIssuesInstructions"]);
                        d.AddParameter("@IssueTypeKey", 9);     // This is hard coded right now to Customer Support-Unresolved Incident
                        d.AddParameter("@CurrentStageKey", 78);     // This is hard coded right now to In Review-BugTicket
                        d.AddParameter("@CurrentOwnerKey", updatedInvoice["InvoiceIssuesAssignedUser"]);
                        d.AddParameter("@Priority", 2);
                        d.AddParameter("@IssueFolderKey", (DBNull.Value));
                        d.AddParameter("@ReleaseKey", (DBNull.Value));
                        d.AddParameter("@ReleaseNote", (DBNull.Value));
                        d.AddParameter("@RequestedByKey", (DBNull.Value));
                        d.AddIdentity("@oIdentity");
                        d.ExecNonQuery("sptIssueInsertFromMonitor");
                        LogMessage(logVariable + "Issue added for Invoice Issue");
                    }

                    LogMessage(logVariable + "Check 1");
                    // An on-hold company that is not on a data plan gets a remove-hold issue. The
                    // description depends on whether OtherOpenInvoices is above 0, and in that
                    // case it includes the count.
                    if (u.OverrideNull(updatedInvoice["OnHold"], (long)0) > 0 & u.OverrideNull(updatedInvoice["DataPlanOnly"], (long)0) == 0)
                    {
                        LogMessage(logVariable + "On Hold");
                        d.RemoveParameters();
                        d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
                        d.AddParameter("@CustomerContactKey", (DBNull.Value));   // This remains default on
                        d.AddParameter("@Subject", "Payment made. Remove hold.");

                        // If invoices are still open (this is ok, they've made some payment and it isn't a paypal) then just make a note about it
                        if (u.OverrideNull(updatedInvoice["OtherOpenInvoices"], (long)0) > 0)
                        {
                            d.AddParameter("@Description", "A payment for this customer has been made, but they still have " + u.OverrideNull(updatedInvoice["OtherOpenInvoices"], (long)0) + " invoices outstanding.  Please evaluate the account and any other outstanding invoices, and remove the HOLD if applicable.  If the client is on a data plan, the account should remain on hold since no support is included.");
                        }
                        else
                        {
                            d.AddParameter("@Description", "A payment for this customer has been made, and no other invoices are outstanding.  Please evaluate the account and any other outstanding invoices, and remove the HOLD if applicable.  If removing the hold, please make sure to remove the hold on the test account as well, if applicable.  If the client is on a data plan, the account should remain on hold since no support is included.");
                        }

                        d.AddParameter("@IssueTypeKey", 9);     // This is hard coded right now to Customer Support-Unresolved Incident
                        d.AddParameter("@CurrentStageKey", 78);     // This is hard coded right now to In Review-BugTicket
                        d.AddParameter("@CurrentOwnerKey", 3);     // Fixed owner for now
                        d.AddParameter("@Priority", 2);         // Always High for now
                        d.AddParameter("@IssueFolderKey", (DBNull.Value));
                        d.AddParameter("@ReleaseKey", (DBNull.Value));
                        d.AddParameter("@ReleaseNote", (DBNull.Value));
                        d.AddParameter("@RequestedByKey", (DBNull.Value));
                        d.AddIdentity("@oIdentity");
                        d.ExecNonQuery("sptIssueInsertFromMonitor");
                        LogMessage(logVariable + "Issue added for On Hold");
                    }

                    LogMessage(logVariable + "Check 2");
                    // For invoices that cover new users, the purchase procedure applies the
                    // payment. A ReturnValue of exactly 1 counts as success; anything else opens
                    // an issue asking for a manual update of the company record.
                    if (u.OverrideNull(updatedInvoice["InvoiceIsForNewUsers"], (long)0) > 0)
                    {
                        LogMessage(logVariable + "New Users");
                        d.RemoveParameters();
                        d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
                        d.AddParameter("@InvoiceKey", updatedInvoice["InvoiceKey"]);
                        d.AddParameter("@UserKey", userKey);
                        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - PostPaymentProcessing - spNewPurchasesUpdatePayment");
                        d.ExecNonQuery("spNewPurchasesUpdatePayment");

                        if (d.ReturnValue == 1)
                        {
                            LogMessage(logVariable + "spNewPurchasesUpdatePayment successful");
                        }
                        else
                        {
                            LogMessage(logVariable + "Manual Company Record Update");
                            d.RemoveParameters();
                            d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
                            d.AddParameter("@CustomerContactKey", (DBNull.Value));
                            d.AddParameter("@Subject", "Additional Users Update");
                            d.AddParameter("@Description", "A payment for additional users has been made by this customer.  Please update the company record.");
                            d.AddParameter("@IssueTypeKey", 9);     // Support
                            d.AddParameter("@CurrentStageKey", 78);     // In Review
                            d.AddParameter("@CurrentOwnerKey", 3);     // Fixed owner for now
                            d.AddParameter("@Priority", 2);  
                            d.AddParameter("@IssueFolderKey", (DBNull.Value));
                            d.AddParameter("@ReleaseKey", (DBNull.Value));
                            d.AddParameter("@ReleaseNote", (DBNull.Value));
                            d.AddParameter("@RequestedByKey", (DBNull.Value));
                            d.AddIdentity("@oIdentity");
                            d.ExecNonQuery("sptIssueInsertFromMonitor");
                            LogMessage(logVariable + "Issue added for Manual Company Record Update");
                        }
                    }

                    LogMessage(logVariable + "Check 3");
                    // Prepay invoices look up their hold row, and nothing happens when the invoice
                    // has none.
                    if (u.OverrideNull(updatedInvoice["PrepayInvoice"], (long)0) > 0)
                    {
                        LogMessage(logVariable + "Prepay Invoice");
                        d.RemoveParameters();
                        d.AddParameter("@InvoiceKey", updatedInvoice["InvoiceKey"]);
                        DataRow drOnHold = d.ExecuteDataRow("sptPrepayHoldGet");
                        if (drOnHold != null)
                        {
                            bool prepayOnTime = false;
                            // On time means the invoice was paid on or before the hold's
                            // StartDate, or the hold row's own DatePaid is after StartDate but in
                            // the same month number.
                            if (DateTime.Parse(updatedInvoice["DatePaid"].ToString()) <= DateTime.Parse(drOnHold["StartDate"].ToString())
                                || (DateTime.Parse(drOnHold["DatePaid"].ToString()) > DateTime.Parse(drOnHold["StartDate"].ToString()) && DateTime.Parse(drOnHold["DatePaid"].ToString()).Month == DateTime.Parse(drOnHold["StartDate"].ToString()).Month))
                            {
                                prepayOnTime = true;
                            }

                            if (prepayOnTime)
                            {
                                LogMessage(logVariable + "Prepay added from hold(2)");
                                LogMessage(logVariable + "Prepay On Time");
                                LogMessage(logVariable + "Date Paid = " + DateTime.Parse(drOnHold["DatePaid"].ToString()));
                                LogMessage(logVariable + "Start Date = " + DateTime.Parse(drOnHold["StartDate"].ToString()));
                                d.RemoveParameters();
                                d.AddParameter("@InvoiceKey", updatedInvoice["InvoiceKey"]);
                                // On-time payments pass only the invoice key and user, with
                                // company and dates left null.
                                d.AddParameter("@CompanyKey", (DBNull.Value));
                                d.AddParameter("@StartDate", (DBNull.Value));
                                d.AddParameter("@EndDate", (DBNull.Value));
                                d.AddParameter("@UserKey", userKey);
                                d.AddParameter("@UpdatedByComponent", "batch_invoice.aspx.vb - PostPaymentProcessing 1 - sptPrepayInsertFromHold");
                                d.ExecNonQuery("sptPrepayInsertFromHold");
                                LogMessage(logVariable + "Prepay added from hold(1)");
                            }
                            else if (DateTime.Parse(updatedInvoice["DatePaid"].ToString()) > DateTime.Parse(drOnHold["StartDate"].ToString()) && DateTime.Parse(updatedInvoice["DatePaid"].ToString()).Month != DateTime.Parse(drOnHold["StartDate"].ToString()).Month)
                            {
                                // Late means paid after StartDate in a different month. The prepay
                                // period is then moved to start on the first of the month paid,
                                // keeping its original length in months.
                                LogMessage(logVariable + "Prepay Late");
                                LogMessage(logVariable + "Date Paid = " + updatedInvoice["DatePaid"].ToString());
                                LogMessage(logVariable + "Start Date = " + drOnHold["StartDate"].ToString());
                                DateTime dtDatePaid = DateTime.Parse(updatedInvoice["DatePaid"].ToString());
                                DateTime endDate = DateTime.Parse(drOnHold["EndDate"].ToString());
                                DateTime startDate = DateTime.Parse(drOnHold["StartDate"].ToString());
                                DateTime dayAfterEnd = endDate.AddDays(1);
                                // Month count of the original period: a start in month 1 with an
                                // end on the last day of month 6 gives a day-after-end in month 7,
                                // so 7 - 1 = 6 months.
                                int numOfMonthFromPrepay = (dayAfterEnd.Year - startDate.Year) * 12 + dayAfterEnd.Month - startDate.Month;
                                d.RemoveParameters();
                                d.AddParameter("@InvoiceKey", updatedInvoice["InvoiceKey"]);
                                d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
                                // Paid on day 17 of month 3: the start is day 17 minus 16 days,
                                // the first of month 3, and the end is six months later minus a
                                // day, the last day of month 8.
                                d.AddParameter("@StartDate", dtDatePaid.AddDays(-(dtDatePaid.Day - 1)));
                                d.AddParameter("@EndDate", dtDatePaid.AddDays(-(dtDatePaid.Day - 1)).AddMonths(numOfMonthFromPrepay).AddDays(-1));
                                d.AddParameter("@UserKey", userKey);
                                d.AddParameter("@UpdatedByComponent", "batch_invoice.aspx.vb - PostPaymentProcessing 2 - sptPrepayInsertFromHold");
                                d.ExecNonQuery("sptPrepayInsertFromHold");
                            }
                        }
                    }

                    LogMessage(logVariable + "Check 4");
                    // Only a PaymentType of exactly "AMEX" raises the surcharge-removal issue.
                    if (u.OverrideNull(updatedInvoice["PaymentType"], "") == "AMEX")
                    {
                        LogMessage(logVariable + "AMEX payment");
                        d.RemoveParameters();
                        d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
                        d.AddParameter("@CustomerContactKey", (DBNull.Value));
                        d.AddParameter("@Subject", "AMEX Invoice Paid");
                        d.AddParameter("@Description", "Remove 3%");
                        d.AddParameter("@IssueTypeKey", 9);     // Support
                        d.AddParameter("@CurrentStageKey", 78);     // In Review
                        d.AddParameter("@CurrentOwnerKey", 3);     // Fixed owner for now
                        d.AddParameter("@Priority", 2);  
                        d.AddParameter("@IssueFolderKey", (DBNull.Value));
                        d.AddParameter("@ReleaseKey", (DBNull.Value));
                        d.AddParameter("@ReleaseNote", (DBNull.Value));
                        d.AddParameter("@RequestedByKey", (DBNull.Value));
                        d.AddIdentity("@oIdentity");
                        d.ExecNonQuery("sptIssueInsertFromMonitor");
                        LogMessage(logVariable + "Issue added for AMEX payment");
                    }
                }
                else
                {
                    LogMessage(logVariable + "A payment WAS NOT added.");
                }
            }
            catch (Exception ex)
            {
                // The catch covers every check, so a failure in one skips the checks after it.
                LogMessage(logVariable + "***Error in PostPaymentProcessing-->" + ex.Message);
                appendError("-173", "row", "", "NJAdmin");
            }

            LogMessage("CompanyKey - InvoiceKey: " + logVariable);
            LogMessage(logVariable + "**** End PostPaymentProcessing ****");
        }

        /// <summary>
        /// True only when the invoice had neither a paid reference nor a paid date before, and now
        /// has both (ignoring spaces). A blank original with only a new date gives false, as does
        /// an original that already had a reference.
        /// </summary>
        private bool HasPaymentBeenAdded(ASObject updatedInvoice, ASObject originalInvoice)
        {
            bool hasPaymentBeenAdded = false;
            string originalPaidRef = u.OverrideNull(originalInvoice["PaidReference"], "");
            string originalDatePaid = u.OverrideNull(originalInvoice["DatePaid"], "");
            string newPaidRef = u.OverrideNull(updatedInvoice["PaidReference"], "");
            string newDatePaid = u.OverrideNull(updatedInvoice["DatePaid"], "");

            // This happens if there was no payment information when the invoice was opened, but now there is
            if (originalPaidRef.Trim().Length <= 0 & originalDatePaid.Trim().Length <= 0 & newPaidRef.Trim().Length > 0 & newDatePaid.Trim().Length > 0)
            {
                hasPaymentBeenAdded = true;
            }
            else
            {
                hasPaymentBeenAdded = false;
            }

            return hasPaymentBeenAdded;
        }

        /// <summary>
        /// Marks selected invoices as paid by ACH on parms["ReconciliationDate"], recalculates them
        /// and runs payment follow-up, with the paid email when the invoice asks for it; needs
        /// bill_invoicing. Failures for one invoice give -174 and the loop goes on.
        /// </summary>
        public ASObject UpdateACHPaidDate(ASObject request)
        {
            if (!initRequest(request))
                return response;

            LogMessage("***Starting UpdateACHPaidDate***");
            if (!hasRight("bill_invoicing"))
                return setResponseAccessDenied();

            string invoiceKeys = u.OverrideBlank(parms["invoiceKeys"]);
            string reconciliationDate = u.OverrideBlank(parms["ReconciliationDate"]);
            ASObject updatedInvoice = null;

            // Runs only when invoiceKeys is non-empty; the invoices array supplies the items
            // processed below.
            if (!string.IsNullOrEmpty(u.OverrideBlank(parms["invoiceKeys"], "")))
            {
                var selectedInvoicesArray = (object[])parms["invoices"];
                if (selectedInvoicesArray.Length > 0)
                {
                    foreach (ASObject so in selectedInvoicesArray)
                    {
                        // For a positive key, the stored row is captured before the update as the
                        // snapshot for payment follow-up.
                        if (Convert.ToInt64(so["InvoiceKey"]) > 0)
                        {
                            d.RemoveParameters();
                            d.AddParameter("@InvoiceKey", u.DBValue(so["InvoiceKey"], 0L));
                            updatedInvoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"));
                        }

                        // Update the ACH info and calculate new amounts
                        d.ExecNonQuery(CommandType.Text,
                            "Update tInvoice Set PaymentType = 'ACH', PaidReference = 'ACH Paid', DatePaid = '" + reconciliationDate.Replace("'", "''") +
                            "' Where InvoiceKey = " + u.OverrideBlank(so["InvoiceKey"], 0L) + " AND DatePaid IS NULL", true);

                        // The update above changes only invoices without a DatePaid, setting the
                        // payment type, a fixed paid reference and the reconciliation date.
                        // Follow-up runs only when ReturnValue is 0.
                        if (d.ReturnValue == 0)
                        {
                            d.RemoveParameters();
                            d.AddParameter("@InvoiceKey", u.DBValue(so["InvoiceKey"]));
                            d.AddParameter("@UserKey", userKey);
                            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.views - UpdateACHPaidDate");
                            // The invoice is recalculated after the payment fields change, and the
                            // new totals are then read back.
                            d.ExecNonQuery("sptInvoiceRecalc");

                            d.RemoveParameters();
                            d.AddParameter("@InvoiceKey", u.DBValue(so["InvoiceKey"], 0L));
                            DataRow updatedInvoiceAmount = d.ExecuteDataRow("sptInvoiceGet");
                            ((Hashtable)data)["invoice"] = u.getASObjectFromDataRow(updatedInvoiceAmount);

                            // data["invoice"] now holds the recalculated row, and SendEmail takes
                            // its key from there, so this order matters. PostPaymentProcessing
                            // gets the request item first and the pre-update snapshot second.
                            PostPaymentProcessing(so, updatedInvoice);
                            LogMessage("Calling SendEmail from UpdateACHPaidDate for " + updatedInvoiceAmount["InvoiceNumber"]);
                            if (u.OverrideNull(updatedInvoiceAmount["SendPaidInvoice"], (long)0) == 1)
                            {
                                SendEmail(so);
                            }

                            // The snapshot is cleared so the next item cannot reuse it when its
                            // own key is not positive.
                            updatedInvoice = null;
                        }
                        else
                        {
                            LogMessage("***UpdateACHPaidDate Error***");
                            LogMessage("Return value=" + d.ReturnValue);
                            appendError("-174", "row", "", "NJAdmin");
                        }
                    }
                }
            }

            return setResponse();
        }

        /// <summary>
        /// Sets the reconciliation date on a comma-separated list of invoice keys, and only on
        /// invoices that already have a DatePaid; needs bill_invoicing.
        /// </summary>
        public ASObject UpdateRecDate(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("bill_invoicing"))
                return setResponseAccessDenied();

            string invoiceKeys = u.OverrideBlank(parms["invoiceKeys"]);
            string reconciliationDate = u.OverrideBlank(parms["ReconciliationDate"]);

            if (!string.IsNullOrEmpty(u.OverrideBlank(parms["invoiceKeys"], "")))
            {
                List<string> keyList = new List<string>();
                // Only entries that parse as longs are kept and written back as numbers: "12, x,
                // 40" becomes "12,40".
                foreach (string key in invoiceKeys.Split(','))
                {
                    long parsedKey;
                    if (long.TryParse(key.Trim(), out parsedKey))
                        keyList.Add(parsedKey.ToString());
                }

                d.ExecNonQuery(CommandType.Text,
                    "Update tInvoice Set ReconciliationDate = '" + reconciliationDate.Replace("'", "''") +
                    "' Where InvoiceKey in (" + string.Join(",", keyList) + ") AND DatePaid IS NOT NULL", true);
            }

            return setResponse();
        }

        /// <summary>
        /// Requests sales tax for an invoice from the tax service and stores the returned total and
        /// transaction ID; needs bill_invoicingedit. Package setup runs only while the loaded flag
        /// is unset.
        /// </summary>
        public ASObject calculateTax(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!loaded("loaded"))
            {
                packageSetup(data, "",
                    "", "", "", "");
            }

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject invObj = (ASObject)parms["invoice"];
            bool zeroAmountOK = Convert.ToBoolean(u.OverrideNull(parms["zeroAmountOverride"], (object)false));

            d.RemoveParameters();
            // The key is read from InvoiceKey, then invoiceKey, and is empty when both are
            // missing.
            d.AddParameter("@InvoiceKey", u.OverrideNull(invObj["InvoiceKey"], u.OverrideNull(invObj["invoiceKey"], "")));
            DataRow drInvoice = d.ExecuteDataRow("sptInvoiceGet");
            // The line list runs with the @InvoiceKey left from the row read above and is stored
            // in data before the tax call.
            ArrayList invoiceLinesArray = d.ExecuteArrayList("sptInvoiceLineGetList");
            ((Hashtable)data)["invoiceLines"] = invoiceLinesArray.ToArray();

            GALTEVIO.Framework.AvalaraAvaTax objAvalaraAvaTax = new GALTEVIO.Framework.AvalaraAvaTax();
            GALTEVIO.Framework.AvaTaxResponse atr = new GALTEVIO.Framework.AvaTaxResponse(null);
            // The tax object is given response rather than the invoice row, so anything it needs
            // must be reachable from there.
            atr = objAvalaraAvaTax.createSalesTaxTransaction(response);

            if (atr.hasError)
            {
                appendError(atr.errorMessage, "row");
            }
            else
            {
                d.RemoveParameters();
                d.AddParameter("@InvoiceKey", u.OverrideNull(invObj["InvoiceKey"], u.OverrideNull(invObj["invoiceKey"], "")));
                // The tax service reply provides totalTax as the stored amount and id as the
                // transaction ID.
                d.AddParameter("@SalesTaxAmount", ((Hashtable)atr.resp)["totalTax"]);
                d.AddParameter("@SalesTaxTransactionID", ((Hashtable)atr.resp)["id"]);
                d.AddParameter("@UserKey", (userKey));
                d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Update - sptInvoiceUpdateSalesTax");

                d.ExecNonQuery("sptInvoiceUpdateSalesTax");
                // Any negative return from the tax update maps to -112.
                if (d.ReturnValue < 0)
                {
                    switch (d.ReturnValue)
                    {
                        default:
                            {
                                appendError("-112", "row", "", "NJAdmin");
                                break;
                            }
                    }
                }
            }

            return setResponse();
        }

        /// <summary>
        /// Re-sends tax adjustments for every invoice in the work list and records the outcome in
        /// the work table; needs the separate bill_salestaxadmin right.
        /// </summary>
        public ASObject adjustInvoices(ASObject request)
        {
            // result IType base invoice
            if (!initRequest(request))
                return response;

            if (!loaded("loaded"))
            {
                packageSetup(data, "",
                    "", "", "", "");
            }

            if (!hasRight("bill_salestaxadmin"))
                return setResponseAccessDenied();

            d.RemoveParameters();
            // The work list comes from wkInvoicesToAdjustGet; an empty list does nothing.
            DataView invoicesForAdjustmentDV = d.ExecuteDataView("wkInvoicesToAdjustGet");
            if(invoicesForAdjustmentDV.Count > 0)
            {
                foreach(DataRowView dr in invoicesForAdjustmentDV)
                {
                    d.RemoveParameters();
                    d.AddParameter("@InvoiceKey", dr["InvoiceKey"]);
                    DataRow drInvoice = d.ExecuteDataRow("sptInvoiceGet");

                    // Only invoices that already have a tax transaction ID are adjusted; the rest
                    // are skipped without a message.
                    if(drInvoice["SalesTaxTransactionID"].ToString().Length > 0)
                    {
                        // The line list reuses the @InvoiceKey parameter set for the invoice read
                        // just above.
                        ArrayList invoiceLinesArray = d.ExecuteArrayList("sptInvoiceLineGetList");
                        ((Hashtable)data)["invoiceLines"] = invoiceLinesArray.ToArray();

                        GALTEVIO.Framework.AvalaraAvaTax objAvalaraAvaTax = new GALTEVIO.Framework.AvalaraAvaTax();
                        GALTEVIO.Framework.AvaTaxResponse atr = new GALTEVIO.Framework.AvaTaxResponse(null);
                        atr = objAvalaraAvaTax.adjustTransaction(response);

                        if (atr.hasError)
                        {
                            d.RemoveParameters();
                            d.AddParameter("@InvoiceKey", dr["InvoiceKey"]);
                            // On failure the service's error message is saved for that invoice and
                            // also added to the response, and the loop continues with the next
                            // invoice.
                            d.AddParameter("@Message", u.OverrideBlank(((ASObject)((Hashtable)atr.resp)["error"])["message"]));
                            d.ExecNonQuery("wkInvoicesToAdjustUpdateMessage");
                            appendError(atr.errorMessage, "row");
                        }
                        else
                        {
                            d.RemoveParameters();
                            d.AddParameter("@InvoiceKey", dr["InvoiceKey"]);
                            d.AddParameter("@Message", "Update successful");
                            d.ExecNonQuery("wkInvoicesToAdjustUpdateMessage");
                        }
                    }
                }
            }

            return setResponse();
        }

        /// <summary>
        /// Voids the invoice's sales tax transaction with the tax service and, on success, sets the
        /// stored SalesTaxAmount to 0; needs bill_invoicingedit.
        /// </summary>
        public ASObject voidInvoice(ASObject request)
        {
            // result IType base invoice
            if (!initRequest(request))
                return response;

            if (!loaded("loaded"))
            {
                packageSetup(data, "",
                    "", "", "", "");
            }

            if (!hasRight("bill_invoicingedit"))
                return setResponseAccessDenied();

            ASObject invoice = (ASObject)parms["invoice"];

            GALTEVIO.Framework.AvalaraAvaTax objAvalaraAvaTax = new GALTEVIO.Framework.AvalaraAvaTax();
            GALTEVIO.Framework.AvaTaxResponse atr = new GALTEVIO.Framework.AvaTaxResponse(null);
            atr = objAvalaraAvaTax.voidTransaction(invoice);

            if (atr.hasError)
            {
                appendError(atr.errorMessage, "row");
            }
            else
            {
                d.RemoveParameters();
                // The key is a long, 0 when blank, and goes into the SQL text as a number.
                d.ExecNonQuery(CommandType.Text, "Update tInvoice Set SalesTaxAmount = 0 Where InvoiceKey = " + u.OverrideBlank(invoice["InvoiceKey"], 0L), true);
            }

            return setResponse();
        }


        /// <summary>
        /// Appends a timestamped line to a fixed log file, except when the PublicSiteAddress
        /// setting contains localhost, in which case nothing is written.
        /// </summary>
        private void LogMessage(string msg)
        {
            if (u.GetAppSetting("PublicSiteAddress").Contains("localhost"))
            {
                return;
            }

            WriteToFile(@"D:\Websites\Admin Plat\platinum\jaldelio\logs\billing.wjlog", DateTime.Now + " " + msg, true);
        }

        /// <summary>
        /// In append mode the text is written with a line break; in overwrite mode the file is
        /// replaced with the text and no trailing newline. The writer is closed after the single
        /// write.
        /// </summary>
        private void WriteToFile(string sPath, string sText, bool bAppend = false)
        {
            System.IO.StreamWriter objOutFile = new System.IO.StreamWriter(sPath, bAppend);

            if (bAppend)
            {
                objOutFile.WriteLine(sText);
            }
            else
            {
                objOutFile.Write(sText);
            }
            objOutFile.Close();
        }

        /// <summary>
        /// Starts as an empty ASObject; full loads in loadInvoice replace it with the value data
        /// held under invoice before that load.
        /// </summary>
        private ASObject originalInvoiceObj = new ASObject();
    }
}
