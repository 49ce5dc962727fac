/*
 * Serves remote calls that list, search, load, create, update and delete user records through
 * stored procedures. Each method first runs initRequest and returns the prepared response
 * unchanged when it fails. It then checks the sys_admin right, except that getUser and updateData
 * also let a caller act on their own user key. Inputs come from the inherited parms and are queued
 * on the shared helper d after RemoveParameters clears it; results go into data or are added as
 * tables before setResponse builds the reply. updateData and deleteUser catch exceptions and
 * report them as error codes.
 */
using System;
using System.Data;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.JaldeLio
{
    public class User : GALTEVIO.Framework.RemoteObjectHandler
    {
        public ASObject loadUserList(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            var searchOptions = (ASObject)parms["searchOptions"];
            // When the request names no section, the section comes from the session's
            // UserDashSection, which packageSetup loads into data["init"], and it falls back to 1.
            if(u.OverrideBlank(searchOptions["Section"]).Length == 0)
            {
                packageSetup(data, "UserDashSection,UserDashSectionText", "sys_admin");
                var init = (ASObject)data["init"];
                searchOptions["Section"] = u.OverrideBlank(((ASObject)init["session"])["UserDashSection"], 1);
            }

            d.RemoveParameters();
            var searchType = u.OverrideBlank(searchOptions["Section"].ToString(), 1);
            // Only sections below 2 filter the list by @SearchType; any higher value sends no
            // filter. For example, Section 2 runs sptUserGetList with no @SearchType parameter.
            if(searchType < 2)
                d.AddParameter("@SearchType", searchType);
            addTable(d.ExecuteDataTable("sptUserGetList"), "users");

            return setResponse();
        }

        public ASObject dashSearch(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            d.RemoveParameters();
            d.AddParameter("@SearchText", u.DBValue(parms["searchText"]));
            // This follows the same rule as loadUserList, with blank counted as 1, but it passes
            // the raw Section value rather than the defaulted one.
            if (u.OverrideBlank(parms["Section"], 1) < 2)
                d.AddParameter("@SearchType", u.DBValue(parms["Section"]));

            data["results"] = d.ExecuteDataTable("sptUserSearch");

            return setResponse();

        }

        public ASObject getUser(ASObject request)
        {
            if (!initRequest(request))
                return response;

            // A missing adminUserKey becomes 0. Callers without sys_admin may load only the row
            // whose key equals their own userKey; otherwise "-900" is appended and access is
            // denied.
            var user = u.OverrideBlank(parms["adminUserKey"], 0);
            if (!hasRight("sys_admin") && userKey != user)
            {
                appendError("-900");
                return setResponseAccessDenied();
            }

            d.RemoveParameters();
            d.AddParameter("@UserKey", user);

            data["user"] = d.ExecuteDataTable("sptUserGet");

            return setResponse();
        }

        public ASObject updateData(ASObject request)
        {
            if (!initRequest(request))
                return response;

            var isAdmin = hasRight("sys_admin");
            if (!isAdmin && userKey != u.OverrideBlank(parms["UserKey"], 0))
            {
                appendError("-900");
                return setResponseAccessDenied();
            }

            try
            {
                var newPassword = u.OverrideBlank(parms["Password"]);

                d.RemoveParameters();
                d.AddParameter("@UserKey", u.OverrideBlank(parms["UserKey"], 0));
                // The current row is read first so that the stored password can be kept and, for
                // callers who are not admins, the Active, SecurityGroupKey and Locked values can
                // be carried over.
                var userData = d.ExecuteDataRow("sptUserGet");
                var oldPassword = userData == null ? "" : u.OverrideNull(userData["Password"]);
                // The stored password is kept when the request sends none or sends the stored
                // value back. Otherwise the new text is encrypted: Password "" keeps the stored
                // value, while Password "abc" is encrypted before it is saved.
                newPassword = (newPassword.Length == 0 || newPassword == oldPassword ? oldPassword : u.Encrypt(newPassword, true, false, false));

                d.RemoveParameters();
                d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(parms["UserKey"])));
                d.AddParameter("@FirstName", u.DBValue(u.OverrideBlank(parms["FirstName"])));
                d.AddParameter("@LastName", u.DBValue(u.OverrideBlank(parms["LastName"])));
                d.AddParameter("@UserID", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms["UserID"])));
                d.AddParameter("@Password", SqlDbType.VarChar, 500, u.DBValue(newPassword));
                // Only admins can change Active, SecurityGroupKey and Locked; for anyone else the
                // values read from the stored row are written back.
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, isAdmin ? u.OverrideBlank(parms["Active"], 0) : u.OverrideBlank(userData["Active"], 0));
                d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, isAdmin ? u.OverrideBlank(parms["SecurityGroupKey"], 0) : u.OverrideBlank(userData["SecurityGroupKey"], 0));
                d.AddParameter("@Email", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms["Email"])));
                // The Text parameter is sized to the string length of the signature.
                d.AddParameter("@Signature", SqlDbType.Text, Convert.ToString(u.OverrideNull(parms["Signature"])).Length, u.DBValue(u.OverrideBlank(parms["Signature"])));
                d.AddParameter("@VMToAddress", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms["VMToAddress"])));
                d.AddParameter("@OverrideFromAddress", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms["OverrideFromAddress"])));
                d.AddParameter("@SkypeID", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms["SkypeID"])));
                d.AddParameter("@Locked", SqlDbType.TinyInt, 16, isAdmin ? u.OverrideBlank(parms["Locked"], 0) : u.OverrideBlank(userData["Locked"], 0));
                d.AddParameter("@UserGroupKey", SqlDbType.Int, 16, u.DBValue(parms["UserGroupKey"], 0));

                d.ExecNonQuery("sptUserUpdate");

                // A return value of zero or less from sptUserUpdate is reported as "-901", and any
                // exception during the read or the update becomes "-902".
                if (d.ReturnValue <= 0)
                    appendError("-901");

            }
            catch (Exception)
            {
                appendError("-902");
            }

            return setResponse();

        }

        public ASObject newUser(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("sys_admin"))
            {
                appendError("-900");
                return setResponseAccessDenied();
            }

            var newUser = new ASObject();
            // This returns only a template of default values for a new user; nothing is written to
            // the database.
            newUser["Active"] = "1";
            newUser["Locked"] = "0";

            data["newUser"] = newUser;

            return setResponse();
        }

        public ASObject saveNewUser(ASObject request)
        {
            var output = (long)0;

            if (!initRequest(request))
                return response;

            if (!hasRight("sys_admin"))
            {
                appendError("-900");
                return setResponseAccessDenied();
            }

            d.RemoveParameters();
            d.AddParameter("@FirstName", u.DBValue(u.OverrideBlank(parms["FirstName"])));
            d.AddParameter("@LastName", u.DBValue(u.OverrideBlank(parms["LastName"])));
            d.AddParameter("@UserID", SqlDbType.VarChar, 50, u.DBValue(u.OverrideBlank(parms["UserID"])));
            // The password is encrypted with the same settings that updateData uses.
            d.AddParameter("@Password", SqlDbType.VarChar, 500, u.DBValue(u.Encrypt(u.OverrideBlank(parms["Password"]), true, false, false)));
            // Blank Active, SecurityGroupKey and Locked values default to 1 here, while the
            // newUser template sets Locked to "0".
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(parms["Active"], 1));
            d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, u.OverrideBlank(parms["SecurityGroupKey"], 1));
            d.AddParameter("@Email", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms["Email"])));
            d.AddParameter("@Signature", SqlDbType.Text, Convert.ToString(u.OverrideNull(parms["Signature"])).Length, u.DBValue(u.OverrideBlank(parms["Signature"])));
            d.AddParameter("@VMToAddress", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms["VMToAddress"])));
            d.AddParameter("@OverrideFromAddress", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms["OverrideFromAddress"])));
            d.AddParameter("@SkypeID", SqlDbType.VarChar, 300, u.DBValue(u.OverrideBlank(parms["SkypeID"])));
            d.AddParameter("@Locked", SqlDbType.TinyInt, 16, u.OverrideBlank(parms["Locked"], 1));
            // @oIdentity is declared as an output parameter and is read back after the insert when
            // the return value is not negative.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);

            data["user"] = d.ExecuteDataTable("sptUserInsert");
            // A negative return value from sptUserInsert is reported as "-903".
            if (d.ReturnValue < 0)
                appendError("-903");
            else
                output = u.OverrideNull(d.GetParameterValue("@oIdentity"), 0);

            return setResponse();
        }

        public ASObject deleteUser(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("sys_admin"))
            {
                appendError("-900");
                return setResponseAccessDenied();
            }

            // This local hides the inherited userKey inside the method, so the key deleted is the
            // one sent in parms, defaulting to 0.
            var userKey = u.OverrideBlank(parms["userKey"], 0);

            try
            {
                d.RemoveParameters();
                d.AddParameter("@UserKey", userKey);
                d.ExecNonQuery("sptUserDelete");

                // A negative return value appends "-904", and an exception appends "-905".
                if (d.ReturnValue < 0)
                    appendError("-904");

            }
            catch (Exception)
            {
                appendError("-905");
            }

            return setResponse();
        }

    }
}
