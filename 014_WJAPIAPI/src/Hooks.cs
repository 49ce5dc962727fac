/*
 * Serves the REST actions for one company's API hook records by translating between the encrypted
 * keys and event names the client uses and the numeric keys and entity/action pairs the stored
 * procedures use. GET reads every hook for the company and rebuilds each event name from the
 * stored Entity and Action columns. POST takes an "array" of hook items, maps each event name to
 * an entity and a one-letter action, and then either inserts the hook or updates it. DELETE finds
 * the key in the apiHookKey request field or the last path segment, and PUT always answers with an
 * error. Hook keys go out through Encrypt and come back through Decrypt, and every database call
 * reuses the shared d member.
 */
using com.TheSilentGroup.Fluorine;
using System;
using System.Data;
using System.Web;
using System.Collections;
using System.Security.Cryptography;
using System.Collections.Generic;
using GALTEVIO.Framework;


namespace WJAPI.API
{
    /// <summary>
    /// Each instance handles one request. The first constructor sets companyKey and userKey for the
    /// database handlers, and the second sets only the path that deleteHandler splits.
    /// </summary>
    public class Hooks : APIBase
    {
        /// <summary>
        /// API method to handle all actions belonging to the api hook object.
        /// </summary>
        /// <param name="companyKey">Company key for the owner of the hooks</param>
        public Hooks(Int64 companyKey, Int64 userKey)
        {
            // companyKey is sent as CompanyKey to the get, insert, update and delete procedures,
            // and userKey is sent as UserKey to insert and update.
            this.companyKey = companyKey;
            this.userKey = userKey;
        }
        public Hooks(string path)
        {
            // This constructor does not assign companyKey or userKey, so a handler that sends them
            // to a procedure gets whatever those fields already hold.
            this.path = path;
        }
        /// <summary>
        /// Handles deletion of an api hook
        /// </summary>
        public override void deleteHandler()
        {
            ASObject error = new ASObject();
            // The path is split on '/' and only the last segment is used. For example,
            // "api/hooks/abc" yields "abc", and a path ending in '/' yields an empty last segment.
            string[] pathVars = u.OverrideBlank(path).Split(new Char[] { '/' });
            ASObject res = new ASObject();
            string hookKey = "";
            // should be called legacyHookKey now
            try
            {
                // The request field is decrypted first. If Decrypt throws, the handler logs the
                // error, appends it and returns without looking at the path.
                hookKey = Decrypt(u.OverrideBlank(request["apiHookKey"]));
            }
            catch (Exception ex)
            {
                log("error:" + ex.Message + ", Stack Trace:" + ex.StackTrace, context.Request.HttpMethod, true);
                error.Clear();
                error.Add("error", "invalid apihookkey: " + ex.Message);
                appendError(error);
                return;
            }
            // A non-empty decrypted key wins over the path. deleteHook is handed the original
            // encrypted text because it decrypts again itself, and the response re-encrypts the
            // decrypted key. Success is reported once the procedure has run; nothing here checks
            // whether a row was removed.
            if (hookKey.Length > 0)
            {
                deleteHook(u.OverrideBlank(request["apiHookKey"]));
                res.Add("apiHookKey", Encrypt(hookKey));
                appendSuccess(res);
            }
            else if (IsNumeric(pathVars[pathVars.Length - 1]))
            {
                error.Clear();
                error.Add("error", "expecting an alphanumeric key");
                appendError(error);
            }
            else if (pathVars[pathVars.Length - 1].ToString().ToLower() == "hooks")
            {
                error.Clear();
                error.Add("error", "missing hook key or hook identifier to delete");
                appendError(error);
            }
            else
            { //need to support the legacyapikey now
                try
                {
                    // The last segment is decrypted only to test it. If the plain value is
                    // numeric, the still-encrypted segment goes to deleteHook and is echoed back
                    // unchanged. If it is not numeric, error code -600 is returned, and a Decrypt
                    // exception is reported by the catch below.
                    if (IsNumeric(Decrypt(pathVars[pathVars.Length - 1])))
                    {
                        deleteHook(pathVars[pathVars.Length - 1]);
                        res.Add("apiHookKey", pathVars[pathVars.Length - 1]);
                        appendSuccess(res);
                    }
                    else
                    {
                        error.Clear();
                        error.Add("error", responseErrors(Convert.ToInt32("-600"), "hooks", 0));
                        appendError(error);
                    }
                }
                catch (Exception ex)
                {
                    log("error:" + ex.Message + ", Stack Trace:" + ex.StackTrace, context.Request.HttpMethod, true);
                    error.Clear();
                    error.Add("legacy zapier error", "invalid legacy apihookkey: " + ex.Message);
                    appendError(error);
                }


            }
        }

        /// <summary>
        /// Handles requests by the API client to get the api hooks.
        /// </summary>
        public override void getHandler()
        {
            try
            {

                // The whole list is placed under "hooks" in data. Any exception from the query or
                // row mapping becomes an "Unknown error" with status 500.
                data.Add("hooks", getHookList(companyKey));
            }
            catch (Exception exCtl)
            {
                appendError("Unknown error: " + exCtl.Message, "", 500, 0);
            }
            finally
            {

            }
        }

        /// <summary>
        /// This method will get a list of api hook records based on company key
        /// </summary>
        /// <returns></returns>
        public ArrayList getHookList(Int64 companyKey)
        {
            // RemoveParameters runs before the single CompanyKey parameter is added, and the query
            // follows those calls; the same order appears before every procedure call in this
            // class.
            d.RemoveParameters();
            d.AddParameter("CompanyKey", companyKey);
            DataTable dt = d.ExecuteDataTable("sptApiHookGet");

            // One object is built per row. The numeric key is encrypted before it leaves the API,
            // and target_url, userToken and active are copied from the row as they are.
            ArrayList res = new ArrayList();
            foreach (DataRow dr in dt.Rows)
            {
                ASObject o = new ASObject();
                o.Add("apiHookKey", Encrypt(Convert.ToString(dr["ApiHookKey"])));
                o.Add("target_url", dr["Url"]);
                o.Add("userToken", dr["UserToken"]);
                o.Add("active", dr["Active"]);

                // Entity is lowercased, so "tLead" and "TLEAD" both match. For example, Entity
                // "tLead" with Action "U" gives "opportunity_update". Cases with a fixed event
                // name, such as project_status_update, ignore the Action column. An Entity not
                // listed leaves the object without an "event" key, and an unknown Action gives a
                // name ending in "_", such as "task_".
                switch (u.OverrideBlank(dr["Entity"]).ToLower())
                {
                    case "tactivity":
                        o.Add("event", "activity_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "tcompany":
                        o.Add("event", "company_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "tuser":
                        o.Add("event", "contact_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "tlead":
                        o.Add("event", "opportunity_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "tproject":
                        o.Add("event", "project_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "tproject_status_update":
                        o.Add("event", "project_status_update");
                        break;
                    case "ttask":
                        o.Add("event", "task_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "ttask_update":
                        o.Add("event", "task_update");
                        break;
                    case "ttask_complete":
                        o.Add("event", "task_complete");
                        break;
                    case "ttask_completedate":
                        o.Add("event", "task_complete_date_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "ttask_status":
                        o.Add("event", "task_status_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "ttaskuser":
                        o.Add("event", "taskUser_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "trequest_reject":
                        o.Add("event", "project_request_reject");
                        break;
                    case "tuserlead":
                        o.Add("event", "lead_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "ttodo":
                        o.Add("event", "todo_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "tbrainlog":
                        o.Add("event", "trainer_login");
                        break;
                    case "tprojectteam":
                        o.Add("event", "project_teams_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "tdiary":
                        o.Add("event", "project_conversation_" + getAction(Convert.ToString(dr["Action"])));
                        break;
                    case "tapinotification":
                        o.Add("event", "api_notification");
                        break;
                }
                res.Add(o);

            }

            return res;
        }

        /// <summary>
        /// Turns the stored one-letter action into the suffix used in event names: "I" becomes
        /// "add", "U" becomes "update", "D" becomes "delete". Any other value, including lowercase,
        /// becomes "". These are the same letters updateHook writes.
        /// </summary>
        private string getAction(string val)
        {
            switch (val)
            {
                case "I":
                    return "add";
                case "U":
                    return "update";
                case "D":
                    return "delete";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Handles requests by the API client to add or update api hook records.
        /// </summary>
        public override void postHandler()
        {
            GALTEVIO.Framework.RemoteObjectRequest rr = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey); //For constructing an API resource
            ASObject error = new ASObject();

            // parms["array"] is read dynamically for its Length. More than 100 items returns error
            // -700 and zero items returns error -701, both before any item is processed. Exactly
            // 100 items is accepted.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                error.Clear();
                error.Add("error", responseErrors(Convert.ToInt32("-700"), "hooks", 0));
                appendError(error);
            }
            else
            {
                if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
                {
                    error.Clear();
                    error.Add("error", responseErrors(Convert.ToInt32("-701"), "hooks", 0));
                    appendError(error);
                }
                else
                {
                    // Items are handled one by one. An item with an empty target_url or event adds
                    // error -600 and the loop moves on, so a single response can hold both errors
                    // and successes.
                    foreach (ASObject item in (IEnumerable)parms["array"])
                    {

                        if (u.OverrideBlank(item["target_url"]).Length == 0)
                        {
                            error.Clear();
                            error.Add("error", responseErrors(Convert.ToInt32("-600"), "hooks", 0));
                            appendError(error);
                        }
                        else if (u.OverrideBlank(item["event"]).Length == 0)
                        {
                            error.Clear();
                            error.Add("error", responseErrors(Convert.ToInt32("-600"), "hooks", 0));
                            appendError(error);
                        }
                        else
                        {
                            // A null result means updateHook did not recognise the event. It has
                            // already appended an error and set the bad-request status, so the
                            // item is skipped.
                            GALTEVIO.Framework.DAL hookResult = updateHook(item);
                            if (hookResult == null)
                            {
                                continue;
                            }
                            // updateHook returns the same d it used, so this assignment keeps d
                            // pointing at the object whose ReturnValue and parameters are read
                            // next.
                            d = hookResult;
                            if (d.ReturnValue > 0)
                            {
                                ASObject newSuccess = new ASObject();
                                // A positive ReturnValue is encrypted and returned as the new key.
                                // The success entry uses the field name "hookKey", while the GET
                                // and DELETE responses use "apiHookKey".
                                newSuccess.Add("hookKey", Encrypt(Convert.ToString(d.ReturnValue)));
                                success.Add(newSuccess);
                            }
                            else
                            {
                                ASObject newSuccess = new ASObject();

                                // A ReturnValue of zero or less is reported with the ApiHookKey
                                // parameter value, or 0 if it is null, encrypted and paired with
                                // the "already exists" message.
                                newSuccess.Add("hookKey", Encrypt(Convert.ToString(u.OverrideNull(d.GetParameterValue("ApiHookKey"), 0))));
                                newSuccess.Add("message", "This hook already exists");

                                success.Add(newSuccess);
                            }

                        }
                    }
                }
            }
        }

        public GALTEVIO.Framework.DAL updateHook(ASObject item)
        {

            // This local u hides any field named u for the rest of the method, so every
            // OverrideBlank call below uses this new instance.
            GALTEVIO.Framework.Utilities u = new GALTEVIO.Framework.Utilities(); //For custom validation
            string entity = "";
            string action = "";
            // The event name must match exactly, with no case folding; for example, "Task_add"
            // matches nothing. Every event name that getAction and getHookList can produce appears
            // here, except lead_delete. An unmatched event leaves entity and action empty and
            // takes the error branch.
            switch (u.OverrideBlank(item["event"]))
            {
                case "activity_add":
                    entity = "tActivity";
                    action = "I";
                    break;
                case "activity_update":
                    entity = "tActivity";
                    action = "U";
                    break;
                case "activity_delete":
                    entity = "tActivity";
                    action = "D";
                    break;
                case "company_add":
                    entity = "tCompany";
                    action = "I";
                    break;
                case "company_update":
                    entity = "tCompany";
                    action = "U";
                    break;
                case "company_delete":
                    entity = "tCompany";
                    action = "D";
                    break;
                case "contact_add":
                    entity = "tUser";
                    action = "I";
                    break;
                case "contact_update":
                    entity = "tUser";
                    action = "U";
                    break;
                case "contact_delete":
                    entity = "tUser";
                    action = "D";
                    break;
                case "lead_add":
                    entity = "tUserLead";
                    action = "I";
                    break;
                case "lead_update":
                    entity = "tUserLead";
                    action = "U";
                    break;
                case "opportunity_add":
                    entity = "tLead";
                    action = "I";
                    break;
                case "opportunity_update":
                    entity = "tLead";
                    action = "U";
                    break;
                case "opportunity_delete":
                    entity = "tLead";
                    action = "D";
                    break;
                case "project_add":
                    entity = "tProject";
                    action = "I";
                    break;
                case "project_request_reject":
                    entity = "tRequest_Reject";
                    action = "U";
                    break;
                case "project_status_update":
                    entity = "tProject_Status_Update";
                    action = "U";
                    break;
                case "project_update":
                    entity = "tProject";
                    action = "U";
                    break;
                case "project_delete":
                    entity = "tProject";
                    action = "D";
                    break;
                case "task_add":
                    entity = "tTask";
                    action = "I";
                    break;
                case "task_update":
                    entity = "tTask";
                    action = "U";
                    break;
                case "task_complete":
                    entity = "tTask_Complete";
                    action = "U";
                    break;
                case "task_complete_date_update":
                    entity = "tTask_CompleteDate";
                    action = "U";
                    break;
                case "task_status_update":
                    entity = "tTask_Status";
                    action = "U";
                    break;
                case "task_delete":
                    entity = "tTask";
                    action = "D";
                    break;
                case "taskUser_add":
                    entity = "tTaskUser";
                    action = "I";
                    break;
                case "taskUser_delete":
                    entity = "tTaskUser";
                    action = "D";
                    break;
                case "todo_add":
                    entity = "tTodo";
                    action = "I";
                    break;
                case "todo_update":
                    entity = "tTodo";
                    action = "U";
                    break;
                case "todo_delete":
                    entity = "tTodo";
                    action = "D";
                    break;
                case "trainer_login":
                    entity = "tBrainLog";
                    action = "I";
                    break;
                case "project_teams_add":
                    entity = "tProjectTeam";
                    action = "I";
                    break;
                case "project_teams_update":
                    entity = "tProjectTeam";
                    action = "U";
                    break;
                case "project_teams_delete":
                    entity = "tProjectTeam";
                    action = "D";
                    break;
                case "project_conversation_add":
                    entity = "tDiary";
                    action = "I";
                    break;
                case "project_conversation_update":
                    entity = "tDiary";
                    action = "U";
                    break;
                case "project_conversation_delete":
                    entity = "tDiary";
                    action = "D";
                    break;
                case "api_notification":
                    entity = "tAPINotification";
                    action = "I";
                    break;

            }
            if (action.Length > 0 && entity.Length > 0)
            {

                // The client's apiHookKey is decrypted and run through OverrideBlank with a
                // default of 0. A value above zero selects the update procedure, while a missing
                // or blank key leads to an insert. For example, an item with no apiHookKey inserts
                // a new hook.
                if (u.OverrideBlank(Decrypt(u.OverrideBlank(item["apiHookKey"])), 0, "") > 0)
                {
                    d.RemoveParameters();
                    // The key is decrypted again from the raw item value. Only this update path
                    // passes Active; the insert leaves it to the procedure.
                    d.AddParameter("ApiHookKey", Decrypt(Convert.ToString(item["apiHookKey"])));
                    d.AddParameter("UserKey", userKey);
                    d.AddParameter("CompanyKey", companyKey);
                    d.AddParameter("Url", item["target_url"]);
                    d.AddParameter("Entity", entity);
                    d.AddParameter("Action", action);
                    d.AddParameter("APIAccessToken", apiAccessToken);
                    // The item's userToken is passed to OverrideBlank together with the userToken
                    // field as its second argument.
                    d.AddParameter("UserToken", u.OverrideBlank(item["userToken"], userToken));
                    d.AddParameter("Active", item["active"]);
                    d.ExecNonQuery("sptApiHookUpdate");
                }
                else
                {
                    d.RemoveParameters();
                    d.AddParameter("UserKey", userKey);
                    d.AddParameter("CompanyKey", companyKey);
                    d.AddParameter("Url", item["target_url"]);
                    d.AddParameter("Entity", entity);
                    d.AddParameter("Action", action);
                    d.AddParameter("APIAccessToken", apiAccessToken);
                    d.AddParameter("UserToken", u.OverrideBlank(item["userToken"], userToken));
                    // The insert declares ApiHookKey as an Int output parameter. postHandler reads
                    // it back when ReturnValue is not positive.
                    d.AddParameter("ApiHookKey", SqlDbType.Int, ParameterDirection.Output);
                    d.ExecNonQuery("sptApiHookInsert");
                }
                return d;
            }
            else
            {
                // An unknown event records "invalid event", sets BAD_REQUEST on the response and
                // returns null, which postHandler treats as a signal to skip the item.
                appendError("invalid event", "", 0, 0);
                setupResponse(context, StatusCodes.BAD_REQUEST);
                return null;
            }
        }

        /// <summary>
        /// Calls the api delete hook to remove an api hook from the database
        /// </summary>
        /// <param name="apiHookKey"></param>
        /// <returns></returns>
        public GALTEVIO.Framework.DAL deleteHook(string apiHookKey)
        {
            // Callers must pass the encrypted key, because it is decrypted here. Both
            // deleteHandler paths rely on this. CompanyKey is sent alongside the decrypted key.
            apiHookKey = Decrypt(apiHookKey);
            d.RemoveParameters();
            d.AddParameter("CompanyKey", companyKey);
            d.AddParameter("ApiHookKey", apiHookKey);
            d.ExecNonQuery("sptApiHookDelete");
            return d;
        }

        /// <summary>
        /// Handles requests for PUT against an api hook object
        /// </summary>
        public override void putHandler()
        {
            // PUT is not supported. It always returns error -700, the same code postHandler uses
            // for an array of more than 100 items.
            ASObject error = new ASObject();
            error.Add("error", responseErrors(Convert.ToInt32("-700"), "hooks", 0));
            appendError(error);
        }



    }
}
