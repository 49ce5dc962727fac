/*
 * Serves team records through API handlers for delete, get, post and put. Delete and get read the
 * query string, decrypt key values and pass them through a RemoteObjectRequest to the Team module.
 * Get then trims the returned table to a chosen set of columns and stores it under "team" in the
 * response data. Post and put take a batch of 1 to 100 entries from parms["array"], map each entry
 * with addTeamFields, send it to an EDI user import, and record a success or an error per entry,
 * so a failing entry does not stop the rest. The request, keys, errors, data, parms and gridKey
 * are inherited state, not declared here.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.Company;
using GALTEVIO.Framework;
using GALTEVIO.Framework.Common;


namespace WJAPI.API
{
    public class Teams : APIBase
    {
        /// <summary>
        /// Keeps the route path given by the caller in the inherited path field.
        /// </summary>
        public Teams(string path) : base()
        {
            this.path = path;
        }

        /// <summary>
        /// Deletes one team, identified by an encrypted teamKey query value, when the
        /// AllowAPIDeletes setting permits it.
        /// </summary>
        public override void deleteHandler()
        {
            bool allowAMDelete = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes")));
            // When deletes are disabled, the handler answers invalid and returns before it reads
            // the query string or builds any request.
            if (!allowAMDelete)
            {
                responseInvalid();
                return;
            }

            Team team = new Team();
            RemoteObjectRequest remoteRequest = new RemoteObjectRequest(companyKey, userKey);
            ASObject RetObj = new ASObject();

            try
            {
                // Each of three cases records error code -504: the query string has no keys,
                // teamKey is absent, or teamKey is empty.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["teamKey"] != null)
                    {
                        if (request.QueryString["teamKey"].Length > 0)
                        {
                            remoteRequest.clearParams();
                            // Clients hold encrypted team keys, the same form that post and put
                            // return through Encrypt, so the key is decrypted before it is sent.
                            remoteRequest.addParam("TeamKey", Decrypt(request.QueryString["teamKey"]));
                            team.deleteTeam(remoteRequest);

                            // The success message is added only after deleteTeam returns without
                            // throwing; a decrypt or delete failure goes to the catch instead.
                            RetObj.Add("message", "Team Deleted.");
                            appendSuccess(RetObj);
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
                appendError("Unknown error: " + ex.Message);
            }
        }

        /// <summary>
        /// Looks up team data by one query key, in this order of precedence: teamKey, then email,
        /// then userKey, then userId. With none of them present it lists every team user of the
        /// company.
        /// </summary>
        public override void getHandler()
        {
            RemoteObjectRequest remoteRequest = new RemoteObjectRequest(companyKey, userKey);
            Int64 teamKey = 0;

            // Modules
            Team team = new Team();

            DataTable dtFull = new DataTable();
            DataTable dt = new DataTable();

            ASObject TeamObj = new ASObject();

            // This narrow default applies to the company-wide list in the else branch below.
            string[] myFields = { "TeamKey", "UserID" };

            try
            {
                if (request.QueryString.HasKeys() && (request.QueryString["teamKey"] != null || request.QueryString["email"] != null
                    || request.QueryString["userKey"] != null || request.QueryString["userId"] != null))
                {
                    // With a lookup key present, the default projection is the wider field
                    // set. Only a non-empty teamKey narrows it back to TeamKey and UserID, and
                    // email, userKey and userId lookups keep the wide set.
                    myFields = new string[] { "TeamKey", "TeamName", "UserName", "Active", "Email" };
                    if (request.QueryString["teamKey"] != null)
                    {
                        if (request.QueryString["teamKey"].Length > 0)
                        {
                            myFields = new string[] { "TeamKey", "UserID" };
                            // The decrypted value must parse as a 64-bit integer, otherwise
                            // Convert throws and the catch reports an unknown error.
                            teamKey = Convert.ToInt64(Decrypt(request.QueryString["teamKey"]));
                            remoteRequest.clearParams();
                            remoteRequest.addParam("Entity", "TeamKey");
                            remoteRequest.addParam("TeamKey", teamKey);
                            // Only the teamKey lookup also passes CompanyKey. The other lookups
                            // send just Entity and EntityKey.
                            remoteRequest.addParam("CompanyKey", companyKey);
                            TeamObj = team.getTeamUserData(remoteRequest);
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                    else if (request.QueryString["email"] != null)
                    {
                        if (request.QueryString["email"].Length > 0)
                        {
                            remoteRequest.clearParams();
                            remoteRequest.addParam("Entity", "Email");
                            // Email and userId are sent as plain text after OverrideBlank, while
                            // userKey is decrypted first, like teamKey.
                            remoteRequest.addParam("EntityKey", u.OverrideBlank(request.QueryString["email"]));
                            TeamObj = team.getTeamUserData(remoteRequest);
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                    else if (request.QueryString["userKey"] != null)
                    {
                        if (request.QueryString["userKey"].Length > 0)
                        {
                            remoteRequest.clearParams();
                            remoteRequest.addParam("Entity", "UserKey");
                            remoteRequest.addParam("EntityKey", Decrypt(request.QueryString["userKey"]));
                            TeamObj = team.getTeamUserData(remoteRequest);
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                    else if (request.QueryString["userId"] != null)
                    {
                        if (request.QueryString["userId"].Length > 0)
                        {
                            remoteRequest.clearParams();
                            remoteRequest.addParam("Entity", "UserId");
                            remoteRequest.addParam("EntityKey", u.OverrideBlank(request.QueryString["userId"]));
                            TeamObj = team.getTeamUserData(remoteRequest);
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    remoteRequest.clearParams();
                    remoteRequest.addParam("CompanyKey", companyKey);
                    TeamObj = team.getTeamUserList(remoteRequest);
                }

                // Both lookup paths return the rows nested as data.table inside the result object.
                dtFull = (DataTable)((ASObject)((ASObject)TeamObj)["data"])["table"];

                DataView view = new DataView(dtFull);
                // ToTable with distinct set to false keeps every row, duplicates included, and
                // only the listed columns in the listed order. It throws if a listed column is
                // missing from dtFull.
                dt = view.ToTable(false, myFields);

                // An isZap value of 1 wraps the row list in a one-element list, so the response
                // holds [[rows]]. Any other value returns the plain list.
                if (u.OverrideBlank(request.QueryString["isZap"], 0L, "") == 1)
                {
                    ArrayList AZllist = new ArrayList();
                    AZllist.Add(getArrayListFromDataTable(dt));
                    data.Add("team", AZllist);
                }
                else
                {
                    data.Add("team", getArrayListFromDataTable(dt));
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: " + ex.Message);
            }
        }

        /// <summary>
        /// Creates teams from a batch of entries through the EDI user import.
        /// </summary>
        public override void postHandler()
        {
            EDI edi = new EDI(EDI.ImportType.import_Users, companyKey, userKey);
            ASObject retObj = new ASObject();
            ASObject ret = new ASObject();
            ASObject modified = new ASObject();

            // parms["array"] must expose Length through dynamic binding. More than 100 entries
            // gives error -500 with status 429, and nothing is processed.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                retObj.Clear();
                retObj.Add("error", responseErrors(Convert.ToInt32("-500"), "teams"));
                appendError(retObj);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0);
                return;
            }
            // An empty batch gives error -501 with status 400.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                retObj.Clear();
                retObj.Add("error", responseErrors(Convert.ToInt32("-501"), "teams"));
                appendError(retObj);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0);
                return;
            }

            foreach (ASObject obj in (IEnumerable)parms["array"])
            {
                // Fresh objects for each entry keep fields and results from the previous entry out
                // of this one.
                retObj = new ASObject();
                ret = new ASObject();
                modified = new ASObject();
                addTeamFields(modified, obj);
                ret = edi.ProcessData(modified);

                // The new key is encrypted so that clients can pass it back to the get and delete
                // handlers, which decrypt it.
                if (ret.ContainsKey("TeamKey"))
                {
                    retObj.Add("teamKey", Encrypt(Convert.ToString(ret["TeamKey"])));
                }

                if (ret.Contains("errors"))
                {
                    ASObject err = new ASObject();
                    // The inherited gridKey is set before responseErrors builds the error. It is
                    // not reset in this method, so a later failing entry without a gridKey keeps
                    // the earlier value.
                    if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(obj["gridKey"]);
                    }
                    err.Add("error", responseErrors(ret, "teams", StatusCodes.BAD_REQUEST));
                    appendError(err);
                    // continue skips the success record, so a teamKey already placed in retObj is
                    // dropped for a failed entry.
                    continue;
                }
                // The success record echoes the caller's original entry, not the mapped fields
                // sent to EDI.
                retObj.Add("data", obj);
                appendSuccess(retObj);
            }
        }

        /// <summary>
        /// Updates teams through the same batch flow as postHandler. The one difference is the team
        /// name check before mapping.
        /// </summary>
        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.import_Users, companyKey, userKey);
            ASObject retObj = new ASObject();
            ASObject ret = new ASObject();
            ASObject modified = new ASObject();

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                retObj.Clear();
                retObj.Add("error", responseErrors(Convert.ToInt32("-500"), "teams"));
                appendError(retObj);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0);
                return;
            }
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                retObj.Clear();
                retObj.Add("error", responseErrors(Convert.ToInt32("-501"), "teams"));
                appendError(retObj);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0);
                return;
            }

            foreach (ASObject obj in (IEnumerable)parms["array"])
            {
                retObj = new ASObject();
                ret = new ASObject();
                modified = new ASObject();

                if (obj["teamName"] != null)
                {
                    // When ValidTeamName returns zero or less for this company, teamKey is set to
                    // -1 in the mapped fields before addTeamFields adds the rest.
                    if (!(dw.ValidTeamName(companyKey, Convert.ToString(obj["teamName"])) > 0))
                    {
                        modified["teamKey"] = -1;
                    }
                }

                addTeamFields(modified, obj);
                ret = edi.ProcessData(modified);

                if (ret.ContainsKey("TeamKey"))
                {
                    retObj.Add("teamKey", Encrypt(Convert.ToString(ret["TeamKey"])));
                }

                if (ret.Contains("errors"))
                {
                    ASObject err = new ASObject();
                    if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(obj["gridKey"]);
                    }
                    err.Add("error", responseErrors(ret, "teams", StatusCodes.BAD_REQUEST));
                    appendError(err);
                    continue;
                }
                retObj.Add("data", obj);
                appendSuccess(retObj);
            }
        }

        /// <summary>
        /// Maps one client entry to the field names that EDI.ProcessData receives, and copies the
        /// inherited isImport flag.
        /// </summary>
        private void addTeamFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;

            addField(dest, (ASObject)src, "TeamName", "teamName");
            // UserKey is filled from userID here and from userKey on the next line, which passes
            // true. How the two sources combine depends on addField.
            addField(dest, (ASObject)src, "UserKey", "userID");
            addField(dest, (ASObject)src, "UserKey", "userKey", true);
        }
    }
}
