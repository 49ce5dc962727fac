/*
 * Serves a report-group resource by overriding the four verb handlers of APIBase. GET reads one
 * group by the reportGroupKey query value or, without that value, loads the company's full list,
 * then turns the DataTable into rows under the reportGroup data entry. POST and PUT walk the
 * "array" in parms, map each item through addReportGroupFields and run it through one EDI
 * importer, POST with import off and PUT with it on, giving every item its own success or error
 * entry. DELETE runs only when the AllowAPIDeletes setting is true and sends the decrypted key to
 * updateReportGroup.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Framework;
using MELVOTRO.Modules.Admin.Company;

namespace WJAPI.API
{
    /// <summary>
    /// Holds no state of its own beyond path; companyKey, userKey, request, parms, data, errors and
    /// gridKey are inherited from APIBase and shared by all handlers.
    /// </summary>
    public class ReportGroups : APIBase
    {
        public ReportGroups(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // Deletes are gated by the AllowAPIDeletes app setting; when it converts to false the
            // request is answered with responseInvalid and nothing else runs.
            bool allowAPIDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (allowAPIDeletes == false)
            {
                responseInvalid();
                return;
            }
            
            ReportGroup rpt = new ReportGroup();
            RemoteObjectRequest roReq = new RemoteObjectRequest(this.companyKey, this.userKey);
            ASObject result = new ASObject();
            try
            {
                // The three nested checks add the same -504 code, so a missing query string, a
                // missing key and an empty key all give one identical error.
                if (this.request.QueryString.HasKeys())
                {
                    if (this.request.QueryString["reportGroupKey"] != null)
                    {
                        if (this.request.QueryString["reportGroupKey"].Length > 0)
                        {
                            ASObject lines = new ASObject();
                            ASObject parms = new ASObject();
                            // The query value goes through Decrypt first, so the client sends the
                            // form that POST and PUT return from Encrypt.
                            parms["ReportGroupKey"] = Decrypt(this.request.QueryString["reportGroupKey"]);
                            lines.Add("parms", parms);
                            roReq.clearParams();
                            // The key travels nested as lines.parms.ReportGroupKey; clearParams
                            // beforehand drops anything already on roReq.
                            roReq.addParam("lines", lines);
                            rpt.updateReportGroup(roReq);
                            result.Add("message", "Purchase Item Deleted.");
                            appendSuccess(result);
                        }
                        else { errors.Add("-504"); } // reportGroupKey is required.
                    }
                    else { errors.Add("-504"); } // reportGroupKey is required.
                }
                else { errors.Add("-504"); } // reportGroupKey is required.

            }
            catch (Exception ex)
            {
                // Any exception thrown above, including one from Decrypt or updateReportGroup, is
                // reported as a 500 carrying the exception message.
                appendError("Unknown error: " + ex.Message, "", 500);
            }
            finally { }
        }

        public override void getHandler()
        {
            RemoteObjectRequest roReq = new RemoteObjectRequest(this.companyKey, this.userKey);
            long reportGroupKey = 0;
            ReportGroup rpt = new ReportGroup();
            DataTable dt = new DataTable();

            try
            {
                // The outer condition already requires a non-null key, so the inner null check
                // always passes; only an absent key falls through to the list branch.
                if (this.request.QueryString.HasKeys() && this.request.QueryString["reportGroupKey"] != null)
                {
                    if (this.request.QueryString["reportGroupKey"] != null)
                    {
                        if (this.request.QueryString["reportGroupKey"].Length > 0)
                        {
                            //because we have a reportGroupKey we want to return just 1 record
                            reportGroupKey = Convert.ToInt64(Decrypt(this.request.QueryString["reportGroupKey"]));

                            roReq.clearParams();
                            roReq.addParam("ReportGroupKey", reportGroupKey);
                            // getData returns its rows under data.table while loadReportGroups
                            // returns data.list; each branch reads its own key. With an empty key
                            // dt stays the new empty DataTable, so an empty row list is still
                            // added below.
                            ASObject result = rpt.getData(roReq);
                            ASObject info = (ASObject)result["data"];
                            dt = (DataTable)info["table"];
                        }
                        else { errors.Add("-504"); } // reportGroupKey is required.
                    }
                    
                }
                else
                { //if we dont have a report group key try and return them all
                    //return all records
                    roReq.clearParams();
                    roReq.addParam("CompanyKey", this.companyKey);
                    ASObject result = rpt.loadReportGroups((roReq));
                    ASObject info = (ASObject)result["data"];
                    dt = (DataTable)info["list"];
                }

                // When isZap evaluates to 1 the rows are wrapped in a one-element ArrayList, so
                // reportGroup becomes a list holding the row list instead of the row list itself.
                if (u.OverrideBlank(this.request.QueryString["isZap"], 0, "") == 1)
                {
                    ArrayList tmpArr = new ArrayList();
                    tmpArr.Add(getArrayListFromDataTable(dt, null, null));
                    data.Add("reportGroup", tmpArr);
                }
                else
                {
                    data.Add("reportGroup", getArrayListFromDataTable(dt, null, null));
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message, "", 500);
            }
            finally { }
        }

        public override void postHandler()
        {
            // One importer is built per request for the ReportGroups import type and reused for
            // every item in the batch.
            MELVOTRO.Framework.CommonObjects.EDI ediImporter = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.ReportGroups, this.companyKey, this.userKey);
            ASObject tmpHashTable = new ASObject();
            ASObject result = new ASObject();
            ASObject recParams = new ASObject();
            

            // Batch size is checked before any item runs: more than 100 items gives error -500
            // with TOO_MANY_REQUESTS, zero items gives -501 with BAD_REQUEST. Length is read
            // through dynamic, so parms["array"] has to expose a Length member.
            if (Convert.ToBoolean(((dynamic)((Hashtable)this.parms)["array"]).Length > 100))
            {
                ((Hashtable)tmpHashTable).Clear();
                ((Hashtable)tmpHashTable).Add("error", responseErrors(Convert.ToInt32("-500"), "reportGroups"));
                appendError(tmpHashTable);
                WJAPI.API.APIBase.setupResponse(this.context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }

            if (Convert.ToBoolean(((dynamic)((Hashtable)this.parms)["array"]).Length == 0))
            {
                ((Hashtable)tmpHashTable).Clear();
                ((Hashtable)tmpHashTable).Add("error", responseErrors(Convert.ToInt32("-501"), "reportGroups"));
                appendError(tmpHashTable);
                WJAPI.API.APIBase.setupResponse(this.context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            foreach (ASObject item in (IEnumerable)((Hashtable)this.parms)["array"])
            {
                // Fresh objects per item keep one item's key or errors out of the next item's
                // response entry.
                tmpHashTable = new ASObject();
                result = new ASObject();
                recParams = new ASObject();

                addReportGroupFields(recParams, item);

                // What ProcessData returns is checked twice independently: a ReportGroupKey is
                // encrypted into the entry, and an errors key picks between the error and success
                // paths.
                result = ediImporter.ProcessData(recParams, false);  //do not import anything on a POST

                // The encrypted key only reaches the response on the success path; on error
                // tmpHashTable is dropped and the entry is built from result instead.
                if (((Hashtable)result).ContainsKey("ReportGroupKey"))
                {
                    ((Hashtable)tmpHashTable).Add("reportGroupKey", Encrypt(Convert.ToString(((Hashtable)result)["ReportGroupKey"])));
                }

                if (((Hashtable)result).ContainsKey("errors"))
                {
                    ASObject get = new ASObject();
                    // A non-blank gridKey on the item is stored on the shared gridKey field before
                    // responseErrors runs; the field is not cleared between items, so a later item
                    // without one keeps the earlier value.
                    if(u.OverrideBlank(((Hashtable)item)["gridKey"]).Length > 0)
                    {
                        this.gridKey = Convert.ToString(((Hashtable)item)["gridKey"]);
                    }
                    
                    ((Hashtable)get).Add("error", responseErrors(result, "reportGroups", APIBase.StatusCodes.BAD_REQUEST));
                    appendError(get);
                }
                else
                {
                    ((Hashtable)tmpHashTable).Add("data", item);
                    // The success entry echoes the submitted item under data, beside the encrypted
                    // key when ProcessData returned one.
                    appendSuccess(tmpHashTable);
                }
            }
        }

        public override void putHandler()
        {
            // Mirrors postHandler step for step; the only difference is the true passed as
            // ProcessData's second argument.
            MELVOTRO.Framework.CommonObjects.EDI ediImporter = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.ReportGroups, this.companyKey, this.userKey);
            ASObject tmpHashTable = new ASObject();
            ASObject result = new ASObject();
            ASObject recParams = new ASObject();

            if (Convert.ToBoolean(((dynamic)((Hashtable)this.parms)["array"]).Length > 100))
            {
                ((Hashtable)tmpHashTable).Clear();
                ((Hashtable)tmpHashTable).Add("error", responseErrors(Convert.ToInt32("-500"), "reportGroups"));
                appendError(tmpHashTable);
                WJAPI.API.APIBase.setupResponse(this.context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }

            if (Convert.ToBoolean(((dynamic)((Hashtable)this.parms)["array"]).Length == 0))
            {
                ((Hashtable)tmpHashTable).Clear();
                ((Hashtable)tmpHashTable).Add("error", responseErrors(Convert.ToInt32("-501"), "reportGroups"));
                appendError(tmpHashTable);
                WJAPI.API.APIBase.setupResponse(this.context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            foreach (ASObject item in (IEnumerable)((Hashtable)this.parms)["array"])
            {
                tmpHashTable = new ASObject();
                result = new ASObject();
                recParams = new ASObject();
                addReportGroupFields(recParams, item);

                result = ediImporter.ProcessData(recParams, true); //do import if everything checks out

                if (((Hashtable)result).ContainsKey("ReportGroupKey"))
                {
                    ((Hashtable)tmpHashTable).Add("reportGroupKey", Encrypt(Convert.ToString(((Hashtable)result)["ReportGroupKey"])));
                }

                if (((Hashtable)result).ContainsKey("errors"))
                {
                    ASObject put = new ASObject();
                    if (u.OverrideBlank(((Hashtable)item)["gridKey"]).Length > 0)
                    {
                        this.gridKey = Convert.ToString(((Hashtable)item)["gridKey"]);
                    }

                    ((Hashtable)put).Add("error", responseErrors((ASObject)result, "reportGroups", APIBase.StatusCodes.BAD_REQUEST));
                    appendError(put);
                }
                else
                {
                    ((Hashtable)tmpHashTable).Add("data", item);
                    appendSuccess(tmpHashTable);
                }
            }
        }

        /// <summary>
        /// Maps the client's camel-case fields to the importer's names, groupName to GroupName and
        /// displayOrder to DisplayOrder, and adds the handler's isImport flag; src is cast to
        /// ASObject, so each array item must be one.
        /// </summary>
        private void addReportGroupFields(ASObject dest, Object src)
        {
            ((Hashtable)dest)["isImport"] = this.isImport;
            addField(dest, (ASObject)src, "GroupName", "groupName", false);
            addField(dest, (ASObject)src, "DisplayOrder", "displayOrder", false);

        }

    }

}
