/*
 * Serves the project-team API resource by answering GET requests with each assigned user of a
 * project and the services that user holds on it, looked up either by an encrypted project key or
 * by an encrypted assignment key. Both lookups first check the caller's "prjEditTeam" right on the
 * project through canEditProjectTeam. Keys arrive encrypted in the query string and are decrypted
 * before use, and the keys sent back are encrypted again. DELETE is gated by the AllowAPIDeletes
 * setting, and POST and PUT are answered as invalid.
 */
using GALTEVIO;
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using System.Collections;
using System.Drawing.Imaging;
using System.ComponentModel;
using GALTEVIO.Framework;

namespace WJAPI.API
{
    public class ProjectTeams: APIBase
    {
        public ProjectTeams(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// The two query-string branches are independent, so a request carrying both projectKey and
        /// projectTeamKey runs both into the same resultData and data. Any failure or denied access
        /// returns early with the same -905 "projectAssignedUsers" error. A key that does not
        /// decrypt to a number makes Convert.ToInt64 throw, which ends in the catch block as
        /// "Unknown error".
        /// </summary>
        public override void getHandler()
        {
            ASObject obj = new ASObject();
            long projectKey = 0;
            ArrayList resultData = new ArrayList();
            long assignmentKey = 0;
            string sql = string.Empty;
            DataTable dtProjectUser;
            long assignedUserKey = 0;
            long assignedProjectKey = 0;
            try
            {
                if (request.QueryString.HasKeys())
                {
                    /*  Items to be fetched based on project key */
                    if (u.OverrideBlank(request.QueryString["projectKey"]).Length > 0)
                    {
                        projectKey = Convert.ToInt64(Decrypt(request.QueryString["projectKey"]));
                        // getProjectAssignedUsers returns null both when the rights check fails
                        // and when the stored procedure yields nothing, so this single null test
                        // covers both cases.
                        DataTable dtUsers = getProjectAssignedUsers(projectKey);
                        if (dtUsers == null)
                        {
                            obj.Clear();
                            obj.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers", 0));
                            appendError(obj);
                            return;
                        }
                        else
                        {
                            // resultData alternates per user between a user object and a services
                            // object: two assigned users give four entries in the order user A,
                            // services A, user B, services B.
                            foreach (DataRow row in dtUsers.Rows)
                            {
                                ASObject user = new ASObject();
                                ASObject services = new ASObject();

                                user.Add("userName", row["UserName"]);
                                user.Add("email", row["Email"]);
                                user.Add("projectKey", Encrypt(Convert.ToString(row["ProjectKey"])));
                                user.Add("assignmentKey", Encrypt(Convert.ToString(row["AssignmentKey"])));
                                // The parameters are reset on every pass so the UserKey and
                                // ProjectKey of the previous row do not remain on the next
                                // services query.
                                d.RemoveParameters(false);
                                d.AddParameter("UserKey", row["UserKey"]);
                                d.AddParameter("ProjectKey", row["ProjectKey"]);
                                sql = "SELECT s.serviceKey,";
                                sql += " s.ServiceCode,";
                                sql += " s.Description";
                                sql += " FROM tProjectUserServices us(nolock)";
                                sql += " INNER Join tService s (nolock) ON us.ServiceKey = s.ServiceKey";
                                sql += " WHERE userKey = @UserKey";
                                sql += " AND ProjectKey = @ProjectKey";
                                // The rows are read by parameter rather than by string
                                // concatenation, so key values never enter the SQL text.
                                services.Add("services", getArrayListFromDataTable(d.ExecuteDataTable(CommandType.Text, sql)));
                                resultData.Add(user);
                                resultData.Add(services);
                            }
                            data.Add("projectTeamData", resultData);
                        }
                    }

                    /* Items to be fetched based on project team key */
                    if (u.OverrideBlank(request.QueryString["projectTeamKey"]).Length > 0)
                    {
                        // This key names a single tAssignment row, whose user and project are then
                        // looked up instead of being taken from the caller.
                        assignmentKey = Convert.ToInt64(Decrypt(request.QueryString["projectTeamKey"]));
                        d.RemoveParameters(false);
                        d.AddParameter("@assignmentKey", assignmentKey);
                        sql = "SELECT userKey,projectKey";
                        sql += " FROM tAssignment (nolock)";
                        sql += " WHERE AssignmentKey = @assignmentKey";
                        dtProjectUser = d.ExecuteDataTable(CommandType.Text, sql);
                        // A missing assignment gets the same error as a denied right, so the
                        // response does not show which of the two happened.
                        if (dtProjectUser == null || dtProjectUser.Rows.Count == 0)
                        {
                            obj.Clear();
                            obj.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers", 0));
                            appendError(obj);
                            return;
                        }
                        assignedUserKey = Convert.ToInt64(dtProjectUser.Rows[0]["userKey"]);
                        assignedProjectKey = Convert.ToInt64(dtProjectUser.Rows[0]["projectKey"]);

                        // The rights check runs on the project found through the assignment, after
                        // the lookup, because the caller supplies no project key in this branch.
                        if (!canEditProjectTeam(assignedProjectKey))
                        {
                            obj.Clear();
                            obj.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers", 0));
                            appendError(obj);
                            return;
                        }

                        // This returns a single row for the user and project pair, so this branch
                        // adds exactly two entries to resultData: one user object, then one
                        // services object.
                        DataRow dtExistingAssignedProjectUsers = dw.GetAssignedProjectUser(assignedProjectKey, assignedUserKey);
                        if (dtExistingAssignedProjectUsers == null)
                        {
                            obj.Clear();
                            obj.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers", 0));
                            appendError(obj);
                            return;
                        }
                        ASObject user1 = new ASObject();
                        user1.Add("UserName", dtExistingAssignedProjectUsers["UserName"]);
                        user1.Add("Email", dtExistingAssignedProjectUsers["Email"]);
                        user1.Add("ProjectKey", Encrypt(Convert.ToString(dtExistingAssignedProjectUsers["ProjectKey"])));
                        user1.Add("AssignmentKey", Encrypt(Convert.ToString(dtExistingAssignedProjectUsers["AssignmentKey"])));
                        resultData.Add(user1);

                        ASObject services1 = new ASObject();
                        d.RemoveParameters(false);
                        d.AddParameter("UserKey", assignedUserKey);
                        d.AddParameter("ProjectKey", assignedProjectKey);
                        sql = "SELECT s.serviceKey,";
                        sql += " s.ServiceCode,";
                        sql += " s.Description";
                        sql += " FROM tProjectUserServices us(nolock)";
                        sql += " INNER Join tService s (nolock) ON us.ServiceKey = s.ServiceKey";
                        sql += " WHERE userKey = @UserKey";
                        sql += " AND ProjectKey = @ProjectKey";
                        services1.Add("services", getArrayListFromDataTable(d.ExecuteDataTable(CommandType.Text, sql)));
                        resultData.Add(services1);

                        data.Add("projectTeamData", resultData);
                    }
                }
            }
            catch (Exception ex)
            {
                appendError("Unknown error: "+ex.Message);
            }
        }

        /// <summary>
        /// A new Rights object is built on every call and stored in r, so each check uses the
        /// current userKey and companyKey.
        /// </summary>
        private bool canEditProjectTeam(long projectKey)
        {
            r = new GALTEVIO.Framework.Rights(this.userKey, this.companyKey, true);
            return r.checkAccess(this.companyKey, "tProject", projectKey, "prjEditTeam", true, false, r.ClientLogin);
        }

        /// <summary>
        /// The rights check comes before the query, so a caller without "prjEditTeam" on the
        /// project gets null and the stored procedure is never run.
        /// </summary>
        private DataTable getProjectAssignedUsers(long projectKey)
        {
            if (!canEditProjectTeam(projectKey))
            {
                return null;
            }
            d.RemoveParameters(false);
            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey);
            return d.ExecuteDataTable("spProjectLoadAssignedUsers");
        }

        /// <summary>
        /// Only a true AllowAPIDeletes setting lets the request through. Otherwise the request is
        /// answered with responseInvalid.
        /// </summary>
        public override void deleteHandler()
        {
            bool allowDelete = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            if (allowDelete == false)
            {
                responseInvalid();
                return;
            }
            else
            {
                ASObject obj = new ASObject();

                try
                {
                    // With a projectKey present, the success message is sent. Without one, error
                    // code -504 is added.
                    if (u.OverrideBlank(request.QueryString["projectKey"]).Length > 0)
                    {                      
                        obj.Add("message", "Assigned User has been deleted.");
                        appendSuccess(obj);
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
                finally
                {
                }
            }
        }

        /// <summary>
        /// POST on this resource is always answered with responseInvalid.
        /// </summary>
        public override void postHandler()
        {
            responseInvalid();
        }

        /// <summary>
        /// PUT is handled the same way as POST.
        /// </summary>
        public override void putHandler()
        {
            responseInvalid();
        }
    }
}
