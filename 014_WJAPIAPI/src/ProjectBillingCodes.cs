/*
 * Serves project billing status codes over an HTTP-style API. GET returns either one record,
 * chosen by an encrypted projectBillingKey, or the company's whole list. DELETE removes one record
 * by an encrypted projectBillingStatusKey, but only when the AllowAPIDeletes setting allows it.
 * POST and PUT send each object of the "array" parameter through an EDI importer, passing false to
 * ProcessData for POST and true for PUT. Outcomes pile up through the shared errors, data,
 * appendSuccess and appendError members, so one request can report a result for each row, and keys
 * go out encrypted and come in needing Decrypt.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.IO;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.Framework.CommonObjects;
using GALTEVIO.Framework;
using System.Web.Configuration;
using System.Security.Cryptography;
using File = System.IO.File;
using APIWJ = WJAPI;

namespace WJAPI.API
{
    public class ProjectBillingCodes : APIBase
    {
        #region Public Methods

        /// <summary>
        /// The path is kept for getHandler, which splits it on '/'.
        /// </summary>
        public ProjectBillingCodes(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // Unless the AllowAPIDeletes value works out to true, responseInvalid is called and
            // nothing below runs, so no module delete is attempted.
            bool AllowAPIDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes")));

            if (!AllowAPIDeletes)
            {
                responseInvalid();
            }
            else
            {
                MELVOTRO.Modules.Admin.Project.ProjectBillingCodes projectBillingCodes = new MELVOTRO.Modules.Admin.Project.ProjectBillingCodes();
                RemoteObjectRequest request = new RemoteObjectRequest(companyKey, userKey);
                ASObject r = new ASObject();
                ASObject o = new ASObject();

                try
                {
                    // Three nested checks run in turn: the query has keys, projectBillingStatusKey
                    // is present, and it is non-empty. A failure at any level adds the same -504
                    // code and produces no success entry.
                    if (this.request.QueryString.HasKeys())
                    {
                        if (this.request.QueryString["projectBillingStatusKey"] != null)
                        {
                            if (this.request.QueryString["projectBillingStatusKey"].Length > 0)
                            {
                                // The decrypted key is passed on as a string, not converted to a
                                // number. If Decrypt or the delete throws, the catch below reports
                                // it as "Unknown error" with the exception message.
                                string key = Decrypt(this.request.QueryString["projectBillingStatusKey"]);

                                ASObject parms = new ASObject();
                                parms["ProjectBillingStatusKey"] = key;

                                projectBillingCodes.deleteProjectBillingStatusLine(parms);

                                r.Add("message", "Project Billing Status Item Deleted.");
                                appendSuccess(r);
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
                catch (Exception e)
                {
                    appendError("Unknown error: " + e.Message);
                }
                finally
                {

                }
            }  
        }

        public override void getHandler()
        {
            RemoteObjectRequest request = new RemoteObjectRequest(companyKey, userKey);
            Array aPath = u.OverrideBlank(path).Split('/');

            long key = 0;

            MELVOTRO.Modules.Admin.Project.ProjectBillingCodes projectBillingCodes = new MELVOTRO.Modules.Admin.Project.ProjectBillingCodes();

            DataTable dt = new DataTable();

            try
            {
                // A present projectBillingKey selects the single-record path, and its absence
                // selects the company-wide list. If the key is present but empty, -504 is added
                // and dt stays the empty table created above, so the code below still adds
                // projectBillingCodes built from an empty table.
                if (this.request.QueryString.HasKeys() && this.request.QueryString["projectBillingKey"] != null)
                {
                    if (this.request.QueryString["projectBillingKey"] != null)
                    {
                        if (this.request.QueryString["projectBillingKey"].Length > 0)
                        {
                            // If the decrypted text is not numeric, Convert.ToInt64 throws, and
                            // the catch reports it.
                            key = Convert.ToInt64(Decrypt(this.request.QueryString["projectBillingKey"]));

                            request.clearParams();
                            request.addParam("ProjectBillingKey", key);
                            request.addParam("CompanyKey", companyKey);

                            ASObject r = projectBillingCodes.getData(request);

                            // The module's result holds a Hashtable under "data", with the
                            // DataTable under "table" here and under "list" in the list path. If
                            // the shape differs, these casts throw and the catch handles it.
                            dt = (DataTable)((Hashtable)((ASObject)r)["data"])["table"];
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    request.clearParams();
                    request.addParam("CompanyKey", companyKey);

                    ASObject r = projectBillingCodes.loadProjectBillingStatus(request);

                    dt = (DataTable)((Hashtable)((ASObject)r)["data"])["list"];
                }

                // When isZap works out to 1, the row list is wrapped in a one-element outer
                // ArrayList. For example, two rows give [[row1, row2]] instead of [row1, row2].
                if (u.OverrideBlank(this.request.QueryString["isZap"], 0, "") == 1)
                {
                    ArrayList al = new ArrayList();

                    al.Add(getArrayListFromDataTable(dt));

                    data.Add("projectBillingCodes", al);
                }
                else
                {
                    data.Add("projectBillingCodes", getArrayListFromDataTable(dt));
                }

            }
            catch (Exception e)
            {
                appendError("Unknown error: " + e.Message);
            }
            finally
            {

            }
        }

        public override void postHandler()
        {
            EDI edi = new EDI(EDI.ImportType.PROJECT_BILLING_CODES, companyKey, userKey);
            ASObject keys = new ASObject();
            ASObject rtn = new ASObject();
            ASObject row = new ASObject();

            // The size limits are applied before any row is processed. With 101 items the whole
            // request is rejected with -500 and TOO_MANY_REQUESTS, while 100 items pass. An empty
            // array gets -501 and BAD_REQUEST.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                keys.Clear();
                keys.Add("error", responseErrors(Convert.ToInt32("-500"), "projectBillingCodes"));

                appendError(keys);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
            }
            else
            {
                if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
                {
                    keys.Clear();
                    keys.Add("error", responseErrors(Convert.ToInt32("-501"), "projectBillingCodes"));

                    appendError(keys);
                    setupResponse(context, StatusCodes.BAD_REQUEST);
                }
                else
                {
                    // Each item is handled on its own: a row that fails adds an error entry and
                    // the loop goes on with the next row. One request can therefore mix success
                    // and error entries.
                    foreach (ASObject obj in (IEnumerable)parms["array"])
                    {
                        // Fresh objects on each pass keep the previous row's key or data out of
                        // this row's response entry.
                        keys = new ASObject();
                        rtn = new ASObject();
                        row = new ASObject();

                        addProjectBillingCodeFields(row, obj);

                        rtn = edi.ProcessData(row, false);

                        if (rtn.ContainsKey("ProjectBillingKey"))
                        {
                            // The new key is encrypted to match the Decrypt applied to incoming
                            // keys. It reaches the response only on the success branch, because
                            // keys is not appended when errors are present.
                            keys.Add("projectBillingKey", Encrypt(Convert.ToString(rtn["ProjectBillingKey"])));
                        }

                        if (rtn.ContainsKey("errors"))
                        {
                            ASObject k = new ASObject();

                            // gridKey is set from the item before responseErrors builds the error
                            // entry, and only when the item's gridKey is non-blank.
                            if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                            {
                                gridKey = Convert.ToString(obj["gridKey"]);
                            }

                            k.Add("error", responseErrors(rtn, "projectBillingCodes", StatusCodes.BAD_REQUEST));

                            appendError(k);
                        }
                        else
                        {
                            // A success entry holds the caller's original object under "data" next
                            // to the encrypted key.
                            keys.Add("data", obj);

                            appendSuccess(keys);
                        }
                    }
                }
            }   
        }

        /// <summary>
        /// Follows postHandler step for step, with the same limits, per-row loop and response
        /// entries. The only change is the true passed to ProcessData.
        /// </summary>
        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.PROJECT_BILLING_CODES, companyKey, userKey);
            ASObject keys = new ASObject();
            ASObject rtn = new ASObject();
            ASObject row = new ASObject();

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                keys.Clear();
                keys.Add("error", responseErrors(Convert.ToInt32("-500"), "projectBillingCodes"));

                appendError(keys);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
            }
            else
            {
                if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
                {
                    keys.Clear();
                    keys.Add("error", responseErrors(Convert.ToInt32("-501"), "projectBillingCodes"));

                    appendError(keys);
                    setupResponse(context, StatusCodes.BAD_REQUEST);
                }
                else
                {
                    foreach (ASObject obj in (IEnumerable)parms["array"])
                    {
                        keys = new ASObject();
                        rtn = new ASObject();
                        row = new ASObject();

                        addProjectBillingCodeFields(row, obj);

                        // This true argument is the only point where PUT differs from POST.
                        rtn = edi.ProcessData(row, true);

                        if (rtn.ContainsKey("ProjectBillingKey"))
                        {
                            keys.Add("projectBillingKey", Encrypt(Convert.ToString(rtn["ProjectBillingKey"])));
                        }

                        if (rtn.ContainsKey("errors"))
                        {
                            ASObject k = new ASObject();

                            if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                            {
                                gridKey = Convert.ToString(obj["gridKey"]);
                            }

                            k.Add("error", responseErrors(rtn, "projectBillingCodes", StatusCodes.BAD_REQUEST));

                            appendError(k);
                        }
                        else
                        {
                            keys.Add("data", obj);

                            appendSuccess(keys);
                        }
                    }
                }
            }
        }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Builds the row handed to EDI.ProcessData by pairing each PascalCase row name with the
        /// camelCase field of the request object, plus the isImport flag. The cast needs src to be
        /// an ASObject, which the callers' foreach already enforces.
        /// </summary>
        private void addProjectBillingCodeFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;

            addField(dest, (ASObject)src, "ProjectBillingStatusID", "projectBillingStatusID");
            addField(dest, (ASObject)src, "ProjectBillingStatus", "projectBillingStatus");
            addField(dest, (ASObject)src, "DisplayOrder", "displayOrder");
            addField(dest, (ASObject)src, "Active", "active");
        }

        #endregion Private Methods
    }
}
