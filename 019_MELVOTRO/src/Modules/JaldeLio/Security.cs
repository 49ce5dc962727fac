/*
 * Admin-facing calls that manage security groups and the rights assigned to them. loadDashboard
 * runs package setup for sys_admin, then puts the group list and the user list on the response.
 * The other calls copy a group, rename one, switch a single right on or off for a group, and read
 * which rights a group holds. Every call except getSecurityGroupRights requires the sys_admin
 * right after initRequest.
 */
using com.TheSilentGroup.Fluorine;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;
using System;
using System.Data;
using System.Web;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.JaldeLio
{
    public class Security : RemoteObjectHandler
    {

       public ASObject loadDashboard(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            packageSetup(data,"","sys_admin","","","");
            getSecurityGroup();
            getUsers();

            return setResponse();
        }

        /// <summary>
        /// Sends DBNull as the group key and stores the result as securityGroupList. Both helpers
        /// rely on initRequest having already run in the calling method.
        /// </summary>
        void getSecurityGroup()
        {
            d.RemoveParameters();
            d.AddParameter("@SecurityGroupKey", System.DBNull.Value);
            addTable(d.ExecuteDataTable("sptSecurityGroupGet"), "securityGroupList");
        }

        void getUsers()
        {
            d.RemoveParameters();
            addTable(d.ExecuteDataTable("sptUserGetList"), "userGetList");
        }

        public ASObject copySecurityGroup(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            // The initial -1 is overwritten by sptCopySecurityGroup's ReturnValue, which goes back
            // to the client as newSecurityGroupKey.
            long newGroupKey = -1;
            d.RemoveParameters();
            d.AddParameter("@SecurityGroupKey", System.Data.SqlDbType.Int, 16, parms["SecurityGroupKey"]);
            d.ExecNonQuery("sptCopySecurityGroup");
            newGroupKey = d.ReturnValue;
            data["newSecurityGroupKey"] = newGroupKey;

            return setResponse();
        }

        /// <summary>
        /// A Selected value of 1 inserts the RightKey and SecurityGroupKey pair into
        /// tRightAssigned, and 0 deletes that pair; any other value changes nothing and returns a
        /// plain response. For example, RightKey 12, Selected 1 and SecurityGroupKey 3 runs an
        /// insert of the values 12,3.
        /// </summary>
        public ASObject updateRights(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();
            long rightKey =u.OverrideBlank(parms["RightKey"], 0, "");
            long selected = u.OverrideBlank(parms["Selected"], 0, "");
            long securityGroup = u.OverrideBlank(parms["SecurityGroupKey"], 0, "");
            string strsql = "";
            if (selected == 1)
            {
                strsql = "Insert Into tRightAssigned (RightKey, SecurityGroupKey) values(" + rightKey.ToString() + "," + securityGroup.ToString() + ")";
                // A failing statement is caught and turned into an error naming the right and the
                // group, so the call still returns a normal response.
                try
                {
                    
                    d.ExecNonQuery(CommandType.Text, (strsql), true);
                }
                catch (Exception)
                {
                    appendError("There was an Error adding the right " + rightKey.ToString() + "For Security Group" + securityGroup.ToString(), "row", "", "");
                }
            }
            if (selected == 0)
            {
                
                strsql = "Delete from tRightAssigned where RightKey = " + rightKey.ToString() + " And SecurityGroupKey = " + securityGroup.ToString();
                try
                {
                    d.ExecNonQuery(CommandType.Text, (strsql), true);
                }
                catch (Exception)
                {
                    appendError("There was an Error deleteing the right " + rightKey.ToString() + "For Security Group" + securityGroup.ToString(), "row", "", "");
                }
            }
            return setResponse();
        }
        /// <summary>
        /// Renames the group described by the group object in parms. A ReturnValue of -1 reports a
        /// duplicate group name; both paths return the same setResponse.
        /// </summary>
        public ASObject updateSecurity(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();
            ASObject group = (ASObject)parms["group"];
            long securityGroupKey = u.OverrideBlank(group["SecurityGroupKey"], 0, "");
            d.RemoveParameters();
            d.AddParameter("@SecurityGroupKey", u.OverrideBlank(group["SecurityGroupKey"], 0, ""));
            d.AddParameter("@GroupName", u.DBValue(group["GroupName"]));
            d.ExecNonQuery("sptSecurityGroupUpdate");
            if (d.ReturnValue == -1)
            {
                appendError("There is already a Security Group with the same Group Name", "row", "", "");
                return setResponse();
            }

            return setResponse();
        }
        /// <summary>
        /// Returns the rights assigned to the given group under assignedList. Unlike the other
        /// calls here, it checks no right after initRequest.
        /// </summary>
        public ASObject getSecurityGroupRights(ASObject request)
        {
            if (!initRequest(request))
                return response;
            d.RemoveParameters();
            d.AddParameter("@SecurityGroupKey", System.Data.SqlDbType.Int, 16, parms["SecurityGroupKey"]);
            data["assignedList"] = d.ExecuteDataTable("sptRightAssignedGetGroupList");
            return setResponse();
        }
    }
}
