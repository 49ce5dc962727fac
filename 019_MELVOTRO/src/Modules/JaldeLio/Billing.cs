  /*
   * Handles billing requests from a remote client: batches, invoices with their lines and
   * activations, card and ACH payments, sales tax and invoice emails. Most public methods start
   * with initRequest and a hasRight check, run stored procedures or SQL text through the shared
   * data helper d, and return setResponse() built from the tables and errors gathered on the way.
   * Manual edits, card charges and ACH marking all lead to PostPaymentProcessing, which compares a
   * before and after copy of an invoice and opens follow-up issues only when a payment newly
   * appears. Remote site-admin servers are asked for activation and user-count data through signed
   * XML posts. Because d holds a single parameter list, most steps clear it with RemoveParameters
   * first, and a few reuse the list left by the call before.
   */
  using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Runtime;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using GALTEVIO.Framework;
using GALTEVIO.Framework.Converters;
using Chilkat;
using com.TheSilentGroup.Fluorine;
using System.Web;
using GALTEVIO;

namespace MELVOTRO.Modules.JaldeLio
{
  /// <summary>
  /// Request handler for the billing screens; its state (d, u, parms, data, response, userKey,
  /// companyKey) comes from TransactionEntryBase and is filled by initRequest at the start of each
  /// entry point.
  /// </summary>
  public class Billing: GALTEVIO.Framework.TransactionEntryBase
  {
    /// <summary>
    /// Opening call for the batch dashboard: sets up the package without a form-state name or extra
    /// rights, then adds the batch list for the current calendar year.
    /// </summary>
    public ASObject loadDashboard(ASObject request)
    {
      // When initRequest returns false, the response it has already built is returned unchanged
      // and no database work runs; every entry point below starts the same way.
      if (!initRequest(request, true, false)) return response;
      
      packageSetup(data, "", "", "", "", "");
      // The year comes from the server clock, so the dashboard always opens on the server's
      // current year whatever year the client was viewing.
      getBatchList(DateTime.Now.Year);
      return setResponse();
    }

    public ASObject loadBatch(ASObject request)
    {
      long year;

      if (!initRequest(request, true, false)) return response;

      // A missing or blank "year" falls back to the current year, so a client that sends only the
      // request still gets a list.
      year = u.OverrideBlank(parms["year"], (long)DateTime.Now.Year, "");
      getBatchList(year);

      return setResponse();
    }

    /// <summary>
    /// Shared by loadDashboard and loadBatch; the rows of sptBatchGetList for the given year go
    /// into the response under the name "batches".
    /// </summary>
    private void getBatchList(long year)
    {
      d.RemoveParameters(false);
      d.AddParameter("@BatchYear", year);
      addTable(d.ExecuteDataTable("sptBatchGetList"), "batches");
    }

    public ASObject getBatch(ASObject request)
    {
      string perms;

      if (!initRequest(request, true, false)) return response;

      // This comma-separated list of rights is handed to packageSetup, which lets the client learn
      // which edit, delete and admin rights the user holds for this batch.
      perms = "bill_invoicingedit,bill_invoicingdelete,sys_admin";

      packageSetup(data, "", perms, "", "", "");

      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", parms["batchKey"]);
      addTable(d.ExecuteDataTable("sptBatchGet"), "batch");

      return setResponse();
    }

    public ASObject updateBatch(ASObject request)
    {
      ASObject o;

      if (!initRequest(request, true, false)) return response;
      // Changing a batch needs the edit right; without it the access-denied response is returned
      // before the batch object is read.
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      o = (ASObject)parms["batch"];

      try
      {
        d.RemoveParameters(false);
        // A missing BatchKey becomes 0 through the second argument of DBValue; the other fields
        // pass through DBValue with no fallback.
        d.AddParameter("@BatchKey", u.DBValue(o["BatchKey"], 0));
        d.AddParameter("@BatchDate", u.DBValue(o["BatchDate"]));
        d.AddParameter("@DefaultComment", u.DBValue(o["DefaultComment"]));
        d.AddParameter("@BillingMonth", u.DBValue(o["BillingMonth"]));
        d.AddParameter("@BillingYear", u.DBValue(o["BillingYear"]));
        d.ExecNonQuery("sptBatchUpdate");
      }
      catch (Exception ex)
      {
        // Any exception from building parameters or running the procedure is recorded as error
        // "-100" on the row, and the normal response is still returned.
        appendError("-100", "row");
      }

      return setResponse();
    }

    /// <summary>
    /// Inserts a new batch from the client's batch object and reads the new identity back from an
    /// output parameter.
    /// </summary>
    public ASObject addNewBatch(ASObject request)
    {
      long batchKey = 0;
      ASObject o;

      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      o = (ASObject)parms["batch"];

      try
      {
        d.RemoveParameters(false);
        d.AddParameter("@BatchDate", u.DBValue(o["BatchDate"]));
        d.AddParameter("@DefaultComment", u.DBValue(o["DefaultComment"]));
        d.AddParameter("@BillingMonth", u.DBValue(o["BillingMonth"]));
        d.AddParameter("@BillingYear", u.DBValue(o["BillingYear"]));
        // Declared as an int output parameter so sptBatchInsert can hand back the identity of the
        // inserted row.
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
        d.ExecNonQuery("sptBatchInsert");

        // A null output value becomes 0 here; the key is held only in this local and is not added
        // to the response.
        batchKey = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0);
      }
      catch (Exception ex)
      {
        appendError("-101", "row");
      }

      return setResponse();
    }

    /// <summary>
    /// Copies an existing batch into a new one and reports the new key through addIdentity.
    /// </summary>
    public ASObject copyBatch(ASObject request)
    {
      long batchKey = 0;

      if (!initRequest(request, true, false)) return response;

      try
      {
        ASObject o = (ASObject)parms["batch"];

        d.RemoveParameters(false);
        // Explicit int and varchar types and sizes are given here, unlike most calls in this
        // class, which pass only name and value.
        d.AddParameter("@OldBatchKey", SqlDbType.Int, 16, u.DBValue(o["BatchKey"]));
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "Billing.vb - CopyBatch - sptBatchCopy");
        d.AddParameter("@NewBatchKey", SqlDbType.Int, ParameterDirection.Output);
        d.ExecNonQuery("sptBatchCopy");

        // ErrorCount is converted to a number, so the return value is checked only when the data
        // helper logged no errors during the call.
        if (Convert.ToDouble(d.ErrorCount) == 0)
        {
          // A negative return value from the procedure means failure: the invalid-rights constant
          // maps to "-102" and any other negative value to "-103".
          if (d.ReturnValue < 0)
          {
            if (d.ReturnValue == Constants.INVALID_RIGHTS)
              appendError("-102", "row");
            else
              appendError("-103", "row");
          }
          else
          {
            // Read only on success; on any failure path batchKey stays 0.
            batchKey = Convert.ToInt64(d.GetParameterValue("@NewBatchKey"));
          }
        }

        // Runs on every path that doesn't throw, so the client gets identity 0 when the copy
        // failed or when the helper logged errors.
        addIdentity(batchKey);
      }
      catch (Exception ex)
      {
        appendError("-104", "row");
      }

      return setResponse();
    }

    public ASObject loadInvoiceAging(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      d.RemoveParameters(false);
      // The company filter comes from the session's companyKey, not from the request, so the aging
      // table covers only the signed-in company.
      d.AddParameter("@CompanyKey", companyKey);
      addTable(d.ExecuteDataTable("sptInvoiceAgingGet"), "invoiceAging");
      return setResponse();
    }

    /// <summary>
    /// Loads one invoice header and, unless only the header is asked for, its lines, its
    /// activations and session copies of its paid fields.
    /// </summary>
    public ASObject loadInvoice(ASObject request)
    {
      bool invoiceOnly;

      if (!initRequest(request, true, false)) return response;

      // Setup session and check rights.
      // -------------------------------
      if (!loaded("loaded"))
        packageSetup(data, "InvoiceEditFormState", "bill_invoicing,bill_invoicingedit,bill_invoicingdelete", "", "", "");

      // packageSetup above runs only on the first load, when loaded("loaded") is false; the view
      // right is checked after it on every call.
      if (!hasRight("bill_invoicing", true)) return setResponseAccessDenied();

      invoiceOnly = false;
      // A blank or missing invoiceOnly flag reads as false, so the full load is the default.
      invoiceOnly = u.OverrideBlank(parms["invoiceOnly"], false);

      d.RemoveParameters(false);
      // This @InvoiceKey stays in d's parameter list and is reused by the two list queries further
      // down, which run without RemoveParameters.
      d.AddParameter("@InvoiceKey", parms["invoiceKey"]);

      DataRow dr = d.ExecuteDataRow("sptInvoiceGet");

      // The card number is stored encrypted; when present it is decrypted and all but the last
      // four characters are replaced before the row leaves the server.
      if (u.OverrideBlank(dr["CCNumber"]).ToString().Length > 0)
      {
        string ccNumField = u.Decrypt(dr["CCNumber"].ToString());
        // For example, a decrypted 16-digit value ending in 1234 is sent as "**** **** **** 1234".
        dr["CCNumber"] = "**** **** **** " + ccNumField.Substring(ccNumField.Length - 4);
      }

      if (!invoiceOnly)
      {
        // PaidReference and DatePaid are kept in the user's session, keyed by user key, and blanks
        // are stored as empty strings.
        var s = new AppSession("user", userKey.ToString());
        s.setValue("PaidReference", u.OverrideNull(dr["PaidReference"], ""));
        s.setValue("DatePaid", u.OverrideNull(dr["DatePaid"], ""));

        // Both queries reuse the @InvoiceKey added before sptInvoiceGet, so they must run before
        // anything else clears the parameter list.
        data["lineitems"] = d.ExecuteDataTable("sptInvoiceLineGetList");
        data["activations"] = d.ExecuteDataTable("sptInvoiceGetActivations");
        // Takes whatever data["invoice"] holds before the next statement replaces it with the
        // freshly loaded row.
        originalInvoiceObj = (ASObject)data["invoice"];
      }

      // The header is always returned, whether or not the lines and activations were loaded.
      data["invoice"] = u.getASObjectFromDataRow(dr, false);

      return setResponse();
    }

    public ASObject loadInvoicesForBatch(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      
      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", parms["batchKey"]);
      addTable(d.ExecuteDataTable("sptInvoiceGetList"), "invoices");
      return setResponse();
    }

    /// <summary>
    /// Saves an edited invoice, then re-reads it and runs payment follow-up against a copy taken
    /// before the save.
    /// </summary>
    public ASObject updateInvoice(ASObject request)
    {
      ASObject o;
      ASObject o2 = null;

      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      o = (ASObject)parms["invoice"];

      // The "before" snapshot is read only when the client sends a positive InvoiceKey; otherwise
      // o2 stays null.
      if (u.OverrideBlank(o["InvoiceKey"], (long)0, "") > 0)
      {
        d.RemoveParameters(false);
        d.AddParameter("@InvoiceKey", u.DBValue(o["InvoiceKey"], 0));
        // This row is the pre-update state that PostPaymentProcessing later compares against to
        // decide whether a payment was just added.
        o2 = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"), false);
      }

      try
      {
        d.RemoveParameters(false);
        // Numeric keys and amounts fall back to 0 when blank, text and date fields to DBValue's
        // default, and the two flags go through DBBoolValue.
        d.AddParameter("@InvoiceKey", u.DBValue(o["InvoiceKey"], 0));
        d.AddParameter("@BatchKey", u.DBValue(o["BatchKey"], 0));
        d.AddParameter("@CompanyKey", u.DBValue(o["CompanyKey"], 0));
        d.AddParameter("@InvoiceType", u.DBValue(o["InvoiceType"], 0));
        d.AddParameter("@InvoiceNumber", u.DBValue(o["InvoiceNumber"]));
        d.AddParameter("@InvoiceCreationDate", u.DBValue(o["InvoiceCreationDate"]));
        d.AddParameter("@InvoiceDate", u.DBValue(o["InvoiceDate"]));
        d.AddParameter("@HeaderComment", u.DBValue(o["HeaderComment"]));
        d.AddParameter("@InvoiceAmount", u.DBValue(o["InvoiceAmount"], 0));
        d.AddParameter("@CommissionAmount", u.DBValue(o["CommissionAmount"], 0));
        d.AddParameter("@AppCommission", u.DBValue(o["AppCommission"], 0));
        d.AddParameter("@PaidReference", u.DBValue(o["PaidReference"]));
        d.AddParameter("@Emailed", u.DBBoolValue(o["Emailed"]));
        d.AddParameter("@CollectionComment", u.DBValue(o["CollectionComment"]));
        d.AddParameter("@Comment", u.DBValue(o["Comment"]));
        d.AddParameter("@PaymentType", u.DBValue(o["PaymentType"]));
        d.AddParameter("@DatePaid", u.DBValue(o["DatePaid"]));
        d.AddParameter("@TrainingHours", u.DBValue(o["TrainingHours"], 0));
        d.AddParameter("@ReconciliationDate", u.DBValue(o["ReconciliationDate"]));
        d.AddParameter("@InvoiceIssuesKey", u.DBValue(o["InvoiceIssuesKey"], 0));
        d.AddParameter("@DeclinedCount", u.DBValue(o["DeclinedCount"], 0));
        d.AddParameter("@Quote", u.DBBoolValue(o["Quote"]));
        d.AddParameter("@SalesTaxDocDate", u.DBValue(o["SalesTaxDocDate"]));
        d.AddParameter("@SalesTaxDate", u.DBValue(o["SalesTaxDate"]));
        d.AddParameter("@UserKey", userKey);
        // The user key and this caller tag are passed with each write so the procedure can record
        // who changed the invoice and from where.
        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Update - sptInvoiceUpdate");
        d.ExecNonQuery("sptInvoiceUpdate");

        // Negative return values map to "-110" for invalid rights, "-111" for an invalid request
        // and "-112" for anything else; none of these paths run payment follow-up.
        if (d.ReturnValue < 0)
        {
          switch (d.ReturnValue)
          {
            case Constants.INVALID_RIGHTS:
              appendError("-110", "row");
              break;
            case Constants.INVALID_REQUEST:
              appendError("-111", "row");
              break;
            default:
              appendError("-112", "row");
              break;
          }
        }
        else
        {
          // The invoice is read again after the update so PostPaymentProcessing sees values the
          // procedure may have recalculated, not just what the client sent.
          d.RemoveParameters(false);
          d.AddParameter("@InvoiceKey", u.DBValue(o["InvoiceKey"], 0));
          o = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"), false);

          // sendPaidEmail is true here, so a manual edit that adds a payment can trigger the
          // paid-invoice email when the other conditions hold.
          PostPaymentProcessing(o, o2, true);
        }
      }
      catch (Exception ex)
      {
        appendError("-113", "row");
      }

      return setResponse();
    }

    public ASObject deleteInvoice(ASObject request)
    {
      ASObject o;

      if (!initRequest(request, true, false)) return response;
      // Deleting needs the separate delete right, not the edit right.
      if (!hasRight("bill_invoicingdelete", true)) return setResponseAccessDenied();

      o = (ASObject)parms["invoice"];

      try
      {
        d.RemoveParameters(false);
        // The key is passed as sent, without the DBValue conversion that the update path uses.
        d.AddParameter("@InvoiceKey", o["InvoiceKey"]);
        d.AddParameter("@UserKey", userKey);
        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Delete - sptInvoiceDelete");
        d.ExecNonQuery("sptInvoiceDelete");

        // Every negative return value is reported as the single code "-114".
        if (d.ReturnValue < 0)
        {
          appendError("-114", "row");
        }
      }
      catch (Exception ex)
      {
        appendError("-115", "row");
      }

      return setResponse();
    }

    /// <summary>
    /// Prepares the add-invoice screen: records a UTC start time and returns the line list for
    /// invoice key zero.
    /// </summary>
    public ASObject loadAddModule(ASObject request)
    {
      DateTime start;

      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      // The time is converted to UTC before it goes into data["start"].
      start = DateTime.Now.ToUniversalTime();
      data["start"] = start;

      d.RemoveParameters(false);
      // ZeroValue stands in for the invoice key, so sptInvoiceLineGetList runs for key zero rather
      // than for a real invoice.
      d.AddParameter("@InvoiceKey", d.ZeroValue);

      data["lineitems"] = d.ExecuteDataTable("sptInvoiceLineGetList");
      return setResponse();
    }

    /// <summary>
    /// Entry point for creating an invoice from the client; the work and the response building are
    /// in insertInvoice.
    /// </summary>
    public ASObject newInvoice(ASObject request)
    {
      ASObject invoice;
      object[] lineItems;

      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      invoice = (ASObject)parms["invoice"];
      // lineItems arrives as an object array of ASObjects; insertInvoice reads its Length.
      lineItems = (object[])parms["lineItems"];

      insertInvoice(invoice, lineItems);

      return setResponse();
    }

    /// <summary>
    /// Creates an invoice with a computed number and default zero amounts, then inserts each
    /// supplied line against the new key.
    /// </summary>
    public ASObject insertInvoice(ASObject invoice, object[] lineItems)
    {
      try
      {
        string sql;
        string invoiceNumber;
        int invoiceKey;

        // Get next invoice number
        sql = "Select Max(InvoiceNumber) as NextNum from tInvoice";
        // The next number comes from the highest InvoiceNumber already in tInvoice, read as plain
        // SQL text.
        DataRow dr = d.ExecuteDataRow(CommandType.Text, sql);

        // A row with a null maximum gives 20000 + 1 = "20001"; a maximum of 20457 gives "20458";
        // no row at all gives "20000".
        if (d.Populated)
          invoiceNumber = (u.OverrideNull(dr["NextNum"], (long) 20000) + 1).ToString();
        else
          invoiceNumber = 20000.ToString();

        d.RemoveParameters(false);
        d.AddParameter("@BatchKey", u.DBValue(invoice["BatchKey"], 0));
        d.AddParameter("@CompanyKey", u.DBValue(invoice["CompanyKey"], 0));
        d.AddParameter("@InvoiceType", u.DBValue(invoice["InvoiceType"], 0));
        d.AddParameter("@InvoiceNumber", invoiceNumber);
        // The invoice date is today's date as a short date string, not a value from the client.
        d.AddParameter("@InvoiceDate", Today.ToShortDateString());
        d.AddParameter("@HeaderComment", u.DBValue(invoice["HeaderComment"]));
        // Amounts, commissions, training hours and declined count start at zero, and the payment
        // fields start as NULL; later edits and line inserts fill them.
        d.AddParameter("@InvoiceAmount", d.ZeroValue);
        d.AddParameter("@CommissionAmount", d.ZeroValue);
        d.AddParameter("@AppCommission", d.ZeroValue);
        d.AddParameter("@PaidReference", DBNull.Value);
        d.AddParameter("@Emailed", d.ZeroValue);
        d.AddParameter("@CollectionComment", DBNull.Value);
        d.AddParameter("@Comment", DBNull.Value);
        d.AddParameter("@PaymentType", DBNull.Value);
        d.AddParameter("@DatePaid", DBNull.Value);
        d.AddParameter("@TrainingHours", d.ZeroValue);
        d.AddParameter("@ReconciliationDate", DBNull.Value);
        d.AddParameter("@InvoiceIssuesKey", DBNull.Value);
        d.AddParameter("@DeclinedCount", d.ZeroValue);
        // Only batch, company, type, header comment and the quote flag are taken from the client's
        // invoice object.
        d.AddParameter("@Quote", u.DBValue(invoice["Quote"]));

        d.AddParameter("@UserKey", userKey);
        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.add - Insert - sptInvoiceInsert");
        // The new identity comes back through this output parameter and becomes the key for every
        // line inserted below.
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
        d.ExecNonQuery("sptInvoiceInsert");

        // "-116" marks invalid rights and "-117" any other negative return; no lines are inserted
        // when the header insert fails.
        if (d.ReturnValue < 0)
        {
          switch (d.ReturnValue)
          {
            case Constants.INVALID_RIGHTS:
              appendError("-116", "row");
              break;
            default:
              appendError("-117", "row");
              break;
          }
        }
        else
        {
          // A null identity becomes 0 before the cast to int.
          invoiceKey = (int)u.OverrideNull(d.GetParameterValue("@oIdentity"), (long)0);
          data["invoiceKey"] = invoiceKey;
          data["invoiceNum"] = invoiceNumber;
          // The key is written back into the caller's invoice object as well as into data, so the
          // caller sees the new key.
          invoice["InvoiceKey"] = invoiceKey;

          // The lines are inserted only when the array is non-empty; a null array throws inside
          // the try and is reported as "-118" after the header already exists.
          if (u.OverrideBlank(lineItems.Length, (long)0, "") > 0)
          {
            // One ASObject is reused for every line; its four fields are overwritten each pass,
            // which works because insertLine reads them before returning.
            ASObject lineO = new ASObject();

            foreach (ASObject item in lineItems)
            {
              // Only ProductCode, Amount and Subject are copied, so LevelKey never reaches
              // insertLine from here and its level-billing step is skipped.
              lineO["ProductCode"] = item["ProductCode"];
              lineO["Amount"] = item["Amount"];
              lineO["Subject"] = item["Subject"];
              lineO["InvoiceKey"] = invoiceKey;
              insertLine(lineO);
            }
          }
        }
      }
      catch (Exception ex)
      {
        appendError("-118", "row");
      }

      return setResponse();
    }

    public override ASObject updateData(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      // No errors so far.
      // -----------------
      if (!errorsExist)
      {
        // The "lines" payload is wrapped in a DataManager that sorts rows into inserts, updates
        // and deletes for updateDM.
        DataManager lineDM = new DataManager((ASObject)parms["lines"]);
        // The insert callback is held in a local because updateDM takes it by ref; update and
        // delete are passed as plain method groups.
        DataManager.UpdateMethodCall updateMethod = insertLine;

        // updateDM runs the three callbacks over the "lines" rows, relates them through
        // InvoiceKey, and its key map goes to the client as "keyMap".
        response["keyMap"] =
          updateDM(
            lineDM,
            "lines",
            "InvoiceKey",
            ref updateMethod,
            updateLine,
            deleteLine);
      }

      return setResponse();
    }

    public override ASObject deleteData(ASObject request)
    {
      // Deleting through this entry point only checks the request; no rows are removed here.
      if (!initRequest(request, true, false)) return response;

      return setResponse();
    }

    /// <summary>
    /// Updates one invoice line and, when the line is level-billed, writes its company-level
    /// settings too; it always returns 0.
    /// </summary>
    private long updateLine(ASObject item)
    {
      try
      {
        d.RemoveParameters(false);
        d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
        d.AddParameter("@InvoiceKey", u.DBValue(item["InvoiceKey"]));
        d.AddParameter("@ProductCode", u.DBValue(item["ProductCode"]));
        d.AddParameter("@Subject", u.DBValue(item["Subject"]));
        d.AddParameter("@Amount", u.DBValue(item["Amount"]));
        d.AddParameter("@UserKey", userKey);
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - UpdateLine - sptInvoiceLineUpdate");
        d.ExecNonQuery("sptInvoiceLineUpdate");

        // The two checks are independent: invalid rights gives "-119", invalid request gives
        // "-111", and any other negative value is not reported.
        if (d.ReturnValue < 0)
        {
          if (d.ReturnValue == Constants.INVALID_RIGHTS)
            appendError("-119", "row");

          if (d.ReturnValue == Constants.INVALID_REQUEST)
            appendError("-111", "row");
        }
        else
        {
          // The line is re-read after the update to learn whether it uses level billing.
          d.RemoveParameters(false);
          d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
          DataRow dr = d.ExecuteDataRow("sptInvoiceLineGet");
          // Populated is checked before the row is used, so a line that no longer exists skips the
          // level update.
          if (d.Populated)
          {
            // A null LevelBilling reads as 0, and 0 means no level update.
            int lvlb = (int)u.OverrideNull(dr["LevelBilling"], (long)0);
            int companyLevelKey = 0;
            if (lvlb > 0)
            {
              d.RemoveParameters(false);
              d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
              // This lookup replaces dr, and its CompanyLevelKey decides whether
              // sptCompanyLevelUpdate updates an existing level row or runs with key 0.
              dr = d.ExecuteDataRow("sptCompanyLevelGet");

              if (d.Populated)
              {
                // Both Populated and a non-null row are required before the key is read; otherwise
                // companyLevelKey stays 0.
                if (dr != null)
                {
                  companyLevelKey = (int)u.OverrideNull(dr["CompanyLevelKey"], (long)0);
                }
              }
              d.RemoveParameters(false);
              d.AddParameter("@CompanyLevelKey", companyLevelKey);
              d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
              // LevelKey is passed exactly as the client sent it, while the user count defaults to
              // 0 and the percentage to 18 when null.
              d.AddParameter("@LevelKey", item["LevelKey"]);
              d.AddParameter("@Users", u.OverrideNull(item["UserCount"], (long)0));
              d.AddParameter("@Percentage", u.OverrideNull(item["Percentage"], (long)18));
              d.ExecNonQuery("sptCompanyLevelUpdate");
            }
          }
        }
      }
      catch (Exception ex)
      {
        appendError("-120", "row");
      }

      // The return value carries nothing; updateDM gets 0 whatever happened, and failures show up
      // only as appended errors.
      return 0;
    }

    /// <summary>
    /// Deletes one line through sptInvoiceLineDelete, used by updateData as the delete callback.
    /// </summary>
    private void deleteLine(ASObject item)
    {
      try
      {
        d.RemoveParameters(false);
        d.AddParameter("@InvoiceLineKey", u.DBValue(item["InvoiceLineKey"]));
        d.AddParameter("@UserKey", userKey);
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - Delete - sptInvoiceLineDelete");
        d.ExecNonQuery("sptInvoiceLineDelete");

        if (d.ReturnValue < 0)
        {
          // Only invalid rights ("-121") and invalid request ("-111") are reported; other negative
          // returns are not.
          if (d.ReturnValue == Constants.INVALID_RIGHTS)
            appendError("-121", "row");

          if (d.ReturnValue == Constants.INVALID_REQUEST)
            appendError("-111", "row");
        }
      }
      catch (Exception ex)
      {
        appendError("-122", "row");
      }
    }

    /// <summary>
    /// Inserts one line, stores its new key in data["invoicelinekey"], and writes company-level
    /// settings when the line is level-billed and the item carries a LevelKey.
    /// </summary>
    private long insertLine(ASObject item)
    {
      try
      {
        d.RemoveParameters(false);
        d.AddParameter("@InvoiceKey", u.DBValue(item["InvoiceKey"]));
        d.AddParameter("@ProductCode", u.DBValue(item["ProductCode"]));
        d.AddParameter("@Subject", u.DBValue(item["Subject"]));
        // A blank amount becomes 0 before it is sent, unlike the update path, which passes the
        // amount through DBValue.
        d.AddParameter("@Amount", u.OverrideBlank(item["Amount"], 0d, "", (short)2));
        d.AddParameter("@UserKey", userKey);
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - Insert - sptInvoiceLineInsert");
        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
        d.ExecNonQuery("sptInvoiceLineInsert");

        if (d.ReturnValue < 0)
        {
          if (d.ReturnValue == Constants.INVALID_RIGHTS)
            appendError("-123", "row");

          if (d.ReturnValue == Constants.INVALID_REQUEST)
            appendError("-111", "row");
        }
        else
        {
          // The new line key is kept in data, so it reaches the response and is reused as the
          // parameter for the next two calls.
          data["invoicelinekey"] = d.GetParameterValue("@oIdentity");

          d.RemoveParameters(false);
          d.AddParameter("@InvoiceLineKey", data["invoicelinekey"]);
          DataRow dr = d.ExecuteDataRow("sptInvoiceLineGet");
          // Requires both a found line and a LevelKey entry on the item; items built by
          // insertInvoice have no LevelKey and stop here.
          if ((d.Populated) && (item.ContainsKey("LevelKey")))
          {
            int lvlb = (int)u.OverrideNull(dr["LevelBilling"], (long)0);
            if (lvlb > 0)
            {
              d.RemoveParameters(false);
              // ZeroValue as CompanyLevelKey tells sptCompanyLevelUpdate that no level row exists
              // yet for this new line.
              d.AddParameter("@CompanyLevelKey", d.ZeroValue);
              d.AddParameter("@InvoiceLineKey", data["invoicelinekey"]);
              // A blank LevelKey becomes 0; user count and percentage use the same defaults as
              // updateLine (0 and 18).
              d.AddParameter("@LevelKey", u.OverrideBlank(item["LevelKey"], (long)0, ""));
              d.AddParameter("@Users", u.OverrideNull(item["UserCount"], (long)0));
              d.AddParameter("@Percentage", u.OverrideNull(item["Percentage"], (long)18));
              d.ExecNonQuery("sptCompanyLevelUpdate");
            }
          }
        }
      }
      catch (Exception ex)
      {
        appendError("-124", "row");
      }

      return 0;
    }

    /// <summary>
    /// Asks the hosted database to back up one company, using its own connection instead of the
    /// shared helper d.
    /// </summary>
    public ASObject backupDB(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicing", true)) return setResponseAccessDenied();

      try
      {
        // The connection string comes from the HostedConnectionString app setting, so this
        // procedure runs against a different database from the rest of the class.
        string hostedConnectionString = u.GetAppSetting("HostedConnectionString");
        GALTEVIO.Framework.DAL hostedDal = new GALTEVIO.Framework.DAL(hostedConnectionString);
        hostedDal.RemoveParameters(false);
        hostedDal.AddParameter("@CompanyKey", parms["companyKey"]);
        // EndsWith makes sure the configured backup folder ends with a backslash before it is
        // passed to the procedure.
        hostedDal.AddParameter("@BackupPath", u.EndsWith(u.GetAppSetting("BackupPath"), @"\"));
        hostedDal.ExecNonQuery("spCompanyBackup");
        // ErrorCount is a string here and is compared with "0"; any other value puts the helper's
        // HTML error text into the response.
        if (hostedDal.ErrorCount != "0")
        {
          appendError("Backup Database Error: " + hostedDal.ErrorsHTML(), "row", "", "");
        }

        hostedDal = null;
      }
      catch (Exception ex)
      {
        appendError("-190", "row");
      }

      return setResponse();
    }
    /// <summary>
    /// Runs batch detail generation for one invoice's batch, company and invoice keys, recording
    /// the user and a caller tag.
    /// </summary>
    public ASObject generateDetail(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      ASObject invoice = (ASObject)parms["invoice"];
      try
      {
        d.RemoveParameters(false);
        d.AddParameter("@BatchKey", invoice["BatchKey"]);
        d.AddParameter("@CompanyKey", invoice["CompanyKey"]);
        d.AddParameter("@InvoiceKey", invoice["InvoiceKey"]);
        d.AddParameter("@UserKey", userKey);
        d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateDetail - sptBatchGenerateDetail");
        d.ExecNonQuery("sptBatchGenerateDetail");
      }
      catch (Exception ex)
      {
        appendError("-140", "row");
      }

      return setResponse();
    }

    /// <summary>
    /// Generates a single invoice for one company in a batch, with invoice type 1 and a zero backup
    /// cost.
    /// </summary>
    public ASObject generateInvoice(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      ASObject company = (ASObject)parms["company"];
      ASObject batch = (ASObject)parms["batch"];

      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", batch["BatchKey"]);
      d.AddParameter("@CompanyKey", company["CompanyKey"]);
      // The type is a long literal 1, and the backup cost uses the helper's ZeroValue.
      d.AddParameter("@InvoiceType", 1L);
      d.AddParameter("@BackupCost", d.ZeroValue);
      d.ExecNonQuery("sptBatchGenerateInvoice");

      return setResponse();
    }

    public ASObject generateInvoices(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      ASObject batch = (ASObject)parms["batch"];

      // These batch-wide generators can run long, so the command timeout is raised to 6000 before
      // the procedure is called.
      d.CommandTimeOut = 6000;
      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
      d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
      d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "batch_detail.aspx.vb - GenerateInvoices - sptBatchGenerateInvoices");
      d.ExecNonQuery("sptBatchGenerateInvoices");

      return setResponse();
    }
    /// <summary>
    /// Same pattern as generateInvoices, calling the annual-invoice procedure for the whole batch.
    /// </summary>
    public ASObject generateAnnualInvoices(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      ASObject batch = (ASObject)parms["batch"];

      d.CommandTimeOut = 6000;
      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
      d.AddParameter("@UserKey", userKey);
      d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateAnnualInvoices - sptBatchGenerateAnnualInvoices");
      d.ExecNonQuery("sptBatchGenerateAnnualInvoices");

      return setResponse();
    }

    /// <summary>
    /// Same pattern, calling the hosted-invoice procedure for the batch.
    /// </summary>
    public ASObject generateHostedInvoices(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      ASObject batch = (ASObject)parms["batch"];

      d.CommandTimeOut = 6000;
      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
      d.AddParameter("@UserKey", userKey);
      d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateHostedInvoices - sptBatchGenerateHostedInvoices");
      d.ExecNonQuery("sptBatchGenerateHostedInvoices");

      return setResponse();
    }

    /// <summary>
    /// Same pattern for annual SMA invoices, except the batch object is read before the edit right
    /// is checked.
    /// </summary>
    public ASObject generateAnnualSMAInvoices(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      ASObject batch = (ASObject)parms["batch"];

      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      d.CommandTimeOut = 6000;
      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
      d.AddParameter("@UserKey", userKey);
      d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit- GenerateAnnualSMA - sptBatchGenerateAnnualSMA");
      d.ExecNonQuery("sptBatchGenerateAnnualSMA");

      return setResponse();
    }

    private double GetFileStorageFromServer(string sServerAddress, long lHostedKey, Int16 Port, bool UseSSL)
    {
      double dFileStorage = 0;

      return dFileStorage;
    }

    /// <summary>
    /// Same batch pattern, calling the new-purchase invoice procedure.
    /// </summary>
    public ASObject generateNewPurchaseInvoices(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      ASObject batch = (ASObject)parms["batch"];

      d.CommandTimeOut = 6000;
      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
      d.AddParameter("@UserKey", userKey);
      d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - GenerateNewPurchaseInvoices - sptBatchGenerateNewPurchaseInvoices");
      d.ExecNonQuery("sptBatchGenerateNewPurchaseInvoices");

      return setResponse();
    }

    /// <summary>
    /// Same batch pattern, calling the custom-invoice procedure with explicit parameter types.
    /// </summary>
    public ASObject generateCustomInvoices(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      ASObject batch = (ASObject)parms["batch"];

      d.CommandTimeOut = 6000;
      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
      d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
      d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "batch_detail.aspx.vb - GenerateCustomInvoices - sptBatchGenerateCustomInvoices");
      d.ExecNonQuery("sptBatchGenerateCustomInvoices");

      return setResponse();
    }

    public ASObject deleteBatch(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      // Deleting a whole batch needs its own admin delete right, stricter than the invoice delete
      // right.
      if (!hasRight("bill_invoicingadmindelete", true)) return setResponseAccessDenied();

      ASObject batch = (ASObject)parms["batch"];

      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", u.DBValue(batch["BatchKey"]));
      d.ExecNonQuery("sptBatchDelete");

      // Only the invalid-rights return is turned into an error ("-105"); other negative returns
      // and helper errors give a normal response.
      if (Convert.ToDouble(d.ErrorCount) == 0)
      {
        if (d.ReturnValue < 0)
        {
          if (d.ReturnValue == Constants.INVALID_RIGHTS)
            appendError("-105", "row");
        }
      }

      return setResponse();
    }

    /// <summary>
    /// Lists the servers linked to a batch as "serverList"; the client then calls
    /// getActivationsForServer for each of them.
    /// </summary>
    public ASObject getServersForActivations(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      ASObject batch = (ASObject)parms["batch"];

      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", batch["BatchKey"]);
      addTable(d.ExecuteDataTable("sptServerGetList2"), "serverList");
      return setResponse();
    }

    /// <summary>
    /// Pulls activation records for one invoice's hosted company from its server and stores them
    /// against the batch, then logs an update on the invoice.
    /// </summary>
    public ASObject GetActivationsFromServer(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      ASObject invoice = (ASObject)parms["invoice"];
      string address;
      long serverKey;
      long hostedKey;
      bool useSSL;

      string date1;
      string date2;
      long batchKey;
      Int16 Port;

      // date2 is built as month/lastDay/year from the invoice's billing fields, with DaysInMonth
      // giving the last day.
      date2 = Convert.ToString(invoice["BillingMonth"]?.ToString() + "/");
      date2 += DateTime.DaysInMonth(Convert.ToInt32(invoice["BillingYear"]), Convert.ToInt32(invoice["BillingMonth"])).ToString() + "/" + invoice["BillingYear"]?.ToString();

      // For BillingMonth 4, DaysInMonth gives 30; parsing, adding a day and removing a minute
      // gives 11:59 PM on the 30th, the last minute of the month.
      DateTime dtDate2 = DateTime.Parse(date2);
      dtDate2 = dtDate2.AddDays(1);
      dtDate2 = dtDate2.AddMinutes(-1);
      date2 = dtDate2.ToString();

      // date1 is the first of the billing month in the same month/day/year form.
      date1 = Convert.ToString(invoice["BillingMonth"]?.ToString() + "/1/" + invoice["BillingYear"]?.ToString());
      serverKey = u.OverrideNull(invoice["ServerKey"], (long)0);

      // A missing or zero ServerKey stops the call with "-160" before any network traffic.
      if (serverKey == 0)
      {
        appendError("-160", "row");
        return setResponse();
      }
      hostedKey = Convert.ToInt64(invoice["HostedKey"]);
      batchKey = Convert.ToInt64(invoice["BatchKey"]);

      // The address, SSL flag and port come from the server's database row; a missing row also
      // gives "-160".
      DataRow drServer = getServerRow(serverKey);
      if (drServer == null)
      {
        appendError("-160", "row");
        return setResponse();
      }

      useSSL = u.DBBool(drServer["UseSSL"]);
      address = Convert.ToString(drServer["Address"]);
      // A null port defaults to 80; HTTPPost later switches 80 to 443 when SSL is on.
      Port = Convert.ToInt16(u.OverrideNull(drServer["Port"], (long)80));

      LogMessage("GetActivationsFromServer - HostedKey: " + hostedKey.ToString());
      LogMessage("GetActivationsFromServer - BatchKey: " + batchKey.ToString());
      LogMessage("GetActivationsFromServer - UseSSL: " + useSSL.ToString());
      LogMessage("GetActivationsFromServer - ServerAddress: " + address);

      try
      {
        // Builds a small XML document whose root tag is Request with a GetActivations type and the
        // two month-boundary values as attributes.
        Chilkat.Xml xmlRequest = new Chilkat.Xml();

        xmlRequest.Tag = "Request";
        xmlRequest.AddAttribute("Type", "GetActivations");
        xmlRequest.AddAttribute("Date1", date2);
        xmlRequest.AddAttribute("Date2", date1);
        // An empty string comes back when the post fails or the status isn't 200, and
        // siteAdminReply turns that into error "-490".
        string response = HTTPPost(address, xmlRequest.GetXml(), Port, useSSL);

        // siteAdminReply returns null both for an empty reply and for an error Response document;
        // either way nothing is inserted.
        System.Data.DataSet dsResponse = siteAdminReply(response, address);

        if (dsResponse != null)
        {
          string sRes = "Return from GetActivations is " + response.Length.ToString() + " characters";
          LogMessage(sRes);

          if (dsResponse.Tables.Count > 0)
          {
            d.RemoveParameters(false);
            // Every row of the first table is examined, but only rows belonging to this invoice's
            // hosted company are inserted.
            foreach (DataRow dr in dsResponse.Tables[0].Rows)
            {
              // The owner key wins when present, and the row's CompanyKey is used when it is null;
              // the result must equal hostedKey.
              if ((u.OverrideNull(dr["OwnerCompanyKey"], u.OverrideNull(dr["CompanyKey"], (long)0))) == hostedKey)
              {
                d.RemoveParameters(false);
                d.AddParameter("@BatchKey", u.DBValue(batchKey));
                // The same owner-then-company fallback gives the hosted key that is stored.
                d.AddParameter("@HostedKey", u.DBValue(u.OverrideNull(dr["OwnerCompanyKey"], u.OverrideNull(dr["CompanyKey"], (long)0))));
                d.AddParameter("@ServerKey", serverKey);
                d.AddParameter("@UserName", u.DBValue(dr["FirstName"]?.ToString() + " " + dr["LastName"]?.ToString()));
                d.AddParameter("@DateActivated", u.DBValue(dr["DateActivated"]));
                d.AddParameter("@DateDeactivated", u.DBValue(dr["DateDeactivated"]));
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                // Each activation is inserted on its own; the output identity parameter is
                // declared but not read.
                d.ExecNonQuery("sptActivationsInsert");
              }
            }

            // After the rows are inserted, an update entry is written for the invoice with action
            // "U" and this method's tag.
            d.RemoveParameters(false);
            d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"]));
            d.AddParameter("@UserKey", u.DBValue(userKey));
            d.AddParameter("@Action", u.DBValue("U"));
            d.AddParameter("@UpdatedByComponent", u.DBValue("jaldelio.billing.GetActivationsFromServer"));
            d.ExecNonQuery("sptInvoiceUpdateLogInsert");

          }
        }
        else
        {
          LogMessage("Return from GetActivations is nothing");
        }
      }
      catch (System.Exception ex)
      {
        // Exceptions are written to the billing log with the stack trace and reported to the
        // client as "-161".
        LogMessage("EXCEPTION-GetActivationsFromServer - " + ex.Message + " - " + ex.StackTrace);
        appendError("-161", "row");
      }

      return setResponse();
    }

    /// <summary>
    /// For one server and batch, stores every activation the server returns and then updates each
    /// company's current user count from a second request.
    /// </summary>
    public ASObject getActivationsForServer(ASObject request)
    {
      if (!initRequest(request, true, false)) return this.response;

      ASObject serverRow = (ASObject)parms["server"];
      ASObject batch = (ASObject)parms["batch"];
      string date2 = Convert.ToString(batch["BillingMonth"].ToString() + "/");
      date2 += DateTime.DaysInMonth(Convert.ToInt32(batch["BillingYear"]), Convert.ToInt32(batch["BillingMonth"])).ToString() + "/" + batch["BillingYear"].ToString();

      // Same month-end calculation as GetActivationsFromServer, but the billing fields come from
      // the batch, not an invoice.
      DateTime dtDate2 = Convert.ToDateTime(date2);
      dtDate2 = dtDate2.AddDays(1);
      dtDate2 = dtDate2.AddMinutes(-1);
      date2 = dtDate2.ToString();

      string date1 = Convert.ToString(batch["BillingMonth"].ToString() + "/1/" + batch["BillingYear"].ToString());
      long batchKey = Convert.ToInt64(batch["BatchKey"]);
      long serverKey = Convert.ToInt64(serverRow["ServerKey"]);
      long lHostedServerKey = Convert.ToInt64(serverRow["HostedServer"]);

      DataRow dr = getServerRow(serverKey);
      if (dr == null)
      {
        appendError("-160", "row");
        return setResponse();
      }

      bool useSSL = u.DBBool(dr["UseSSL"]);
      string address = Convert.ToString(dr["Address"]);
      Int16 Port = Convert.ToInt16(u.OverrideNull(dr["Port"], (long)80));

            // Unlike GetActivationsFromServer, these network calls are outside any try block, so a
            // failure leaves this method as an exception.
            Chilkat.Xml xmlRequest = new Chilkat.Xml();
            System.Data.DataSet dsResponse = new DataSet();

            xmlRequest.Tag = "Request";
            xmlRequest.AddAttribute("Type", "GetActivations");
            xmlRequest.AddAttribute("Date1", date2);
            xmlRequest.AddAttribute("Date2", date1);
            string response = HTTPPost(address, xmlRequest.GetXml(), Port, useSSL);

            dsResponse = siteAdminReply(response, address);
            if (dsResponse != null)
            {
                if (dsResponse.Tables.Count > 0)
                {
                    DataView dv = dsResponse.Tables[0].DefaultView;

                    // Some servers return no RightLevel column; the flag is read once and decides
                    // for every row whether the value is copied or set to zero.
                    bool bRightLevel = dsResponse.Tables[0].Columns.Contains("RightLevel");
                    // No company filter is applied here: every activation row from the server is
                    // stored for the batch.
                    foreach (DataRowView drv in dv)
                    {
                        d.RemoveParameters(false);
                        d.AddParameter("@BatchKey", SqlDbType.Int, 16, u.DBValue(batchKey));
                        // As before, OwnerCompanyKey is used when present and CompanyKey when it
                        // is null.
                        d.AddParameter("@HostedKey", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(drv["OwnerCompanyKey"], u.OverrideNull(drv["CompanyKey"], (long)0))));
                        d.AddParameter("@ServerKey", SqlDbType.Int, 16, serverKey);
                        d.AddParameter("@UserName", SqlDbType.VarChar, 100, u.DBValue(drv["FirstName"]?.ToString() + " " + u.DBValue(drv["LastName"])?.ToString()));
                        if (bRightLevel)
                        {
                            d.AddParameter("@RightLevel", SqlDbType.Int, 16, u.OverrideNull(drv["RightLevel"], (long)0));
                        }
                        else
                        {
                            d.AddParameter("@RightLevel", SqlDbType.Int, 16, d.ZeroValue);
                        }
                        d.AddParameter("@DateActivated", SqlDbType.SmallDateTime, 16, u.DBValue(drv["DateActivated"]));
                        d.AddParameter("@DateDeactivated", SqlDbType.SmallDateTime, 16, u.DBValue(drv["DateDeactivated"]));
                        d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                        d.ExecNonQuery("sptActivationsInsert");
                    }
                }

                // The second request, GetUserCount, is sent only when the first reply parsed
                // without error.
                xmlRequest = new Chilkat.Xml();

                xmlRequest.Tag = "Request";
                xmlRequest.AddAttribute("Type", "GetUserCount");
                response = HTTPPost(address, xmlRequest.GetXml(), Port, useSSL);
                dsResponse = siteAdminReply(response, address);
                if (dsResponse != null)
                {
                    if (dsResponse.Tables.Count > 0)
                    {
                        DataView dv = dsResponse.Tables[0].DefaultView;
                        foreach (DataRowView drv in dv)
                        {
                            d.RemoveParameters(false);
                            // Each returned row updates the company that matches both its
                            // CompanyKey (as HostedKey) and this server, so one hosted key can
                            // exist on several servers.
                            d.AddParameter("@CurrentUserCount", u.OverrideNull(drv["UserCount"], (long)0));
                            d.AddParameter("@HostedKey", u.OverrideNull(drv["CompanyKey"], (long)0));
                            d.AddParameter("@ServerKey", serverKey);
                            d.ExecNonQuery(CommandType.Text, "Update tCompany Set CurrentUserCount = @CurrentUserCount Where HostedKey = @HostedKey and ServerKey = @ServerKey");
                        }
                    }
                }

            }

            return setResponse();
    }

    /// <summary>
    /// Reads the server's database row; callers treat a null result as an unknown server.
    /// </summary>
    private DataRow getServerRow(long serverKey)
    {
      d.RemoveParameters(false);
      d.AddParameter("@ServerKey", serverKey);
      return d.ExecuteDataRow("sptServerGet");
    }

    /// <summary>
    /// Turns a site-admin reply into a DataSet, or records an error and returns null.
    /// </summary>
    private DataSet siteAdminReply(string reply, string server)
    {
      if (String.IsNullOrEmpty(reply))
      {
        // An empty reply, which HTTPPost returns on a failed post or a non-200 status, is reported
        // as "-490".
        appendError("-490", "row");
        return null;
      }
      else
      {
        System.Xml.XmlDocument doc = new XmlDocument();
        // Setting XmlResolver to null turns off resolving external resources while the reply is
        // parsed.
        doc.XmlResolver = null;

        doc.LoadXml(reply);
        // A root element named Response is how the server reports a failure; its error attribute
        // and the server address become the error text.
        if (doc.DocumentElement.Name == "Response")
        {
          appendError("Server:" + server + "<br>Error: " + doc.DocumentElement.GetAttribute("error"), "NJAdmin", "", "");
          return null;
        }

        // Any other reply is read as a DataSet, whose tables follow the XML structure of the
        // reply.
        DataSet ds = new DataSet();
        ds.ReadXml(new StringReader(reply));
        return ds;
      }
    }

    /// <summary>
    /// Posts the signed XML body to a site-admin page and returns the body text on status 200, or
    /// an empty string otherwise.
    /// </summary>
    private string HTTPPost(string Server, string Body, Int16 Port, bool UseSSL, string Page = "/services/site_admin.aspx")
        {
      Chilkat.Http http = new Chilkat.Http();
      Chilkat.HttpRequest req = new Chilkat.HttpRequest();
      Chilkat.HttpResponse resp;
      Chilkat.Global glob = new Chilkat.Global();
      // The Chilkat bundle is unlocked before any HTTP object is used.
      glob.UnlockBundle("CHILKAT_UNLOCK_CODE");

      // A server address that holds a path is split so the path comes before the page; see
      // fixSiteAndPage.
      fixSiteAndPage(ref Server, ref Page);
      req.Path = Page;
      req.UsePost();

      string sts = "";
      string sig = "";
      // SiteAdminSign fills the timestamp and signature for the body, and all three go as form
      // parameters named xml, ts and sig.
      u.SiteAdminSign(Body, ref sts, ref sig);
      req.AddParam("xml", Body);
      req.AddParam("ts", sts);
      req.AddParam("sig", sig);

      // Connect and read timeouts are both set to 180.
      http.ConnectTimeout = 180;
      http.ReadTimeout = 180;
      // With SSL on and the default port 80 still set, the port becomes 443; any other port is
      // left alone.
      if (UseSSL & Port == 80) Port = 443;

      resp = http.SynchronousRequest(Server, Port, UseSSL, req);
      // A null response object and any status other than 200 both give an empty string, so callers
      // can't tell them apart.
      if (resp == null) { return ""; }
      if ((resp.StatusCode == 200))
      {
        return resp.BodyStr;
      }
      else
      {
         return "";
      }
    }

    /// <summary>
    /// Moves any path part of the server address to the front of the page path; for example
    /// "srv/app" with the default page becomes server "srv" and page
    /// "/app/services/site_admin.aspx".
    /// </summary>
    private void fixSiteAndPage(ref string server, ref string page)
    {

      long iPath = server.IndexOf("/");
      // The test is greater than zero, so an address that starts with a slash or has no slash is
      // left unchanged.
      if (iPath > 0)
      {
        page = server.Substring((int)iPath) + page;
        server = server.Substring(0, (int)iPath);
      }

    }

    /// <summary>
    /// Removes duplicate activation rows for the batch given in the "batch" parameter.
    /// </summary>
    public ASObject activationsCleanupMultiple(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      ASObject invoice = (ASObject)parms["batch"];

      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", SqlDbType.Int, 16, invoice["BatchKey"]);
      d.ExecNonQuery("sptActivationsCleanupMultiple");

      return setResponse();
    }

    /// <summary>
    /// Returns the companies to invoice for the batch as "companiesToInvoice".
    /// </summary>
    public ASObject getCompaniesForInvoicing(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      ASObject invoice = (ASObject)parms["batch"];

      d.RemoveParameters(false);
      d.AddParameter("@BatchKey", invoice["BatchKey"]);
      addTable(d.ExecuteDataTable("sptBatchGetCompanyList"), "companiesToInvoice");
      return setResponse();
    }

    // Actions to do on individual invoice page
    // ----------------------------------------

    public ASObject emailInvoice(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicing", true)) return setResponseAccessDenied();

      ASObject invoice = (ASObject)parms["invoice"];
      ASObject emailOverrides = (ASObject)parms["emailOverrides"];

      LogMessage(String.Concat("Calling SendEmail from emailInvoice for ", invoice["InvoiceNumber"]));
      // The client's override addresses and message go to SendEmail together with charge-error
      // code 0, so the standard text selection applies.
      SendEmail(invoice["InvoiceKey"], 0, Convert.ToString(emailOverrides["emailToAddresses"]), Convert.ToString(emailOverrides["emailMessage"]));

      return setResponse();
    }

    public ASObject emailInvoices(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicing", true)) return setResponseAccessDenied();

      object[] selectedInvoices;
      ASObject invoice;

      selectedInvoices = (object[])parms["selectedInvoices"];

      // Each selected invoice is emailed on its own to its stored contact address, with no
      // overrides.
      for (int row = 0; row <= selectedInvoices.Length - 1; row++)
      {
        invoice = (ASObject)selectedInvoices[row];

        LogMessage(String.Concat("Calling SendEmail from emailInvoices for ", invoice["InvoiceNumber"]));
        SendEmail(invoice["InvoiceKey"], (int)0);
      }

      return setResponse();
    }
    /// <summary>
    /// Prints one invoice and returns its file path relative to the report folder, using forward
    /// slashes.
    /// </summary>
    public ASObject printInvoice(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicing", true)) return setResponseAccessDenied();

      long invoice = u.OverrideBlank(parms["InvoiceKey"], (long)0, "");
      GALTEVIO.Reports.Admin.Billing printInv = new GALTEVIO.Reports.Admin.Billing();

      string printed = printInv.printInvoice(invoice);
      int iPosition = printed.IndexOf("report_files");
      // The 13 characters removed past the match cover "report_files" (12 characters) and the
      // separator after it, so "...\report_files\a\inv.pdf" becomes "a/inv.pdf".
      printed = printed.Remove(0, iPosition + 13);
      printed = printed.Replace(@"\", "/");
      response.Add("fileName", printed);
        return setResponse();
    }

    /// <summary>
    /// Prints the invoice, builds an HTML message whose wording depends on payment state and charge
    /// result, sends it with the file attached, marks the invoice emailed and adds a comment.
    /// </summary>
    private void SendEmail(object invoice, long ChargeErrorCode = 0, string EmailToOverride="", string EmailMessageOverride = "")
    {
      try
      {
        GALTEVIO.Reports.Admin.Billing printInv = new GALTEVIO.Reports.Admin.Billing();
        // The invoice argument is an object, so it is parsed from its string form at each use.
        string printed = printInv.printInvoice(int.Parse(invoice.ToString()));

        // An empty print result adds a comment, but the method continues.
        if (printed.Length == 0)
        {
          UpdateComment(int.Parse(invoice.ToString()), "There was an error sending the email (file not found)");
        }

        d.RemoveParameters(false);
        d.AddParameter("@InvoiceKey", (long)int.Parse(invoice.ToString()));
        DataRow dr = d.ExecuteDataRow("sptInvoiceGetSendInfo");

        // When no send info is found, the comment goes to the key held in data["invoice"], not to
        // the invoice being sent.
        if (!d.Populated)
        {
          UpdateComment(u.OverrideBlank(((ASObject)data["invoice"])["InvoiceKey"], (long)0, ""), "There was an error sending the email (no info to send)");
        }

        // A blank contact address is noted as a comment; sending still goes ahead, to the override
        // list if there is one.
        if (u.OverrideNull(dr["ContactEmail"]).Length == 0)
        {
          UpdateComment(u.OverrideBlank(((ASObject)data["invoice"])["InvoiceKey"], (long)0, ""), "There was an error sending the email (no to address to send email to)");
        }

        string ccNumField;
        // ACH invoices show the stored ACH account as is; any other payment type uses the card
        // number, which is decrypted before masking.
        if (u.OverrideNull(dr["InvoicePaymentType"], "") == "ACH")
        {
          ccNumField = u.OverrideNull(dr["ACHAccount"], "");
        }
        else
        {
          ccNumField = u.OverrideNull(dr["CCNumber"], "");
        }

        string ccNum = "";
        if (ccNumField.Length > 0)
        {
          if (u.OverrideNull(dr["InvoicePaymentType"], "") != "ACH")
          {
            string ccNumDecrypted = u.Decrypt(ccNumField);
            ccNumField = ccNumDecrypted;
          }
        }

        // Masking keeps the last four characters; for example "123456789" becomes "*****6789", and
        // a value of four characters or fewer is shown unchanged.
        for (int i = 0; i < ccNumField.Length; i++)
        {
          if (i < ccNumField.Length - 4)
          {
            ccNum = ccNum + "*";
          }
          else
          {
            ccNum = ccNum + ccNumField.Substring(i, 1);
          }
        }

        string sMessage = "";

        //Header
        sMessage += "<font face=\"Helvetica Neue, Helvetica, Arial, sans-serif\"><span style=\"font-size:12px;letter-spacing:0.5px\">";

        // An override message from the client comes before the standard wording; the standard text
        // is still added.
        if (EmailMessageOverride.Length > 0)
        {
          sMessage += EmailMessageOverride;
          sMessage += "<br><br>";
        }
        
        // The branches are tried in order: paid, charge code 12, charge code 500, invoice type 4,
        // card or ACH payment type, already emailed, and finally the plain request for payment.
        if (u.OverrideNull(dr["PaidReference"], "").Length > 0)
        {
          sMessage += "Attached is your paid invoice from Evrebex.";
          sMessage += "<br><br>";
          sMessage += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
          sMessage += "<br><br>";
          sMessage += "Thank you,";
        }
        else if (ChargeErrorCode == 12)
        {
          // Code 12 is the only card response code with its own text; BillCreditCard also sends
          // 13, 23 and 24, which fall through to the later branches.
          sMessage += "Attached is your recent invoice from Evrebex. The credit card on file in the name of " + dr["CCName"] + ", with the last four digits of " + ccNum + "has been declined.";
          sMessage += "<br><br>";
          sMessage += "Please complete the payment form below with an updated payment method and email it back to <a href=\"mailto:accounting@evrebex.example\" target=\"_blank\">accounting@evrebex.example</a>.";
          sMessage += "<br><br>";
          sMessage += "<a href=\"https://www.evrebex.example/hubfs/EvrebexPaymentForm.pdf\" target=\"_blank\">https://www.evrebex.example/hubfs/EvrebexPaymentForm.pdf</a>";
          sMessage += "<br><br>";
          sMessage += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
          sMessage += "<br><br>";
          sMessage += "Thank you very much for your prompt attention to this matter.";
        }
        else if (ChargeErrorCode == 500)
        {
          // Code 500 is what BillCreditCard passes after a card validation error.
          sMessage += "Attached is your recent invoice from Evrebex. The credit card on file in the name of " + dr["CCName"] + ", with the last four digits of " + ccNum + "is invalid.";
          sMessage += "<br><br>";
          sMessage += "Please complete the payment form below with an updated payment method and email it back to <a href=\"mailto:accounting@evrebex.example\" target=\"_blank\">accounting@evrebex.example</a>.";
          sMessage += "<br><br>";
          sMessage += "<a href=\"https://www.evrebex.example/hubfs/EvrebexPaymentForm.pdf\" target=\"_blank\">https://www.evrebex.example/hubfs/EvrebexPaymentForm.pdf</a>";
          sMessage += "<br><br>";
          sMessage += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
          sMessage += "<br><br>";
          sMessage += "Thank you very much for your prompt attention to this matter.";
        }
        else if (u.OverrideBlank(dr["InvoiceType"], (long)0, "") == 4)
        {
          // Invoice type 4 asks the customer to confirm a payment method that isn't a card.
          sMessage += "Attached is your invoice from Evrebex.";
          sMessage += "<br><br>";
          sMessage += "We accept Checks, EFTs, and ACH direct debit payments for customizations.";
          sMessage += "<br><br>";
          sMessage += "Can you please confirm the payment method that you will use for this invoice?";
          sMessage += "<br><br>";
          sMessage += "Thank you,";
        }
        else if (u.OverrideNull(dr["InvoicePaymentType"], "") == "ACH" | u.OverrideNull(dr["InvoicePaymentType"], "") == "VISA" | u.OverrideNull(dr["InvoicePaymentType"], "") == "MC" | u.OverrideNull(dr["InvoicePaymentType"], "") == "AMEX")
        {
          // For card and ACH invoices the due date shown is the invoice date in short form, with
          // the masked account ending.
          string dd = DateTime.Parse(dr["InvoiceDate"].ToString()).ToShortDateString();
          sMessage += "Attached is your invoice from Evrebex. This invoice is set to be charged to the account on file ending in " + ccNum + " on the due date of " + dd.ToString() + ". If the due date is on a weekend or holiday, it will be charged on the previous business day.";
          sMessage += "<br><br>";
          sMessage += "If you need to make a change to the payment method for this invoice, please reply to this email or give us a call at the number below.";
          sMessage += "<br><br>";
          sMessage += "Thank you,";
        }
        else if (Convert.ToBoolean(dr["Emailed"]))
        {
          // The Emailed flag from the send info selects the duplicate-copy wording.
          sMessage += "Attached is your invoice from Evrebex. This is a duplicate copy of an invoice that was previously sent out. Please remit payment at your earliest convenience.";
          sMessage += "<br><br>";
          sMessage += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
          sMessage += "<br><br>";
          sMessage += "Thank you,";
        }
        else
        {
          sMessage += "Attached is your invoice from Evrebex. Please remit payment at your earliest convenience.";
          sMessage += "<br><br>";
          sMessage += "Please feel free to contact us with any questions by replying to this email or giving us a call at the number below.";
          sMessage += "<br><br>";
          sMessage += "Thank you,";
        }
        sMessage += "</span></font><br><br><br>";

        //Footer
        string sMessage2 = "";
        // The footer is built separately and appended after the message body in both send
        // branches.
        sMessage2 += "<p><div><font color=\"#00aeef\" face=\"Helvetica Neue, Helvetica, Arial, sans-serif\"><span style=\"font-size:14px;letter-spacing:0.5px\"><b>Evrebex Admin Team</b></span></font>";
        sMessage2 += "<br>";
        sMessage2 += "<a href=\"mailto:billing@evrebex.example\" style=\"color:rgb(129,130,134);font-family:&quot;Helvetica Neue&quot;,Helvetica,Arial,sans-serif;font-size:14px;letter-spacing:0.5px;text-decoration-line:none\" target=\"_blank\">billing@evrebex.example</a></div></p>";
        sMessage2 += "<font face=\"Helvetica Neue, Helvetica, Arial, sans-serif\"><span style=\"font-size:12px;letter-spacing:0.5px\">";
        sMessage2 += "<p><div>100 Sample Ave.</div>";
        sMessage2 += "<div>Springfield, ST 00000</div>";
        sMessage2 += "<div>d:\u00A0\u00A0555.010.0199 x6</div></p>";
        sMessage2 += "<p><div>Join our exclusive <a href=\"https://support.evrebex.example/hc/en-us/community/topics\" target=\"_blank\">Evrebex User Community</a></div>";
        sMessage2 += "<div><span style=\"font-size:10px;letter-spacing:0.5px\">The Evrebex name and logo are exclusive trademarks of Sample Holdings, Inc. and are registered in the USPTO.</br></span></div></p>";
        sMessage2 += "</span></font>";
        GALTEVIO.Framework.SMTP smtp = new GALTEVIO.Framework.SMTP(0);

        // In development mode the subject starts with "TEST--" and names the original contact
        // address, and no blind copy is added.
        if (u.GetAppSetting("DevelopmentMode").ToLower() == "true")
        {
          Array arrEmail;
          if (EmailToOverride.Length > 0)
          {
            // Override addresses replace the stored contact entirely; both are comma-separated
            // lists split into one recipient each.
            arrEmail = EmailToOverride.Split(',');
          }
          else
          {
            arrEmail = u.OverrideNull(dr["ContactEmail"]).Split(',');
          }

          foreach (string sEmailAddress in arrEmail)
            smtp.AddTo(sEmailAddress, "");

          smtp.Subject = String.Concat("TEST--", u.OverrideNull(dr["ContactEmail"], "NO EMAIL"), "--Evrebex Invoice ", dr["InvoiceNumber"]) + " - " + u.OverrideNull(dr["CompanyName"]);
          smtp.From = "billing@evrebex.example";

          smtp.SetHTMLBody(sMessage + sMessage2);
          smtp.AddAttachment(printed);
          smtp.SendIndividual = false;
          smtp.SendMail("", "", 0);
        }
        else
        {
          Array arrEmail;
          if (EmailToOverride.Length > 0)
          {
            arrEmail = EmailToOverride.Split(',');
          }
          else
          {
            arrEmail = u.OverrideNull(dr["ContactEmail"]).Split(',');
          }

          foreach (string sEmailAddress in arrEmail)
            smtp.AddTo(sEmailAddress, "");

					// Production sends also add a fixed blind-copy recipient.
					smtp.AddBcc("bills@evrebex.example", "");

					smtp.Subject = String.Concat("Evrebex Invoice ", dr["InvoiceNumber"]) + " - " + u.OverrideNull(dr["CompanyName"]);
          smtp.From = "billing@evrebex.example";
          smtp.SetHTMLBody(sMessage + sMessage2);
          smtp.AddAttachment(printed);
          smtp.SendIndividual = false;
          smtp.SendMail("", "", 0);
        }

        // No RemoveParameters precedes these, so they are added to whatever the parameter list
        // already holds from earlier calls in this method.
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
        d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "jaldelio.billing.edit - SendEmail - sptInvoiceMarkEmailed");
        d.ExecNonQuery("sptInvoiceMarkEmailed");

        // The comment records the override list when one was given, and the stored contact address
        // otherwise.
        UpdateComment(u.OverrideBlank(int.Parse((invoice.ToString())), (long)0, ""), "Emailed to " + u.OverrideBlank(EmailToOverride, dr["ContactEmail"].ToString()));
      }
      catch(Exception ex)
      {
        // Any exception adds a generic failure comment to the invoice and logs the message;
        // nothing goes into the response errors.
        UpdateComment(u.OverrideBlank(int.Parse((invoice.ToString())), (long)0, ""), "There was an unexpected error sending the email");
        LogMessage("There was an unexpected error sending the email - " + ex.Message.ToString());
      }
    }

		/// <summary>
		/// Prepends a timestamped note to an invoice's comment and adds Declined to its declined
		/// count.
		/// </summary>
		private void UpdateComment(long lInvoiceKey, string sComment, short Declined = 0)
		{
			d.RemoveParameters(false);
			// The existing comment is read first so the new note can go in front of it.
			DataRow dr = d.ExecuteDataRow(CommandType.Text, "Select * from tInvoice Where InvoiceKey = " + lInvoiceKey.ToString());
			if (!(dr["Comment"] is System.DBNull))
			{
				// With an existing comment "A" and a new note "B", the stored text becomes "<now>
				// B A"; the newest note is always first.
				sComment = Convert.ToString(Convert.ToString(System.DateTime.Now) + " " + sComment + " " + dr["Comment"]);
			}
			else
			{
				sComment = Convert.ToString(System.DateTime.Now) + " " + sComment;
			}

			d.RemoveParameters(false);
			d.AddParameter("@Comment", sComment);
			d.AddParameter("@Declined", (long)Declined);
			d.AddParameter("@InvoiceKey", lInvoiceKey);
			// ISNULL treats a missing count as 0, so Declined 1 on a NULL count gives 1, and the
			// default 0 leaves the count unchanged.
			d.ExecNonQuery(CommandType.Text, "Update tInvoice Set Comment = @Comment, DeclinedCount = ISNULL(DeclinedCount, 0) + @Declined where InvoiceKey = @InvoiceKey");
		}
		/// <summary>
		/// Charges one invoice, or each invoice in the "invoices" array when that parameter is
		/// present.
		/// </summary>
		public ASObject billCC(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;
      if (!hasRight("bill_invoicing", true)) return setResponseAccessDenied();

      ASObject invoice = (ASObject)parms["invoice"];

      // A non-blank "invoices" parameter takes priority, and the single "invoice" parameter is
      // ignored.
      if (!string.IsNullOrEmpty(u.OverrideBlank(parms["invoices"], "")))
      {
        var arrray = (object[])parms["invoices"];
        if (arrray.Length > 0)
        {
          foreach (ASObject iO in arrray)
          {
            invoice = (ASObject)iO;
            BillCreditCard(invoice);
          }
        }
      }
      else
      {
        BillCreditCard(invoice);
      }

      return setResponse();
    }
    /// <summary>
    /// Checks that an invoice can be charged, charges the card (or fakes a charge in development
    /// mode), records the result and sends the matching email.
    /// </summary>
    private void BillCreditCard(ASObject invoice)
    {
      // Setup The Charge
      GALTEVIO.Framework.ChargeMgr cm = new GALTEVIO.Framework.ChargeMgr();

      d.RemoveParameters(false);
      d.AddParameter("@InvoiceKey", invoice["InvoiceKey"]);

      DataRow dr = d.ExecuteDataRow("sptInvoiceGetSendInfo");

      // The payment type from the send info, not from the client, decides whether the card can be
      // used.
      string sPayType = u.OverrideNull(dr["InvoicePaymentType"]);

      // The comparison ignores case; only amex, mc and visa get past this check.
      if (sPayType.ToLower() != "amex" & sPayType.ToLower() != "mc" & sPayType.ToLower() != "visa")
      {
        UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), " Invoice payment type must equal Amex, Master Card, or Visa to bill by credit card");
        appendError("-170", "row");
      }
      else if (Convert.ToInt64(u.OverrideNull(dr["InvoiceType"])) == 4 & Convert.ToBoolean(invoice["IsIndividualInvoice"]) == false)
      {
        // Type 4 invoices are charged only when the client marks the call as an individual
        // invoice.
        UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "Please review & manually bill customization");
        appendError("-177", "row");
      }
      else if (u.OverrideNull(dr["CCNumber"]).Length == 0)
      {
        // The checks stop at the first failing rule, each adding its own comment and error code
        // (-170, -177, -171, -172, -175).
        UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "No credit card on file");
        appendError("-171", "row");
      }
      else if (u.OverrideNull(dr["PaidReference"]).Length > 0)
      {
        // A non-blank PaidReference means the invoice was already paid, so it isn't charged again.
        UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "This invoice has already been billed");
        appendError("-172", "row");
      }
      else if (u.OverrideNull(dr["CCStreet"]).Length == 0 | u.OverrideNull(dr["CCZIP"]).Length == 0 | u.OverrideNull(dr["CCCCV"]).Length == 0)
      {
        // Street, ZIP and CVV are all required; any one missing stops the charge.
        UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "The Street, Zip, or CCV is missing from the Credit Card information.  2% will be 4%");
        appendError("-175", "row");
      }
      else
      {
        // Only a positive total with tax is charged; a total of exactly zero does nothing and adds
        // no comment.
        if (u.OverrideBlank(dr["InvoiceTotalWithTax"], (long)0, "") > (long)0)
        {
          cm.Address = u.OverrideNull(dr["CCStreet"]);
          cm.PostalCode = u.OverrideNull(dr["CCZIP"]);
          // Ampersands in the company name become "and" before the name is used as the charge
          // comment.
          cm.Comment = Convert.ToString(dr["CompanyName"]).Replace("&", "and");
          cm.CCLoginID = "VeriSign|YOUR_PARTNER|YOUR_LOGIN";
          cm.CCNumber = u.Decrypt(Convert.ToString(dr["CCNumber"]));
          cm.CVV = u.OverrideNull(dr["CCCCV"]);
          // The stored expiry is split after two characters into month and year; for an MMYY value
          // such as four digits, "MM" goes to ExpMonth and "YY" to ExpYear.
          cm.ExpMonth = dr["CCExpDate"].ToString().Substring(0, 2);
          cm.ExpYear = dr["CCExpDate"].ToString().Substring(2);
          // The total is read with two decimals and rounded again to two places.
          cm.Amount = Math.Round(u.OverrideNull(dr["InvoiceTotalWithTax"], (double)0, (short)2),2);
          cm.CardHolderName = Convert.ToString(dr["CCName"]);
          cm.InvoiceNumber = Convert.ToString(dr["InvoiceNumber"]);

          // The test-mode flag only changes the charge manager; development mode below skips the
          // charge call altogether.
          if (u.GetAppSetting("CreditCardTestMode").ToLower() == "true")
          {
            cm.TestMode = true;
          }


          // In development mode no charge is made; the invoice is marked paid with a made-up
          // reference and then follows the same email and follow-up path as a real charge.
          if (u.GetAppSetting("DevelopmentMode").ToLower() == "true")
          {
            DateTime currentTransaction = DateTime.Now;

            d.RemoveParameters(false);
            d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"], 0));
            // The reference joins the date and time parts without zero padding, then "/...." and
            // the last five characters of the decrypted card number.
            d.AddParameter("@PaidReference", u.DBValue("TEST_TRANSACTIONID_" + currentTransaction.Month.ToString() + currentTransaction.Day.ToString() + currentTransaction.Year.ToString()
                + currentTransaction.Hour.ToString() + currentTransaction.Minute.ToString() + currentTransaction.Second.ToString() + "/...." + u.Decrypt(dr["CCNumber"].ToString()).Substring(u.Decrypt(dr["CCNumber"].ToString()).Length - 5)));
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - BillCreditCard - sptInvoiceUpdatePaid");
            d.ExecNonQuery("sptInvoiceUpdatePaid");

            // Send the invoice to the customer
            if (u.OverrideNull(dr["SendPaidInvoice"], (long)0) == 0)
            {
              // SendPaidInvoice 0 means no paid-invoice email, only a comment.
              LogMessage(string.Concat("Not emailing paid invoice (1) for ", invoice["InvoiceNumber"]));
              UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "Not emailing paid invoice");
            }
            else
            {
              LogMessage(String.Concat("Calling SendEmail from BillCreditCard(Dev1) for ", invoice["InvoiceNumber"]));
              SendEmail(invoice["InvoiceKey"]);
            }

            d.RemoveParameters(false);
            d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"], 0));
            ASObject o = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"), false);
            // PostPaymentProcessing gets the client's invoice as the "before" copy and
            // sendPaidEmail false, so it won't send a second email.
            PostPaymentProcessing(o, invoice);

          }
          else
          if (cm.ProcessCharge())
          {
            // Update the database with the reference
            d.RemoveParameters(false);
            d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"]));
            // The stored reference is the gateway transaction ID, then "/...." and the last five
            // characters of the decrypted card number.
            d.AddParameter("@PaidReference", cm.TransactionID + "/...." + u.Decrypt(Convert.ToString(dr["CCNumber"])).ToString().Substring(u.Decrypt(dr["CCNumber"].ToString()).Length - 5));
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - BillCreditCard - sptInvoiceUpdatePaid");
            d.ExecNonQuery("sptInvoiceUpdatePaid");

            // Send the invoice to the customer
            if (u.OverrideNull(dr["SendPaidInvoice"], (long)0) == 0)
            {
              LogMessage(string.Concat("Not emailing paid invoice (2) for ", invoice["InvoiceNumber"]));
              UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), "Not emailing paid invoice");
            }
            else
            {
              LogMessage(String.Concat("Calling SendEmail from BillCreditCard(Prod1) for ", invoice["InvoiceNumber"]));
              SendEmail(invoice["InvoiceKey"]);
            }

            d.RemoveParameters(false);
            d.AddParameter("@InvoiceKey", u.DBValue(invoice["InvoiceKey"], 0));
            ASObject o = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"), false);
            PostPaymentProcessing(o, invoice);
          }
          else
          if (Convert.ToDouble(cm.ResponseCode) == 23 |
              Convert.ToDouble(cm.ResponseCode) == 24 |
              Convert.ToDouble(cm.ResponseCode) == 12 |
              Convert.ToDouble(cm.ResponseCode) == 13)
          {
            // For these response codes, the gateway's error text is added as a comment with
            // Declined 0, and the next statement sets the declined count to exactly 1.
            UpdateComment(int.Parse(invoice["InvoiceKey"].ToString()), cm.get_ErrorHTML(false), 0);
            // This runs without RemoveParameters, as a text command with the key built into the
            // SQL.
            d.ExecNonQuery(CommandType.Text, "Update tInvoice Set DeclinedCount = 1 where InvoiceKey = " + Convert.ToString(u.SQLKey(invoice["InvoiceKey"])));

            // Send Notice to Customer via an email
            LogMessage(String.Concat("Calling SendEmail from BillCreditCard(Prod1) for ", invoice["InvoiceNumber"], " with response code ", cm.ResponseCode));
            // The gateway response code is passed as ChargeErrorCode; only 12 has its own wording
            // in SendEmail.
            SendEmail(invoice["InvoiceKey"], Convert.ToInt64(cm.ResponseCode));
          }
          else
          if (cm.ValidationError)
          {
            // A validation error adds 1 to the declined count, emails with code 500, and puts the
            // gateway text into the response.
            UpdateComment(Convert.ToInt64(invoice["InvoiceKey"]), cm.get_ErrorHTML(false), 1);

            SendEmail(invoice["InvoiceKey"], 500);
            appendError("There was an error processing the charge: " + cm.get_ErrorHTML(false), "row", "", "");
          }
          else
          {
            // Any other failure adds 1 to the declined count and reports the error, but sends no
            // email.
            UpdateComment(Convert.ToInt64(invoice["InvoiceKey"]), cm.get_ErrorHTML(false), 1);
            appendError("There was an error processing the charge: " + cm.get_ErrorHTML(false), "row", "", "");
          }
        }
        else if (u.OverrideNull(dr["InvoiceTotalWithTax"], (double)0, (short)2) < 0)
        {
          // A negative total is never charged; it is flagged for review as "-176".
          UpdateComment(Convert.ToInt64(invoice["InvoiceKey"]), "Review - The invoice amount is less than 0");
          appendError("-176", "row");
        }
      }
    }

    /// <summary>
    /// Runs only when a payment has just appeared on an invoice: sends the paid email if asked,
    /// opens billing issues, applies prepay dates, and logs each step.
    /// </summary>
    private void PostPaymentProcessing(ASObject updatedInvoice, ASObject originalInvoice = null, bool sendPaidEmail = false)
    {
      // Used as a "company-invoice: " prefix on every log line, so each run's entries can be
      // grouped.
      string invoiceKey =  updatedInvoice["CompanyKey"] + "-" + updatedInvoice["InvoiceKey"] + ": ";

      try
      {
        LogMessage("**** Start PostPaymentProcessing ****");
        LogMessage("CompanyKey - InvoiceKey: " + invoiceKey);
        // Every follow-up below depends on the before and after comparison; without a new payment
        // only a log line is written.
        if (HasPaymentBeenAdded(updatedInvoice, originalInvoice))
        {
          LogMessage(invoiceKey + "Payment Has Been Added");
          // The email goes out only when SendPaidInvoice is 1, the total with tax is above 0 and
          // the caller asked for it; otherwise a comment notes that it wasn't sent.
          if (u.OverrideNull(updatedInvoice["SendPaidInvoice"], (long)0) == 1 & u.OverrideNull(updatedInvoice["InvoiceTotalWithTax"], (long)0) > 0 & sendPaidEmail) // Sending a Paid Invoice -- not when there is $0 due
          {
            LogMessage(String.Concat("Calling SendEmail from PostPaymentProcessing for ", updatedInvoice["InvoiceNumber"]));
            SendEmail(updatedInvoice["InvoiceKey"]);
          }
          else
          {
            LogMessage(String.Concat("Not emailing paid invoice (3) for ", updatedInvoice["InvoiceNumber"]));
            UpdateComment(Convert.ToInt64(updatedInvoice["InvoiceKey"]), "Not emailing paid invoice");
          }
          // A positive InvoiceIssuesKey means the invoice carries an issue to open once paid; its
          // subject, description and assignee come from the invoice row.
          if (Convert.ToInt64(updatedInvoice["InvoiceIssuesKey"]) > 0) // Invoice has an invoice issue, we will need to add an issue for the support team now that they have paid
          {
            LogMessage(invoiceKey + "Invoice Issue Key = " + updatedInvoice["InvoiceIssuesKey"]);
            // Do Issue
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
            d.AddParameter("@CustomerContactKey", DBNull.Value);
            d.AddParameter("@Subject", updatedInvoice["InvoiceIssuesDescription"]);
            d.AddParameter("@Description", updatedInvoice["InvoiceIssuesInstructions"]);
            // Issues opened here all use type 9, stage 78 and priority 2; only the issue-note one
            // is assigned from the invoice, the others to owner 3.
            d.AddParameter("@IssueTypeKey", (long)9); // Billing
            d.AddParameter("@CurrentStageKey", (long)78);
            d.AddParameter("@CurrentOwnerKey", updatedInvoice["InvoiceIssuesAssignedUser"]);
            d.AddParameter("@Priority", (long)2);
            d.AddParameter("@IssueFolderKey", DBNull.Value);
            d.AddParameter("@ReleaseKey", DBNull.Value);
            d.AddParameter("@ReleaseNote", DBNull.Value);
            d.AddParameter("@RequestedByKey", DBNull.Value);
            // AddIdentity adds the output for the new issue key, which isn't read afterwards.
            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("sptIssueInsertFromMonitor");

            LogMessage(invoiceKey + "Issue added for Invoice Issue");

          }
          LogMessage(invoiceKey + "Check 1");
          // The hold-removal issue is opened only when the company is on hold and not on a
          // data-plan-only arrangement.
          if (u.OverrideNull(updatedInvoice["OnHold"], (long)0) > 0 & u.OverrideNull(updatedInvoice["DataPlanOnly"], (long)0) == 0)  // Invoice is on hold
          {
            LogMessage(invoiceKey + "On Hold");
            // Remove Hold
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
            d.AddParameter("@CustomerContactKey", DBNull.Value);
            d.AddParameter("@Subject", "Payment made. Remove hold.");
            // The description changes when other invoices are still open, and gives their count.
            if (u.OverrideNull(updatedInvoice["OtherOpenInvoices"], (long)0) > 0)
            {
              d.AddParameter("@Description", "A payment for this customer has been made, but they still have " + u.OverrideNull(updatedInvoice["OtherOpenInvoices"], (long)0).ToString() + " invoices outstanding.  Please evaluate the account and any other outstanding invoices, and remove the HOLD if applicable.  If the client is on a data plan, the account should remain on hold since no support is included.");
            }
            else
            {
              d.AddParameter("@Description", "A payment for this customer has been made, and no other invoices are outstanding.  Please evaluate the account and any other outstanding invoices, and remove the HOLD if applicable.  If removing the hold, please make sure to remove the hold on the test account as well, if applicable.  If the client is on a data plan, the account should remain on hold since no support is included.");
            }

            d.AddParameter("@IssueTypeKey", (long)9); // Billing
            d.AddParameter("@CurrentStageKey", (long)78);
            d.AddParameter("@CurrentOwnerKey", (long)3);
            d.AddParameter("@Priority", (long)2);
            d.AddParameter("@IssueFolderKey", DBNull.Value);
            d.AddParameter("@ReleaseKey", DBNull.Value);
            d.AddParameter("@ReleaseNote", DBNull.Value);
            d.AddParameter("@RequestedByKey", DBNull.Value);
            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("sptIssueInsertFromMonitor");

            LogMessage(invoiceKey + "Issue added for On Hold");

          }
          LogMessage(invoiceKey + "Check 2");
          // For invoices that pay for new users, the company record is updated by procedure, with
          // a manual issue as fallback.
          if (u.OverrideNull(updatedInvoice["InvoiceIsForNewUsers"], (long)0) > 0)  // New Users
          {
            LogMessage(invoiceKey + "New Users");
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
            d.AddParameter("@InvoiceKey", updatedInvoice["InvoiceKey"]);
            d.AddParameter("@UserKey", userKey);
            d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - PostPaymentProcessing - spNewPurchasesUpdatePayment");
            d.ExecNonQuery("spNewPurchasesUpdatePayment");

            // Only a return value of 1 counts as success; any other value opens an issue asking
            // for the company record to be updated by hand.
            if (d.ReturnValue == 1)
            {
              LogMessage(invoiceKey + "spNewPurchasesUpdatePayment successful");
            }
            else
            {
              LogMessage(invoiceKey + "Manual Company Record Update");
              d.RemoveParameters(false);
              d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
              d.AddParameter("@CustomerContactKey", DBNull.Value);
              d.AddParameter("@Subject", "Additional Users Update");
              d.AddParameter("@Description", "A payment for additional users has been made by this customer.  Please update the company record.");
              d.AddParameter("@IssueTypeKey", (long)9); // Billing
              d.AddParameter("@CurrentStageKey", (long)78);
              d.AddParameter("@CurrentOwnerKey", (long)3);
              d.AddParameter("@Priority", (long)2);
              d.AddParameter("@IssueFolderKey", DBNull.Value);
              d.AddParameter("@ReleaseKey", DBNull.Value);
              d.AddParameter("@ReleaseNote", DBNull.Value);
              d.AddParameter("@RequestedByKey", DBNull.Value);
              d.AddIdentity("@oIdentity");
              d.ExecNonQuery("sptIssueInsertFromMonitor");

              LogMessage(invoiceKey + "Issue added for Manual Company Record Update");
            }
          }
          LogMessage(invoiceKey + "Check 3");
          // Prepay invoices turn a prepay hold into a real prepay period, dated by when the
          // payment arrived.
          if (u.OverrideNull(updatedInvoice["PrepayInvoice"], (long)0) > 0)  // Prepay Start Date Update
          {
            LogMessage(invoiceKey + "Prepay Invoice");

            d.RemoveParameters(false);
            d.AddParameter("@InvoiceKey", updatedInvoice["InvoiceKey"]);
            DataRow drtemp = d.ExecuteDataRow("sptPrepayHoldGet");
            // With no hold row, nothing is done for the prepay.
            if (drtemp != null)
            {
              // On time means paid on or before the hold's start date, or later but in the same
              // month number; only month numbers are compared, not years.
              if (DateTime.Parse(updatedInvoice["DatePaid"].ToString()) <= DateTime.Parse(drtemp["StartDate"].ToString()) | (DateTime.Parse(updatedInvoice["DatePaid"].ToString()) > DateTime.Parse(drtemp["StartDate"].ToString()) & DateTime.Parse(updatedInvoice["DatePaid"].ToString()).Month == DateTime.Parse(drtemp["StartDate"].ToString()).Month)) // On Time
              {
                LogMessage(invoiceKey + "Prepay added from hold(2)");
                LogMessage(invoiceKey + "Prepay On Time");
                LogMessage(invoiceKey + "Date Paid = " + DateTime.Parse(updatedInvoice["DatePaid"].ToString()).ToString());
                LogMessage(invoiceKey + "Start Date = " + DateTime.Parse(drtemp["StartDate"].ToString()).ToString());

                d.RemoveParameters(false);
                d.AddParameter("@InvoiceKey", updatedInvoice["InvoiceKey"]);
                d.AddParameter("@CompanyKey", DBNull.Value);
                d.AddParameter("@StartDate", DBNull.Value);
                d.AddParameter("@EndDate", DBNull.Value);
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@UpdatedByComponent", "batch_invoice.aspx.vb - PostPaymentProcessing 1 - sptPrepayInsertFromHold");
                // With on-time payment the company and dates are passed as NULL, so the procedure
                // uses the values stored on the hold.
                d.ExecNonQuery("sptPrepayInsertFromHold");

                LogMessage(invoiceKey + "Prepay added from hold(1)");
              }
              else if (DateTime.Parse(updatedInvoice["DatePaid"].ToString()) > DateTime.Parse(drtemp["StartDate"].ToString()) & DateTime.Parse(updatedInvoice["DatePaid"].ToString()).Month != DateTime.Parse(drtemp["StartDate"].ToString()).Month)
              {
                LogMessage(invoiceKey + "Prepay Late");
                LogMessage(invoiceKey + "Date Paid = " + updatedInvoice["DatePaid"].ToString());
                LogMessage(invoiceKey + "Start Date = " + drtemp["StartDate"].ToString());

                DateTime payDate = DateTime.Parse(updatedInvoice["DatePaid"].ToString());
                DateTime endDate = DateTime.Parse(drtemp["EndDate"].ToString());
                DateTime startDate = DateTime.Parse(drtemp["StartDate"].ToString());

                // Example: start in month 3 and end on the last day of month 12 of the same year,
                // so end+1 day is in month 1: count = 0*12 + 3 = 3 and diff = 3 - 1 = 2.
                int iMonthCount = ((startDate.Year - endDate.Year) * 12) + (startDate.Month);
                int iMonthDiff = iMonthCount - (endDate.AddDays(1)).Month;

                d.RemoveParameters(false);
                d.AddParameter("@InvoiceKey", updatedInvoice["InvoiceKey"]);
                d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
                // The new period starts on the first of the payment month; with diff 2 and payment
                // in month 5, the end is the first of month 5 minus 2 months minus a day, the last
                // day of month 2.
                d.AddParameter("@StartDate", payDate.AddDays(-(payDate.Day - 1)));
                d.AddParameter("@EndDate", (payDate.AddDays(-(payDate.Day - 1)).AddMonths(-iMonthDiff)).AddDays(-1));
                d.AddParameter("@UserKey", userKey);
                d.AddParameter("@UpdatedByComponent", "batch_invoice.aspx.vb - PostPaymentProcessing 2 - sptPrepayInsertFromHold");
                d.ExecNonQuery("sptPrepayInsertFromHold");
              }
            }
          }
          LogMessage(invoiceKey + "Check 4");
          // An AMEX payment opens an issue to take the AMEX surcharge back off, matched on the
          // exact uppercase value.
          if (u.OverrideNull(updatedInvoice["PaymentType"], "") == "AMEX")  // AMEX Fee Remove
          {
            LogMessage(invoiceKey + "AMEX payment");
            // Remove AMEX 3%
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", updatedInvoice["CompanyKey"]);
            d.AddParameter("@CustomerContactKey", DBNull.Value);
            d.AddParameter("@Subject", "AMEX Invoice Paid");
            d.AddParameter("@Description", "Remove 3%");
            d.AddParameter("@IssueTypeKey", (long)9); // Billing
            d.AddParameter("@CurrentStageKey", (long)78);
            d.AddParameter("@CurrentOwnerKey", (long)3);
            d.AddParameter("@Priority", (long)2);
            d.AddParameter("@IssueFolderKey", DBNull.Value);
            d.AddParameter("@ReleaseKey", DBNull.Value);
            d.AddParameter("@ReleaseNote", DBNull.Value);
            d.AddParameter("@RequestedByKey", DBNull.Value);
            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("sptIssueInsertFromMonitor");

            LogMessage(invoiceKey + "Issue added for AMEX payment");
          }
        }
        else
        {
          LogMessage(invoiceKey + "A payment WAS NOT added.");
        }
      }
      catch (Exception ex)
      {
        // Any exception ends the remaining checks, is logged with the prefix, and is reported as
        // "-173".
        LogMessage(invoiceKey + "***Error in PostPaymentProcessing-->" + ex.Message);
        appendError("-173", "row");
      }

      LogMessage("CompanyKey - InvoiceKey: " + invoiceKey);
      LogMessage(invoiceKey + "**** End PostPaymentProcessing ****");

    }


    /// <summary>
    /// True only when the before copy had neither a paid reference nor a paid date and the after
    /// copy has both.
    /// </summary>
    private bool HasPaymentBeenAdded(ASObject updatedInvoice, ASObject originalInvoice)
    {
      bool bRet = false;

      string originalPaidReference = u.OverrideNull(originalInvoice["PaidReference"], "");
      string originalDatePaid = u.OverrideNull(originalInvoice["DatePaid"], "");
      string updatedPaidReference = u.OverrideNull(updatedInvoice["PaidReference"], "");
      string updatedDatePaid = u.OverrideNull(updatedInvoice["DatePaid"], "");
      // Values that are only whitespace count as blank, so a reference of spaces is not a payment.
      if (originalPaidReference.Trim().Length <= 0 && originalDatePaid.Trim().Length <= 0 && updatedPaidReference.Trim().Length > 0 && updatedDatePaid.Trim().Length > 0)
      {
        bRet = true;
      }
      else
      {
        bRet = false;
      }
      return bRet;
    }

		/// <summary>
		/// Marks selected invoices as paid by ACH on the reconciliation date, then recalculates
		/// each one, runs payment follow-up and may email it.
		/// </summary>
		public ASObject UpdateACHPaidDate(ASObject request)
		{
			if (!initRequest(request, true, false)) return response;

			LogMessage("***Starting UpdateACHPaidDate***");
			if (!hasRight("bill_invoicing", true)) return setResponseAccessDenied();

			// The same reconciliation date is used as DatePaid for every invoice in the call.
			string reconDate = u.OverrideBlank(parms["ReconciliationDate"]);
			ASObject invoice = null;

			// The guard reads "invoiceKeys", but the loop reads "invoices", so the client must
			// send both for any work to happen.
			if (!string.IsNullOrEmpty(u.OverrideBlank(parms["invoiceKeys"], "")))
			{
				var arrray = (object[])parms["invoices"];
				if (arrray.Length > 0)
				{
					foreach (ASObject iO in arrray)
					{
						// Get the old invoice
						if (Convert.ToInt64(iO["InvoiceKey"]) > 0)
						{
							// The before copy is read before the update so PostPaymentProcessing
							// can see that the payment is new.
							d.RemoveParameters(false);
							d.AddParameter("@InvoiceKey", u.DBValue(iO["InvoiceKey"], 0));
							invoice = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"), false);
						}

						// Update the invoice with the ACH paid date

						d.ExecNonQuery(CommandType.Text, "Update tInvoice Set PaymentType = 'ACH', PaidReference = 'ACH Paid', DatePaid = '" + u.SQLEscape(reconDate) + "' Where InvoiceKey = " + u.KeyList(iO["InvoiceKey"]) + " AND DatePaid IS NULL");

						// The update touches only rows with no DatePaid, so invoices already paid
						// are left alone; the rest of the work runs only when ReturnValue is 0.
						if (d.ReturnValue == 0)
						{
							d.RemoveParameters(false);
							d.AddParameter("@InvoiceKey", u.DBValue(iO["InvoiceKey"]));
							d.AddParameter("@UserKey", userKey);
							d.AddParameter("@UpdatedByComponent", "jaldelio.billing.views - UpdateACHPaidDate");
							// The recalculation runs after the paid fields are set, and the
							// invoice is read again after it so the follow-up sees the
							// recalculated totals.
							d.ExecNonQuery("sptInvoiceRecalc");

							d.RemoveParameters(false);
							d.AddParameter("@InvoiceKey", u.DBValue(iO["InvoiceKey"], 0));
							DataRow dr = d.ExecuteDataRow("sptInvoiceGet");


							//   1)after calling sptInvoiceRecalc, we will need to fetch the invoice again
							ASObject updatedInvoice = u.getASObjectFromDataRow(dr, false);
							//   2)call the post payment processing method passing the latest invoice and the old invoice.

							PostPaymentProcessing(updatedInvoice, invoice);

							LogMessage(String.Concat("Calling SendEmail from UpdateACHPaidDate for ", dr["InvoiceNumber"]));
							// The email is sent here directly; PostPaymentProcessing is called
							// with sendPaidEmail false, so it adds a "Not emailing" comment
							// instead of sending.
							if (u.OverrideNull(dr["SendPaidInvoice"], (long)0) == 1)
							{
								// Send the invoice to the customer
								SendEmail(iO["InvoiceKey"]);
							}

							// Cleared so a later invoice whose key is not positive doesn't reuse
							// this snapshot.
							invoice = null;
						}
						else
						{
							LogMessage("***UpdateACHPaidDate Error***");
							LogMessage("Return value=" + d.ReturnValue.ToString());
							appendError("-174", "row");
						}
					}
				}
			}

			return setResponse();
		}

		/// <summary>
		/// Sets the reconciliation date on a list of invoice keys, but only on invoices that
		/// already have a paid date.
		/// </summary>
		public ASObject UpdateRecDate(ASObject request)
		{
			if (!initRequest(request, true, false)) return response;
			if (!hasRight("bill_invoicing", true)) return setResponseAccessDenied();

			string keyList = u.OverrideBlank(parms["invoiceKeys"]);
			string reconDate = u.OverrideBlank(parms["ReconciliationDate"]);

			if (!string.IsNullOrEmpty(u.OverrideBlank(parms["invoiceKeys"], "")))
			{
				// The key list is passed through KeyList and the date through SQLEscape before
				// both are placed in the SQL text.
				d.ExecNonQuery(CommandType.Text, "Update tInvoice Set ReconciliationDate = '" + u.SQLEscape(reconDate) + "' Where InvoiceKey in (" + u.KeyList(keyList) + ") AND DatePaid IS NOT NULL");
			}

			return setResponse();
		}

		/// <summary>
		/// Creates a sales-tax transaction for one invoice and stores the tax amount and
		/// transaction ID, when the invoice qualifies.
		/// </summary>
		public ASObject calculateTax(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      // Setup session and check rights.
      // -------------------------------
      if (!loaded("loaded"))
        packageSetup(data, "", "", "", "", "");

      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();


      ASObject invoice = (ASObject)parms["invoice"];

      // The client may set zeroAmountOverride to get tax calculated on an invoice with no positive
      // amount.
      bool zeroAmountOverride = Convert.ToBoolean(u.OverrideNull(parms["zeroAmountOverride"], false));

      d.RemoveParameters(false);
      // The key is taken from "InvoiceKey" and, when that is null, from the lower-case
      // "invoiceKey" the client may send.
      d.AddParameter("@InvoiceKey", u.OverrideNull(invoice["InvoiceKey"], u.OverrideNull(invoice["invoiceKey"], "")));
      ASObject invoiceOb = u.getASObjectFromDataRow(d.ExecuteDataRow("sptInvoiceGet"), false);
      data["invoiceHeader"] = invoiceOb;

      // Qualifies when the amount is positive or overridden, the country is "US", and the invoice
      // isn't fully paid, meaning DatePaid or PaidReference is blank.
      if ((u.OverrideNull(invoiceOb["InvoiceAmount"], (long)0) > 0 || zeroAmountOverride)
        && u.OverrideBlank(invoiceOb["Country"].ToString(), "") == "US"
        && (u.OverrideNull(invoiceOb["DatePaid"], "").Length <= 0 || u.OverrideBlank(invoiceOb["PaidReference"]).ToString().Length <= 0))
      {
        // Get Lines and put them into an array, and then send that to avatax
        ArrayList dal = d.ExecuteArrayList("sptInvoiceLineGetList");
        // The lines reuse the @InvoiceKey left from sptInvoiceGet; header and lines are stored in
        // data before the tax call, which is given the response object.
        data["invoiceLines"] = dal.ToArray();

        GALTEVIO.Framework.AvalaraAvaTax avTax = new GALTEVIO.Framework.AvalaraAvaTax();
        GALTEVIO.Framework.AvaTaxResponse resp = new AvaTaxResponse(null);
        // A result with hasError puts the service's message into the response and writes nothing
        // to the invoice.
        resp = avTax.createSalesTaxTransaction(response, false);

        if (resp.hasError)
        {
          appendError(resp.errorMessage, "row", "", "");
        }
        else
        {
          d.RemoveParameters(false);
          d.AddParameter("@InvoiceKey", u.OverrideNull(invoice["InvoiceKey"], u.OverrideNull(invoice["invoiceKey"], "")));
          // The tax total and the transaction id from the result are stored on the invoice; a
          // negative return gives "-112".
          d.AddParameter("@SalesTaxAmount", resp.resp["totalTax"]);
          d.AddParameter("@SalesTaxTransactionID", resp.resp["id"]);
          d.AddParameter("@UserKey", userKey);
          d.AddParameter("@UpdatedByComponent", "jaldelio.billing.edit - Update - sptInvoiceUpdateSalesTax");
          d.ExecNonQuery("sptInvoiceUpdateSalesTax");

          if (d.ReturnValue < 0)
          {
            switch (d.ReturnValue)
            {
              default:
                appendError("-112", "row");
                break;
            }
          }
        }
      }

      return setResponse();
    }

    /// <summary>
    /// Goes through the invoices in the adjustment work list, sends each one with a tax transaction
    /// ID to the tax adjustment call, and records the outcome.
    /// </summary>
    public ASObject adjustInvoices(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      // Setup session and check rights.
      // -------------------------------
      if (!loaded("loaded"))
        packageSetup(data, "", "", "", "", "");

      if (!hasRight("bill_salestaxadmin", true)) return setResponseAccessDenied();


      d.RemoveParameters(false);
      // The work list comes from a procedure with no parameters, so it decides which invoices are
      // in it.
      DataView dv = d.ExecuteDataView("wkInvoicesToAdjustGet");
      if (dv.Count > 0)
      {
        foreach (DataRowView dr in dv)
        {
          d.RemoveParameters(false);
          d.AddParameter("@InvoiceKey", dr["InvoiceKey"]);
          DataRow dr1 = d.ExecuteDataRow("sptInvoiceGet");
          // Invoices without a sales-tax transaction ID are skipped and get no message.
          if (dr1["SalesTaxTransactionID"].ToString().Length > 0)
          {
            // The lines reuse the @InvoiceKey set for sptInvoiceGet just above.
            ArrayList dal = d.ExecuteArrayList("sptInvoiceLineGetList");
            data["invoiceLines"] = dal.ToArray();

            GALTEVIO.Framework.AvalaraAvaTax avTax = new GALTEVIO.Framework.AvalaraAvaTax();
            GALTEVIO.Framework.AvaTaxResponse resp = new AvaTaxResponse(null);
            // Each adjustment is sent with the response object, whose data now holds this
            // invoice's lines.
            resp = avTax.adjustTransaction(response);

            if (resp.hasError)
            {
              d.RemoveParameters(false);
              d.AddParameter("@InvoiceKey", dr["InvoiceKey"]);
              // On failure the error message from the result is stored with the work item and the
              // error is also added to the response; on success "Update successful" is stored.
              d.AddParameter("@Message", u.OverrideBlank(((ASObject)resp.resp["error"])["message"]));
              d.ExecNonQuery("wkInvoicesToAdjustUpdateMessage");

              appendError(resp.errorMessage, "row", "", "");
            }
            else
            {
              d.RemoveParameters(false);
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
    /// Voids the invoice's sales-tax transaction and, on success, sets its stored tax amount to 0.
    /// </summary>
    public ASObject voidInvoice(ASObject request)
    {
      if (!initRequest(request, true, false)) return response;

      // Setup session and check rights.
      // -------------------------------
      if (!loaded("loaded"))
        packageSetup(data, "", "", "", "", "");

      if (!hasRight("bill_invoicingedit", true)) return setResponseAccessDenied();

      ASObject invoice = (ASObject)parms["invoice"];

      GALTEVIO.Framework.AvalaraAvaTax avTax = new GALTEVIO.Framework.AvalaraAvaTax();
      GALTEVIO.Framework.AvaTaxResponse resp = new AvaTaxResponse(null);
      // The client's invoice object is passed straight to the void call.
      resp = avTax.voidTransaction(invoice);

      if (resp.hasError)
      {
        appendError(resp.errorMessage, "row", "", "");
      }
      else
      {
        d.RemoveParameters(false);
        // The tax amount is cleared only after a void without error, so a failed void leaves the
        // stored amount unchanged.
        d.ExecNonQuery(CommandType.Text, "Update tInvoice Set SalesTaxAmount = 0 Where InvoiceKey = " + Convert.ToString(u.SQLKey(invoice["InvoiceKey"])));
      }
      return setResponse();

    }


    /// <summary>
    /// Written only by loadInvoice in this class, with the value data["invoice"] held before the
    /// header replaced it.
    /// </summary>
    private ASObject originalInvoiceObj = new ASObject();

    /// <summary>
    /// Appends a timestamped line to the billing log file, unless the public site address contains
    /// "localhost".
    /// </summary>
    private void LogMessage(string msg)
    {
      if (u.GetAppSetting("PublicSiteAddress").Contains("localhost"))
      {
        return;
      }

      // The BillingLogFile app setting gives the path; when it is blank a fixed default path is
      // used.
      WriteToFile(u.OverrideBlank(u.GetAppSetting("BillingLogFile"), @"D:\Websites\Admin Plat\platinum\jaldelio\logs\billing.wjlog"), System.DateTime.Now.ToString() + " " + msg, true);

    }
    /// <summary>
    /// Opens the file for each write and closes it afterwards, so every log call reopens the file.
    /// </summary>
    private void WriteToFile(string sPath, string sText, bool bAppend = false)
    {
      StreamWriter sw = new StreamWriter(sPath, bAppend);

      // In append mode the text ends with a newline; in overwrite mode the file holds exactly the
      // text given.
      if (bAppend)
      {
        sw.WriteLine(sText);
      }
      else
      {
        sw.Write(sText);
      }
      sw.Close();
    }

  }
}
