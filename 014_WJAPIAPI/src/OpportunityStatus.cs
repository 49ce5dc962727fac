/*
 * Serves opportunity statuses over an HTTP API. GET reads one status by an encrypted key or lists
 * them all. DELETE removes one status by key, but only when the AllowAPIDeletes app setting
 * permits it. POST and PUT run the same steps: each element of the request's array goes through
 * the EDI importer for opportunity statuses. Keys cross the API encrypted: incoming keys pass
 * through Decrypt, and keys returned by the importer pass through Encrypt. Outcomes pile up
 * through appendSuccess, appendError and the errors list, so one request can report several
 * per-item results.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Web;
using System.Data;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public class OpportunityStatus : APIBase
    {
        /// <summary>
        /// Only the path is kept here; request, parms, companyKey, userKey and the response helpers
        /// are not declared in this class and come from APIBase.
        /// </summary>
        public OpportunityStatus(string path)
        {
            this.path = path;
        }

        #region Methods
        public override void deleteHandler()
        {
            // false is passed as the fallback value, so deletes stay off unless the setting turns
            // them on.
            var allowAPIDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!allowAPIDeletes)
            {
                // When deletes are disabled, nothing is looked up or removed; the caller gets only
                // the invalid-request response.
                responseInvalid();
            }
            else
            {
                var oss = new MELVOTRO.Modules.Admin.CM.OppStatus();
                var ro = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
                var data = new ASObject();
                try
                {
                    // Three cases end with the same -504 code: no query string at all, no
                    // opportunityStatusKey, or an empty opportunityStatusKey.
                    if (request.QueryString.HasKeys())
                    {
                        if (request.QueryString["opportunityStatusKey"] != null)
                        {
                            if (request.QueryString["opportunityStatusKey"].Length > 0)
                            {
                                // The delete is not a direct call. The single status is put in a
                                // DataManager's deletedItems and sent as the "lines" parameter to
                                // updateOppStatus, the same update call the admin module takes.
                                var dm = new GALTEVIO.Framework.DataManager();
                                var oppsStatus = new ArrayList();
                                var oppStatus = new ASObject();
                                // The admin row uses the name LeadStatusKey for what the API calls
                                // opportunityStatusKey; the decrypted value is stored as text
                                // here, while GET converts it to Int64.
                                oppStatus["LeadStatusKey"] = Decrypt(request.QueryString["opportunityStatusKey"]);
                                oppsStatus.Add(oppStatus);
                                dm.deletedItems = oppsStatus.ToArray();
                                // Clearing first makes sure the request carries only the "lines"
                                // parameter.
                                ro.clearParams();
                                ro.addParam("lines", dm.toASObject());
                                oss.updateOppStatus(ro);
                                // The success message is added whenever updateOppStatus returns
                                // without throwing.
                                data.Add("message", "Opportunity Stage Deleted.");
                                appendSuccess(data);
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
                    // Any exception, including a failed Decrypt, becomes one error entry carrying
                    // its message; it is not rethrown.
                    appendError("Unknown error: " + ex.Message);
                }
                finally
                {

                }
            }
        }

        /// <summary>
        /// Unlike deleteHandler, this method declares no local data object, so the results go into
        /// the data member it shares with the base class.
        /// </summary>
        public override void getHandler()
        {
            var ro = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            Int64 oppStatusKey = 0;
            MELVOTRO.Modules.Admin.CM.OppStatus oss = new MELVOTRO.Modules.Admin.CM.OppStatus();
            DataTable dt = new DataTable();

            try
            {
                // Without an opportunityStatusKey every status is listed.
                if (request.QueryString.HasKeys() && request.QueryString["opportunityStatusKey"] != null)
                {
                    // &opportunityStatusKey=
                    if (request.QueryString["opportunityStatusKey"] != null)
                    {
                        if (request.QueryString["opportunityStatusKey"].Length > 0)
                        {
                            // If the decrypted text is not a number, Convert.ToInt64 throws, and
                            // the catch below reports it as an unknown error.
                            oppStatusKey = Convert.ToInt64(Decrypt(request.QueryString["opportunityStatusKey"]));
                            ro.clearParams();
                            ro.addParam("opportunityStatusKey", oppStatusKey);
                            // The single lookup expects a Hashtable whose "data" entry is a
                            // Hashtable holding "table"; the list call below holds its rows under
                            // "list" instead.
                            dt = (DataTable)((Hashtable)((Hashtable)oss.getData(ro))["data"])["table"];
                        }
                        else
                        {
                            // dt stays the empty table created above, so the response still gets
                            // an empty opportunityStatus list next to the -504 error.
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    ro.clearParams();
                    dt = (DataTable)((Hashtable)((Hashtable)oss.loadOppStatus(ro))["data"])["list"];
                }

                // With isZap=1 the list is wrapped in one more array: two statuses come back as
                // [[s1, s2]] instead of [s1, s2]. A missing or blank isZap counts as 0.
                if (u.OverrideBlank(request.QueryString["isZap"], 0L, "") == 1)
                {
                    var dataArray = new ArrayList();
                    dataArray.Add(getArrayListFromDataTable(dt));
                    data.Add("opportunityStatus", dataArray);
                }
                else
                {
                    data.Add("opportunityStatus", getArrayListFromDataTable(dt));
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
            // One importer is built per request and reused for every item in the array.
            var edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.OPP_STATUS, companyKey, userKey);
            ASObject ret = new ASObject();
            ASObject ediRet = new ASObject();
            ASObject tempObj = new ASObject();

            // A batch of more than 100 items is rejected as a whole with -500 and
            // TOO_MANY_REQUESTS before any item is imported. For example, 101 items means none are
            // imported, while exactly 100 are all processed.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                ret.Clear();
                ret.Add("error", responseErrors(Convert.ToInt32("-500"), "opportunityStatus"));
                appendError(ret);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
            }
            else
            {
                // An empty array gets -501 with BAD_REQUEST.
                if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
                {
                    ret.Clear();
                    ret.Add("error", responseErrors(Convert.ToInt32("-501"), "opportunityStatus"));
                    appendError(ret);
                    setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);
                }
                else
                {
                    foreach (ASObject tempArray in (IEnumerable)parms["array"])
                    {
                        // Fresh objects for each item keep one item's fields or result from
                        // carrying into the next.
                        ret = new ASObject();
                        ediRet = new ASObject();
                        tempObj = new ASObject();

                        addOpportunityStatusFields(tempObj, tempArray);

                        ediRet = edi.ProcessData(tempObj, false);
                        if (ediRet.ContainsKey("errors"))
                        {
                            var response = new ASObject();
                            // gridKey is set before responseErrors is called, so that call sees
                            // this item's gridKey. The field is not cleared between items.
                            if (u.OverrideBlank(tempArray["gridKey"]).Length > 0)
                            {
                                gridKey = Convert.ToString(tempArray["gridKey"]);
                            }
                            response.Add("error", responseErrors(ediRet, "opportunityStatus", StatusCodes.BAD_REQUEST));
                            appendError(response);
                        }
                        else
                        {
                            if (ediRet.ContainsKey("OpportunityStatusKey"))
                            {
                                // The importer's key is encrypted before it is returned. If the
                                // importer gives no key, the success entry holds only the echoed
                                // data.
                                ret.Add("opportunityStatusKey", Encrypt(Convert.ToString(ediRet["OpportunityStatusKey"])));
                            }

                            // The caller's original item is echoed back, not the mapped importer
                            // fields.
                            ret.Add("data", tempArray);
                            appendSuccess(ret);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// These are the same steps as postHandler, line for line, so a change to one usually
        /// belongs in the other too.
        /// </summary>
        public override void putHandler()
        {
            var edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.OPP_STATUS, companyKey, userKey);
            ASObject ret = new ASObject();
            ASObject ediRet = new ASObject();
            ASObject tempObj = new ASObject();

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                ret.Clear();
                ret.Add("error", responseErrors(Convert.ToInt32("-500"), "opportunityStatus"));
                appendError(ret);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
            }
            else
            {
                if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
                {
                    ret.Clear();
                    ret.Add("error", responseErrors(Convert.ToInt32("-501"), "opportunityStatus"));
                    appendError(ret);
                    setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);
                }
                else
                {
                    foreach (ASObject tempArray in (IEnumerable)parms["array"])
                    {
                        ret = new ASObject();
                        ediRet = new ASObject();
                        tempObj = new ASObject();

                        addOpportunityStatusFields(tempObj, tempArray);

                        ediRet = edi.ProcessData(tempObj, false);
                        if (ediRet.ContainsKey("errors"))
                        {
                            var response = new ASObject();
                            if (u.OverrideBlank(tempArray["gridKey"]).Length > 0)
                            {
                                gridKey = Convert.ToString(tempArray["gridKey"]);
                            }
                            response.Add("error", responseErrors(ediRet, "opportunityStatus", StatusCodes.BAD_REQUEST));
                            appendError(response);
                        }
                        else
                        {
                            if (ediRet.ContainsKey("OpportunityStatusKey"))
                            {
                                ret.Add("opportunityStatusKey", Encrypt(Convert.ToString(ediRet["OpportunityStatusKey"])));
                            }

                            ret.Add("data", tempArray);
                            appendSuccess(ret);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the importer's input for one item. Each addField call pairs an importer-side name
        /// with the camelCase name used in the request, and every item also gets the isImport flag.
        /// </summary>
        private void addOpportunityStatusFields(ASObject dest, ASObject src)
        {
            dest["isImport"] = isImport;
            addField(dest, src, "LeadStatusName", "leadStatusName");
            addField(dest, src, "DisplayOrder", "displayOrder");
            addField(dest, src, "Active", "active");
        }
        #endregion
    }
}
