/*
 * Serves opportunity outcomes over the API: GET reads one outcome by its encrypted key, or lists
 * them all, and places the rows under "opportunityOutcome" in the shared data hashtable. POST and
 * PUT follow the same steps. Each rejects an empty batch or a batch of more than 100 items before
 * doing any work. Otherwise each posted item is mapped to a fixed field set and passed to an EDI
 * importer, which records a success or an error for that item. Conversion keys leave the API
 * encrypted and come back in encrypted form.
 */
using System.Collections;
using System.Collections.Generic;
using System.Web;
using System.Data;
using System;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.CM;
using System.Linq.Expressions;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    public class OpportunityOutcome : APIBase
    {
        public OpportunityOutcome(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// Has no body, so a DELETE request does nothing in this class.
        /// </summary>
        public override void deleteHandler()
        {

        }

        public override void getHandler()
        {
            RemoteObjectRequest roRequest = new RemoteObjectRequest(companyKey, userKey);
            // Stays 0 unless a non-empty opportunityOutcomeKey is supplied.
            Int64 intopportunityOutcomeKey = 0;
            OppOutcome oOppOutcome = new OppOutcome();
            DataTable tbOppOutcomes = new DataTable();

            try
            {
                // singular/plural based on URL
                if(request.QueryString["opportunityOutcomeKey"] != null)
                {
                    // Query strings with keys other than opportunityOutcomeKey fall through to
                    // the full list below.
                    if (!(request.QueryString["opportunityOutcomeKey"] == null))
                    {
                        // A key sent with no value, as in "?opportunityOutcomeKey=", adds error
                        // -504. The empty DataTable created above still goes on to the response
                        // step.
                        if (request.QueryString["opportunityOutcomeKey"].Length > 0)
                        {
                            // The client sends the key encrypted. A decrypted value that is not
                            // numeric makes Convert.ToInt64 throw, and the catch below handles it.
                            intopportunityOutcomeKey = Convert.ToInt64(Decrypt(request.QueryString["opportunityOutcomeKey"]));
                            roRequest.clearParams();
                            roRequest.addParam("opportunityOutcomeKey", intopportunityOutcomeKey);
                            ASObject returnObj = oOppOutcome.getData(roRequest);
						    // The single-item result keeps its rows under data → "table", while
						    // the list call below uses data → "list".
						    tbOppOutcomes = (System.Data.DataTable)((System.Collections.Hashtable)((System.Collections.Hashtable)returnObj)["data"])["table"];
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    // Without an opportunityOutcomeKey, every opportunity outcome is listed.
                    roRequest.clearParams();
                    // No parameters are passed, so the listing is limited only by what
                    // loadOppOutcomes applies for the company and user.
                    ASObject returnObj = oOppOutcome.loadOppOutcomes(roRequest);
					tbOppOutcomes = (System.Data.DataTable)((System.Collections.Hashtable)((System.Collections.Hashtable)returnObj)["data"])["list"];
                }

                // return singular or plural
                if(u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
                {
                    // When isZap resolves to 1, the converted rows are nested one level deeper, as
                    // a one-element array that holds the list. Any other value returns the list
                    // directly.
                    ArrayList ws = new ArrayList();
                    ws.Add(getArrayListFromDataTable(tbOppOutcomes));
                    ((Hashtable)data).Add("opportunityOutcome", ws);
                }
                else
                {
                    ((Hashtable)data).Add("opportunityOutcome", getArrayListFromDataTable(tbOppOutcomes));
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a bad key conversion, becomes an "Unknown error" message,
                // and data may then lack the "opportunityOutcome" entry.
                appendError("Unknown error: " + ex.Message);
            }

        }

        public override void postHandler()
        {
            // start with add
            EDI oEDI = new EDI(EDI.ImportType.OppOutcome, companyKey, userKey);
            ASObject addResponse = new ASObject();
            ASObject responseItem = new ASObject();
            ASObject oppOutcomeData = new ASObject();

            // The size of parms["array"] is read dynamically. For example, 101 items give -500
            // with 429 and 0 items give -501 with 400, and only 1 to 100 items continue. Both
            // checks return before any item is imported.
            if(Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                // exceeds limit of 100 OppOutcomes in one call
                ((Hashtable)addResponse).Clear();
                ((Hashtable)addResponse).Add("error", responseErrors(Convert.ToInt32("-500"), "opportunityOutcome"));
                appendError(addResponse);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }
            else if(Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                // call without any OppOutcomes
                ((Hashtable)addResponse).Clear();
                ((Hashtable)addResponse).Add("error", responseErrors(Convert.ToInt32("-501"), "opportunityOutcome"));
                appendError(addResponse);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            // loop through posted data
            foreach(ASObject item in (IEnumerable)parms["array"])
            {
                // Fresh objects are created for each item so that fields and response entries from
                // one item cannot carry into the next.
                addResponse = new ASObject();
                responseItem = new ASObject();
                oppOutcomeData = new ASObject();

                // build the fields
                addOpportunityOutcomeFields(oppOutcomeData, item);
                // ProcessData returns a hashtable, and an "errors" key in it marks the item as
                // failed.
                responseItem = oEDI.ProcessData(oppOutcomeData);
                if ((((System.Collections.Hashtable)(responseItem)).ContainsKey("errors")))
                {
                    ASObject errs = new ASObject();
                    // An item without a gridKey leaves the gridKey field holding whatever value it
                    // had before.
                    if (u.OverrideBlank(((Hashtable)item)["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(((Hashtable)item)["gridKey"]);
                    }
                    ((Hashtable)errs).Add("error", responseErrors(responseItem, "opportunityOutcome", APIBase.StatusCodes.BAD_REQUEST));
                    appendError(errs);
                    // One failed item does not stop the batch, so a single call can report both
                    // errors and successes.
                    continue;
                }

                // The new key is encrypted before it is returned, the same form that GET expects
                // back.
                if ((((System.Collections.Hashtable)(responseItem)).ContainsKey("OpportunityOutcomeKey")))
                {
                    ((Hashtable)addResponse).Add("opportunityOutcomeKey", Encrypt(Convert.ToString(((System.Collections.Hashtable)(responseItem))["OpportunityOutcomeKey"])));
                }

                ((Hashtable)addResponse).Add("data", item);
                // The posted item is echoed back unchanged under "data" beside its key.
                appendSuccess(addResponse);
            }
        }

        public override void putHandler()
        {
            // Uses the same importer type and the same field mapping as POST. Nothing in this
            // method marks the items as updates, so any difference in outcome comes from the
            // posted fields and ProcessData.
            EDI oEDI = new EDI(EDI.ImportType.OppOutcome, companyKey, userKey);
            ASObject response = new ASObject();
            ASObject responseItem = new ASObject();
            ASObject oppOutcomeData = new ASObject();

            // Applies the same limits as POST: more than 100 items gives -500 with 429, and an
            // empty array gives -501 with 400.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                // exceeds limit of 100 OppOutcomes in one call
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-500"), "opportunityOutcome"));
                appendError(response);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }
            else if(Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                // call without any OppOutcomes
                response.Clear();
                response.Add("error", responseErrors(Convert.ToInt32("-501"), "opportunityOutcome"));
                appendError(response);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            // loop through posted data
            foreach (ASObject item in (IEnumerable)parms["array"])
            {
                response = new ASObject();
                responseItem = new ASObject();
                oppOutcomeData = new ASObject();

                // build the fields
                addOpportunityOutcomeFields(oppOutcomeData, item);
                responseItem = oEDI.ProcessData(oppOutcomeData);
				// A failing item is reported as an error, and the loop moves on to the rest of the
				// batch.
				if ((((System.Collections.Hashtable)(responseItem)).ContainsKey("errors")))
				{
                    ASObject errs = new ASObject();
                    if (u.OverrideBlank(((Hashtable)item)["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(((Hashtable)item)["gridKey"]);
                    }
                    ((Hashtable)errs).Add("error", responseErrors(responseItem, "opportunityOutcome", APIBase.StatusCodes.BAD_REQUEST));
                    appendError(errs);
                    continue;
				}

                // Only results that carry OpportunityOutcomeKey get an encrypted key in the
                // success entry.
                if ((((System.Collections.Hashtable)(responseItem)).ContainsKey("OpportunityOutcomeKey")))
                {
                    ((Hashtable)response).Add("opportunityOutcomeKey", Encrypt(Convert.ToString(((System.Collections.Hashtable)(responseItem))["OpportunityOutcomeKey"])));
                }

                ((Hashtable)response).Add("data", item);
                appendSuccess(response);
            }
        }

        // build a object from the fixed fields defined in API docs
        private void addOpportunityOutcomeFields(ASObject dest, ASObject src)
        {
            ((Hashtable)dest)["isImport"] = isImport;
            // Together with isImport above, only these two posted values reach the importer:
            // outcome and positiveOutcome, under the names Outcome and PositiveOutcome. Any other
            // keys in the item are ignored.
            addField(dest, src, "Outcome", "outcome");
            addField(dest, src, "PositiveOutcome", "positiveOutcome");

        }
    }
}
