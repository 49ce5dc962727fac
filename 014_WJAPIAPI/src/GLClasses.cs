/*
 * Exposes general-ledger classes through delete, get, post and put handlers that read the
 * inherited request, parms, companyKey and userKey and write results into the inherited errors and
 * data collections or through appendSuccess and appendError. Delete and get decrypt a classKey
 * from the query string and call the GLClass module. Delete sends a deletedItems batch to
 * updateClass, and get uses getData for one class or loadClasses for the full list. Post and put
 * accept a batch of 1 to 100 items, map each one through addGLClassFields and send it to an EDI
 * import of type GLCLASS, reporting success or failure per item.
 */
using System;
using System.Collections;
using System.Data;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.Modules.Admin.GL;

namespace WJAPI.API
{
    public class GLClasses : APIBase
    {
        public GLClasses(String path)
        {
            this.path = path;
        }
        override public void deleteHandler()
        {
            // Deletes stay disabled unless the AllowAPIDeletes setting converts to true; when it
            // doesn't, responseInvalid is sent and no lookup or delete is attempted.
            bool bolAllowDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!bolAllowDeletes)
            {
                responseInvalid();
                return;
            }

            //Initializing an instance of the GLClass.
            GLClass glc = new GLClass();
            RemoteObjectRequest RequestDO = new RemoteObjectRequest(companyKey, userKey);
            ASObject tempObject = new ASObject();

            try
            {
                // A request with no query keys, with no classKey, or with an empty classKey is
                // answered with error code -504, so there is no way to delete every class at once.
                if (request.QueryString.HasKeys())
                {
                    //Check for the classKey
                    if (request.QueryString["classKey"] != null)
                    {
                        if (request.QueryString["classKey"].Length > 0)
                        {
                            DataManager del = new DataManager();
                            ArrayList delArray = new ArrayList();
                            ASObject temp = new ASObject();
                            // The key arrives encrypted in the query string, the same form that
                            // post and put hand back through Encrypt, so it is decrypted before
                            // being placed in the row to delete.
                            temp["ClassKey"] = Decrypt(request.QueryString["classKey"]);
                            delArray.Add(temp);
                            // The deletion goes through updateClass as a DataManager whose only
                            // content is deletedItems, holding one row with a ClassKey, serialized
                            // under the "lines" parameter.
                            del.deletedItems = delArray.ToArray();
                            RequestDO.clearParams();
                            RequestDO.addParam("lines", del.toASObject());
                            glc.updateClass(RequestDO);
                            // This is reached only if updateClass did not throw; any exception
                            // skips the success message and becomes a 500 error below.
                            tempObject.Add("message", "GL Class Deleted.");
                            appendSuccess(tempObject);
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
                    //Deleting the entire list of classes is not supported.
                    errors.Add("-504");
                }
            }
            catch (Exception ex)
            {
                // Failures of any kind, including a classKey that cannot be decrypted, are
                // reported as a 500 carrying the exception message.
                appendError("Unknown error: " + ex.Message, "", 500);
            }
            finally
            {


            }

        }
        override public void getHandler()
        {
            //Initializing an instance of the RemoteObjectRequest.
            RemoteObjectRequest RequestDO = new RemoteObjectRequest(companyKey, userKey);
            ASObject tempObject = new ASObject();
            DataTable dt = new DataTable();
            Int64 classKey = 0;
            GLClass gl = new GLClass();

            // par1 is the key name passed to the GL module, par2 is the query-string name, and
            // rootEl names both the response element and the error context.
            string par1 = "ClassKey";
            string par2 = "classKey";
            string rootEl = "glClass";

            try
            {
                // When classKey is present, a single class is fetched; otherwise the whole list is
                // loaded. With a classKey that is present but empty, -504 is recorded and dt stays
                // an empty table, so an empty glClass list is still added to data.
                if (request.QueryString.HasKeys() && request.QueryString[par2] != null)
                {
                    //Check for the classKey
                    if ((request.QueryString[par2] != null))
                    {
                        if (request.QueryString[par2].Length > 0)
                        {
                            // The decrypted text must parse as an Int64; otherwise Convert throws
                            // and the catch turns it into a 500.
                            classKey = Convert.ToInt64(Decrypt(request.QueryString[par2]));
                            RequestDO.clearParams();
                            RequestDO.addParam(par1, classKey);

                            ASObject RemoteResult = gl.getData(RequestDO);
                            // A blank accessDenied value counts as false; when the value is true,
                            // a -905 error is returned and no data is added.
                            if (Convert.ToBoolean(u.OverrideBlank(RemoteResult["accessDenied"], false)))
                            {
                                tempObject.Clear();
                                tempObject.Add("error", responseErrors(Convert.ToInt32("-905"), rootEl));
                                appendError(tempObject);
                                return;
                            }

                            // A single-class result is read from data.table, whereas the list
                            // result below is read from data.list.
                            dt = (DataTable)((ASObject)RemoteResult["data"])["table"];
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    //List of classes...
                    RequestDO.clearParams();
                    ASObject RemoteResult = gl.loadClasses(RequestDO);
                    dt = (DataTable)((ASObject)RemoteResult["data"])["list"];
                }

                // When isZap is 1, the rows are wrapped in one extra list, so rows [r1, r2] become
                // [[r1, r2]]; a missing isZap falls back to 0 and gives the flat list.
                if (u.OverrideBlank(request.QueryString["isZap"], 0) == 1)
                {
                    ArrayList wrapper = new ArrayList();
                    wrapper.Add(getArrayListFromDataTable(dt));
                    data.Add(rootEl, wrapper);
                }
                else
                {
                    data.Add(rootEl, getArrayListFromDataTable(dt));
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message, "", 500);
            }
            finally
            {

            }
        }
        override public void postHandler()
        {
            //Initializing an instance of the EDI Framework.
            EDI eData = new EDI(EDI.ImportType.GLCLASS, companyKey, userKey);
            ASObject tempObject = new ASObject();
            ASObject Result = new ASObject();
            ASObject dataObj = new ASObject();

            // parms["array"] is read dynamically; more than 100 items gives -500 and empty gives
            // -501, both with a 400 status, so each accepted batch holds 1 to 100 items and
            // nothing is imported otherwise.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                tempObject.Clear();
                tempObject.Add("error", responseErrors(Convert.ToInt32("-500"), "glClass"));
                appendError(tempObject);
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0);
                return;
            }

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                tempObject.Clear();
                tempObject.Add("error", responseErrors(Convert.ToInt32("-501"), "glClass"));
                appendError(tempObject);
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0);
                return;
            }

            //Loop through parameters, build GLClass import.
            foreach (ASObject glC in (IEnumerable)parms["array"])
            {
                // Fresh objects for each item keep one item's fields and results from leaking into
                // the next item's response.
                tempObject = new ASObject();
                Result = new ASObject();
                dataObj = new ASObject();

                addGLClassFields(dataObj, glC);
                Result = eData.ProcessData(dataObj);

                if (Result.Contains("errors"))
                {
                    ASObject err = new ASObject();
                    // gridKey is an inherited field that is set only when the item has a non-blank
                    // gridKey, so an item without one keeps the value from an earlier item in the
                    // batch.
                    if (u.OverrideBlank(glC["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(glC["gridKey"]);
                    }
                    err.Add("error", responseErrors(Result, "glClass", APIBase.StatusCodes.BAD_REQUEST));
                    appendError(err);
                }
                else
                {
                    // The new or existing ClassKey is encrypted before it is returned, which is
                    // the form that get and delete decrypt.
                    if (Result.ContainsKey("ClassKey"))
                    {
                        tempObject.Add("classKey", Encrypt(Convert.ToString(Result["ClassKey"])));
                    }

                    // The caller's original item is echoed back alongside the key so each success
                    // can be matched to its input.
                    tempObject.Add("data", glC);
                    appendSuccess(tempObject);

                }
            }



        }
        /// <summary>
        /// Performs the same size checks, per-item loop and responses as postHandler; the only
        /// difference is that ProcessData is called with true as a second argument.
        /// </summary>
        override public void putHandler()
        {

            //Initializing an instance of the EDI Framework.
            EDI eData = new EDI(EDI.ImportType.GLCLASS, companyKey, userKey);
            ASObject tempObject = new ASObject();
            ASObject Result = new ASObject();
            ASObject dataObj = new ASObject();

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                tempObject.Clear();
                tempObject.Add("error", responseErrors(Convert.ToInt32("-500"), "glClass"));
                appendError(tempObject);
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0);
                return;
            }

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                tempObject.Clear();
                tempObject.Add("error", responseErrors(Convert.ToInt32("-501"), "glClass"));
                appendError(tempObject);
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0);
                return;
            }

            //Loop through parameters, build GLClass import.
            foreach (ASObject glC in (IEnumerable)parms["array"])
            {
                tempObject = new ASObject();
                Result = new ASObject();
                dataObj = new ASObject();

                addGLClassFields(dataObj, glC);
                Result = eData.ProcessData(dataObj, true);

                if (Result.Contains("errors"))
                {
                    ASObject err = new ASObject();
                    if (u.OverrideBlank(glC["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(glC["gridKey"]);
                    }
                    err.Add("error", responseErrors(Result, "glClass", APIBase.StatusCodes.BAD_REQUEST));
                    appendError(err);
                }
                else
                {
                    if (Result.ContainsKey("ClassKey"))
                    {
                        tempObject.Add("classKey", Encrypt(Convert.ToString(Result["ClassKey"])));
                    }

                    tempObject.Add("data", glC);
                    appendSuccess(tempObject);

                }
            }

        }

        /// <summary>
        /// Copies the API's camelCase keys onto the import's field names, so for example officeID
        /// becomes OfficeKey and departmentID becomes DepartmentKey.
        /// </summary>
        private void addGLClassFields(ASObject dest, Object src)
        {
            // The inherited isImport value is stamped on every record before its fields are
            // copied.
            dest["isImport"] = isImport;

            addField(dest, (ASObject)src, "ClassID", "classID", false);
            // classKey is the only field passed true as the final argument.
            addField(dest, (ASObject)src, "ClassKey", "classKey", true);
            addField(dest, (ASObject)src, "ClassName", "className", false);
            addField(dest, (ASObject)src, "Description", "description", false);
            addField(dest, (ASObject)src, "Active", "active", false);
            addField(dest, (ASObject)src, "OfficeKey", "officeID", false);
            addField(dest, (ASObject)src, "DepartmentKey", "departmentID", false);
        }
    }
}
