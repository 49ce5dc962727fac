/*
 * Serves the project status code endpoint for the caller's company. GET returns one status, looked
 * up by an encrypted key, or the full list; either way the DataTable is turned into an array under
 * "projectStatus". POST and PUT take a batch under parms["array"], map each item through
 * addProjectStatusFields and pass it to an EDI importer, recording a success or an error for each
 * item. DELETE decrypts a key and removes that line, but only when an app setting allows it.
 * Results go into the base-class state (data, errors, appendSuccess and appendError) shared by all
 * handlers.
 */
#region

    using System;
    using System.Collections;
    using System.Data;
    using System.Web;
    using com.TheSilentGroup.Fluorine;
    using MELVOTRO.Framework.CommonObjects;
    using GALTEVIO.Framework;
    using MELVOTRO.Framework;
    using MELVOTRO.Framework.CommonObjects;
    using MELVOTRO.Modules.Admin.Project;


#endregion

namespace WJAPI.API
{
    public class ProjectStatusCodes : APIBase
    {
        // Largest batch a POST/PUT takes, as in the other setup-list endpoints.
        private const int maxArraySize = 100;

        /// <summary>
        /// Stores the route path; getHandler reads this.path later.
        /// </summary>
        public ProjectStatusCodes(string path)
        {
            this.path = path;

        }

        public override void deleteHandler()
        {
            // False is passed as the fallback, so deletes stay refused unless the AllowAPIDeletes
            // setting turns them on; a refusal calls responseInvalid and touches nothing.
            bool allowDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!allowDeletes)
            {
                responseInvalid();
                return;
            }

            var s = new MELVOTRO.Modules.Admin.Project.ProjectStatusCodes();
            var request = new RemoteObjectRequest(companyKey, userKey);
            var data = new ASObject();
            var obj = new ASObject();

            try
            {
                // The query must have keys, include projectStatusKey, and hold a non-empty value;
                // failing any of the three adds -504 and skips the delete.
                if (this.request.QueryString.HasKeys())
                {
                    if (this.request.QueryString["projectStatusKey"] != null)
                    {
                        if (this.request.QueryString["projectStatusKey"].Length > 0)
                        {
                            // The key arrives encrypted, in the form that POST and PUT return, and
                            // is decrypted before it reaches the delete.
                            var projectStatusKey = Decrypt(this.request.QueryString["projectStatusKey"]);
                            var parms = new ASObject();
                            parms["ProjectStatusKey"] = projectStatusKey;

                            s.deleteProjectStatusLine(parms);

                            data.Add("message", "Billing Item Deleted.");
                            appendSuccess(data);
                        }
                        else
                            errors.Add("-504");
                    }
                    else
                        errors.Add("-504");
                }
                else
                    errors.Add("-504");

            }
            catch (Exception ex)
            {
                // A failure in Decrypt or in the delete is reported through appendError with its
                // message, not through the errors list.
                appendError("Unknown error: " + ex.Message);
            }
        }



        /// <summary>
        /// A projectStatusKey in the query selects a single status; without it, every status for
        /// companyKey is returned.
        /// </summary>
        public override void getHandler()
        {
            var request = new RemoteObjectRequest(companyKey, userKey);
            var path = u.OverrideBlank(this.path).Split('/');
            long pKey = 0;
            MELVOTRO.Modules.Admin.Project.ProjectStatusCodes  bh = new MELVOTRO.Modules.Admin.Project.ProjectStatusCodes();
            DataTable br = new DataTable();

            try
            {
                if (this.request.QueryString["projectStatusKey"] != null)
                {
                    if (this.request.QueryString["projectStatusKey"] != null)
                    {
                        if (this.request.QueryString["projectStatusKey"].Length > 0)
                        {

                            // If the decrypted text is not numeric, Convert.ToInt64 throws, and
                            // the catch below reports it.
                            pKey = Convert.ToInt64(Decrypt(this.request.QueryString["projectStatusKey"]));

                           
                            // The params are cleared first so that only the key and CompanyKey
                            // scope the lookup.
                            request.clearParams();
                            request.addParam("ProjectStatusKey", pKey);
                            request.addParam("CompanyKey", companyKey);

                            // The single-row lookup nests its rows at ["data"]["table"], while the
                            // list load below uses ["data"]["list"].
                            ASObject data1 = bh.getProjectStatusCodesData(request);
                            ASObject data2 = (ASObject)data1["data"];
                            br = (System.Data.DataTable)data2["table"];
                        }
                        else
                            errors.Add("-504");
                    }
                }
                else
                {
                    
                    // The list is scoped only by companyKey.
                    request.clearParams();
                    request.addParam("CompanyKey", companyKey);


                    ASObject data1 = bh.loadProjectStatus(request);
                    ASObject data2 = (ASObject)data1["data"];
                    br = (System.Data.DataTable)data2["list"];

                    
                }

                // With isZap=1 the row array is wrapped in one more array, so [{...},{...}]
                // becomes [[{...},{...}]]; a missing value falls back to 0 and gives the plain
                // array. An empty key adds -504 but still returns the empty table as an empty
                // array.
                if (u.OverrideBlank(this.request.QueryString["isZap"], 0, "") == 1)
                {
                   ArrayList p = new ArrayList();
                    p.Add(getArrayListFromDataTable(br));
                    data.Add("projectStatus", p);
                }
                else
                    data.Add("projectStatus", getArrayListFromDataTable(br));

            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message);

            }
        }

        /// <summary>
        /// Inserts each item of the batch as a new project status.
        /// </summary>
        public override void postHandler()
        {
            MELVOTRO.Framework.CommonObjects.EDI i = new EDI(EDI.ImportType.ProjectStatusCode, companyKey, userKey);

            var data = new ASObject();
            var results = new ASObject();
            var obj = new ASObject();

            // parms["array"] must expose Length; a batch of 101 items is rejected whole with -500
            // and a 400 status before any item is imported.
            if (((dynamic)parms["array"]).Length > maxArraySize)
            {
                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-500"), "projectStatus"));
                appendError(data);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            // An empty batch gets -501 and a 400 status.
            if (((dynamic)parms["array"]).Length == 0)
            {
                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-501"), "projectStatus"));
                appendError(data);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            // Items are imported one at a time, so one failure does not stop the rest, and the
            // response can mix successes and errors.
            foreach (ASObject o in (IEnumerable)parms["array"])
            {
                // Fresh objects for each item keep fields from an earlier item out of the next
                // one.
                data = new ASObject();
                results = new ASObject();
                obj = new ASObject();

                addProjectStatusFields(obj, o);
                // ProcessData is called without the second argument here; PUT passes true.
                results = i.ProcessData(obj);

                // The new key is returned encrypted, the form GET and DELETE expect back.
                if (results.ContainsKey("ProjectStatusKey"))
                    data.Add("projectStatusKey", Encrypt(Convert.ToString(results["ProjectStatusKey"])));

                if (results.ContainsKey("errors"))
                {
                    var error = new ASObject();
                    // gridKey is set on the shared field before responseErrors runs; it is only
                    // overwritten when an item supplies one, so an item without it keeps the
                    // previous item's value.
                    if (u.OverrideBlank(o["gridKey"]).Length > 0)
                        gridKey = Convert.ToString(o["gridKey"]);

                    error.Add("error", responseErrors(results, "projectStatusCodes", StatusCodes.BAD_REQUEST));
                    appendError(error);
                }
                else
                {
                    // The echoed data is the caller's original item, not the mapped obj.
                    data.Add("data", o);
                    appendSuccess(data);
                }
            }
        
        }

        /// <summary>
        /// Matches POST item for item, except that ProcessData gets true and the size errors are
        /// labelled "projectStatusCodes".
        /// </summary>
        public override void putHandler()
        {
            MELVOTRO.Framework.CommonObjects.EDI i = new EDI(EDI.ImportType.ProjectStatusCode, companyKey, userKey);

            var data = new ASObject();
            var results = new ASObject();
            var obj = new ASObject();

            if (((dynamic)parms["array"]).Length > maxArraySize)
            {
                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-500"), "projectStatusCodes"));
                appendError(data);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            if (((dynamic)parms["array"]).Length == 0)
            {
                data.Clear();
                data.Add("error", responseErrors(Convert.ToInt32("-501"), "projectStatusCodes"));
                appendError(data);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }


            foreach (ASObject o in (IEnumerable)parms["array"])
            {
                data = new ASObject();
                results = new ASObject();
                obj = new ASObject();

                addProjectStatusFields(obj, o);
                // The true argument is the only difference from the call in postHandler.
                results = i.ProcessData(obj, true);

                if (results.ContainsKey("ProjectStatusKey"))
                    data.Add("projectStatusKey", Encrypt(Convert.ToString(results["ProjectStatusKey"])));

                if (results.ContainsKey("errors"))
                {
                    var error = new ASObject();
                    if (u.OverrideBlank(o["gridKey"]).Length > 0)
                        gridKey = Convert.ToString(o["gridKey"]);

                    error.Add("error", responseErrors(results, "projectStatusCodes", StatusCodes.BAD_REQUEST));
                    appendError(error);
                }
                else
                {
                    data.Add("data", o);
                    appendSuccess(data);
                }
            }

        }

        /// <summary>
        /// Copies the client's camelCase fields into the PascalCase names the importer reads, and
        /// carries the base isImport flag along; dest is the obj handed to ProcessData.
        /// </summary>
        private void addProjectStatusFields(ASObject dest, Object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "ProjectStatusID", "projectStatusID");
            addField(dest, (ASObject)src, "ProjectStatus", "projectStatus");
            addField(dest, (ASObject)src, "DisplayOrder", "displayOrder");
            addField(dest, (ASObject)src, "Active", "active");
            addField(dest, (ASObject)src, "IncludeInForcast", "includeInForcast");
            addField(dest, (ASObject)src, "IsActive", "isActive");
            addField(dest, (ASObject)src, "TimeActive", "timeActive");
            addField(dest, (ASObject)src, "ExpenseActive", "expenseActive");
            addField(dest, (ASObject)src, "Locked", "locked");
            addField(dest, (ASObject)src, "OnHold", "onHold");
            addField(dest, (ASObject)src, "StatusCategory", "statusCategory");
            // The two key fields pass an extra true to addField, which no other field here does.
            addField(dest, (ASObject)src, "ProjectStatusKey", "projectStatusKey", true);
            addField(dest, (ASObject)src, "CompanyKey", "companyKey", true);
            addField(dest, (ASObject)src, "LastModified", "lastModified");
            addField(dest, (ASObject)src, "DisplayName", "displayName");

        }
       

    }
}
