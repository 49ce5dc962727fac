/*
 * Exposes opportunity stages over an HTTP-style API built on APIBase, using request, parms,
 * errors, data, gridKey and isImport inherited from it. The delete path turns an encrypted stage
 * key into a one-row deletion list for OppStage.updateOppStages, but only when the AllowAPIDeletes
 * setting permits it. The get path returns either one stage's table or the full stage list, both
 * turned into an ArrayList under "opportunityStage". The post and put paths share one flow: check
 * the body array's size, copy each item's camelCase fields into PascalCase import fields, and pass
 * the result to an EDI import that reports success or error per item.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Data;

using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.CM;


namespace WJAPI.API
{
    /// <summary>
    /// Each override reads its input from members inherited from APIBase and writes results through
    /// appendSuccess, appendError, errors and data rather than returning a value.
    /// </summary>
    public class OpportunityStages : APIBase
    {
        
        /// <summary>
        /// Keeps the request path for the base class and for getHandler, which splits it on '/'.
        /// </summary>
        public OpportunityStages(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {

            // check if allowed
            bool allow = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            // AllowAPIDeletes is read with false as the fallback passed to convertBoolean, and a
            // false result ends the call before any stage object is built.
            if (!allow)
            {
                responseInvalid();
                return;
            }


            OppStage oppStage = new OppStage();
            RemoteObjectRequest req = new RemoteObjectRequest(companyKey, userKey);
            ASObject resp = new ASObject();
            

            try
            {

                // The three nested checks add the same "-504" code when the query string is empty,
                // lacks opportunityStageKey, or holds an empty value.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["opportunityStageKey"] != null)
                    {
                        if (request.QueryString["opportunityStageKey"].Length > 0)
                        {
                            DataManager dm = new DataManager();
                            // The deletion is sent as an update payload: a DataManager whose
                            // deletedItems holds one ASObject with LeadStageKey set to the
                            // decrypted key, converted from ArrayList to an array.
                            dm.deletedItems = new ArrayList{
                                 new ASObject
                                 {
                                    { "LeadStageKey", Decrypt(request.QueryString["opportunityStageKey"]) }
                                 }
                            }.ToArray();
                            // The parameters are cleared first, so "lines" is the only parameter
                            // updateOppStages receives.
                            req.clearParams();
                            req.addParam("lines", dm.toASObject());
                            oppStage.updateOppStages(req);
                            resp.Add("message", "Opportunity Stage Deleted.");
                            appendSuccess(resp);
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

                // Any exception from Decrypt, the payload build or updateOppStages lands here, and
                // appendSuccess has not run yet, so the response carries only the error.
                appendError("Unknown error: " + ex.Message);
            }
            finally
            {

            }
        }

        public override void getHandler()
        {

            //check input
            RemoteObjectRequest req = new RemoteObjectRequest(companyKey, userKey);
            string[] sa = u.OverrideBlank(path).Split(new char[] { '/' });
            // Stays 0 unless a non-empty key is supplied and converts.
            long opportunityStageKey = 0;
            OppStage oppStage = new OppStage();
            DataTable dt = new DataTable();
            

            try
            {

                // Without an opportunityStageKey, every stage is listed.
                if (request.QueryString.HasKeys() && request.QueryString["opportunityStageKey"] != null)
                {
                    if (request.QueryString["opportunityStageKey"] != null)
                    {
                        // An empty key adds "-504" and leaves dt as the new empty DataTable, so
                        // the response still gets an empty "opportunityStage" list.
                        if (request.QueryString["opportunityStageKey"].Length > 0)
                        {

                            // Convert.ToInt64 throws if the decrypted text is not numeric, and the
                            // catch below reports it as an unknown error.
                            opportunityStageKey = Convert.ToInt64(Decrypt(request.QueryString["opportunityStageKey"]));

                            req.clearParams();
                            req.addParam("opportunityStageKey", opportunityStageKey);

                            // The single-stage result is read from data.table, while the list call
                            // below reads data.list from the same "data" wrapper.
                            ASObject ret = oppStage.getData(req);
                            ASObject ret2 = (ASObject)ret["data"];
                            dt = (System.Data.DataTable)ret2["table"];

                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }

                }
                else
                {
                    req.clearParams();
                    ASObject ret = oppStage.loadOppStages(req);
                    ASObject ret2 = (ASObject)ret["data"];
                    dt = (System.Data.DataTable)ret2["list"];
                }

                //perform function
              
                if (u.OverrideBlank(request.QueryString["isZap"], 0L) == 1)
                {
                    // When the isZap query value is 1, the rows are wrapped in one more ArrayList,
                    // giving a one-element array whose element is the row list. A missing or zero
                    // isZap returns the rows directly.
                    ArrayList retVal = new ArrayList();
                    retVal.Add(getArrayListFromDataTable(dt));
                    data.Add("opportunityStage", retVal);
                }
                else
                {
                    data.Add("opportunityStage", getArrayListFromDataTable(dt));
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

        /// <summary>
        /// Accepts 1 to 100 items. For example, 101 items gives "-500" with TOO_MANY_REQUESTS, and
        /// an empty array gives "-501" with BAD_REQUEST, in both cases before any item is imported.
        /// </summary>
        public override void postHandler()
        {

            // get the post header
            EDI edi = new EDI(EDI.ImportType.OPPORTUNITY_STAGES, companyKey, userKey);
            // setup the temp variables
            ASObject temp = new ASObject();
            ASObject resp = new ASObject();
            ASObject retval = new ASObject();
            // verify there is data in the request body
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                temp.Clear();
                temp.Add("error", responseErrors(Convert.ToInt32("-500"), "opportunityStages"));
                appendError(temp);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                temp.Clear();
                temp.Add("error", responseErrors(Convert.ToInt32("-501"), "opportunityStages"));
                appendError(temp);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
            }
            else
            {
                // Each element is cast to ASObject. New temp, resp and retval objects per item
                // keep one item's results out of the next.
                foreach (ASObject x in (IEnumerable)parms["array"])
                {
                    // setup the temp variables
                    temp = new ASObject();
                    resp = new ASObject();
                    retval = new ASObject();
                    // iterate through the contents of the request body and
                    // create a strongly typed object of values to handle
                    // sent along to the import function...
                    addOpportunityStageFields(retval, x);
                    // now call the import function
                    resp = edi.ProcessData(retval, false);

                    // ProcessData signals failure with an "errors" key. gridKey is a shared field
                    // that is only overwritten when the item carries a non-blank one, so an item
                    // without one leaves the previous value in place.
                    if (resp.ContainsKey("errors"))
                    {
                        ASObject d = new ASObject();
                        if (u.OverrideBlank(x["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(x["gridKey"]);
                        }
                        d.Add("error", responseErrors(resp, "opportunityStages", StatusCodes.BAD_REQUEST));
                        appendError(d);
                        // Skips the success entry, so a failed item appears only among the errors
                        // while later items are still processed.
                        continue;
                    }

                    // return success and add proper object depending upon action
                    if (resp.ContainsKey("OpportunityStageKey")) { temp.Add("opportunityStageKey", Encrypt(Convert.ToString(resp["OpportunityStageKey"]))); }

                    // Echoes the caller's original item under "data", next to the encrypted key
                    // when ProcessData returned OpportunityStageKey.
                    temp.Add("data", x);
                    appendSuccess(temp);
                }
            }
        }

        /// <summary>
        /// Matches postHandler step for step and calls ProcessData with the same arguments. Whether
        /// a stage is created or changed is therefore decided by the EDI import from the fields
        /// sent, and a change to one handler should be made to both.
        /// </summary>
        public override void putHandler()
        {

            // get the put header
            EDI edi = new EDI(EDI.ImportType.OPPORTUNITY_STAGES, companyKey, userKey);
            // setup the temp variables
            ASObject temp = new ASObject();
            ASObject resp = new ASObject();
            ASObject retval = new ASObject();
            // verify there is data in the request body
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                temp.Clear();
                temp.Add("error", responseErrors(Convert.ToInt32("-500"), "opportunityStages"));
                appendError(temp);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                temp.Clear();
                temp.Add("error", responseErrors(Convert.ToInt32("-501"), "opportunityStages"));
                appendError(temp);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
            }
            else
            {
                foreach (ASObject x in (IEnumerable)parms["array"])
                {
                    // setup the temp variables
                    temp = new ASObject();
                    resp = new ASObject();
                    retval = new ASObject();
                    // iterate through the contents of the request body and
                    // create a strongly typed object of values to handle
                    // sent along to the import function...
                    addOpportunityStageFields(retval, x);
                    // now call the import function
                    resp = edi.ProcessData(retval, false);

                    if (resp.ContainsKey("errors"))
                    {
                        ASObject d = new ASObject();
                        if (u.OverrideBlank(x["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(x["gridKey"]);
                        }
                        d.Add("error", responseErrors(resp, "opportunityStages", StatusCodes.BAD_REQUEST));
                        appendError(d);
                        continue;
                    }

                    // return success and add proper object depending upon action
                    if (resp.ContainsKey("OpportunityStageKey")) { temp.Add("opportunityStageKey", Encrypt(Convert.ToString(resp["OpportunityStageKey"]))); }

                    temp.Add("data", x);
                    appendSuccess(temp);
                }
            }
        }

        /// <summary>
        /// Copies five fields from the camelCase request item into the PascalCase names the import
        /// uses, after setting the inherited isImport flag. src is cast to ASObject for each call,
        /// so a non-object item throws here.
        /// </summary>
        private void addOpportunityStageFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "LeadStageName", "leadStageName");
            addField(dest, (ASObject)src, "DisplayOnDashboard", "displayOnDashboard");
            addField(dest, (ASObject)src, "DisplayOrder", "displayOrder");
            addField(dest, (ASObject)src, "DefaultProbability", "defaultProbability");
            addField(dest, (ASObject)src, "UseDefaultProbability", "useDefaultProbability");
        }
    }
}
