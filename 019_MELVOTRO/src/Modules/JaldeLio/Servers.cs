/*
 * Admin-only remote calls that list servers and apply edited server rows through updateDM, keyed
 * on ServerKey, in the same pattern as the reason list. updateLine handles both inserts and
 * updates and returns the key that sptServerUpdate reports, while deleteLine calls
 * sptServerDelete. Error codes -800 and -801 are recorded under NJAdmin when a procedure returns a
 * negative value.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;


namespace MELVOTRO.Modules.JaldeLio
{
    public class Servers : TransactionEntryBase
    {
        public ASObject loadServers(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            d.RemoveParameters();
            d.AddParameter("@Admin", 1);
            // The cast to object makes the literal 0 bind as a value. Without it, C# could pick an
            // overload that takes an enum, since the constant 0 converts implicitly to any enum
            // type.
            d.AddParameter("@Active", (object)0);
            addTable(d.ExecuteDataTable("sptServerGetList"), "list");

            return setResponse();
        }

        public override ASObject updateData(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            DataManager dm = new DataManager((ASObject)parms["lines"]);
            DataManager.UpdateMethodCall ueocm = new DataManager.UpdateMethodCall(updateLine);
            response["keyMap"] = updateDM(dm, "lines", "ServerKey", ref ueocm, updateLine, deleteLine);

            return setResponse();
        }

        /// <summary>
        /// Keeps the incoming ServerKey and replaces it only when ReturnValue is zero or more. For
        /// example, a new row with key 0 and a return of 42 yields 42, while a return of -3 records
        /// -800 and yields 0.
        /// </summary>
        private long updateLine(ASObject item)
        {
            long key = u.OverrideBlank(item["ServerKey"], 0, "");
            d.RemoveParameters();
            d.AddParameter("@ServerKey", SqlDbType.Int, 16, u.OverrideBlank(item["ServerKey"], 0, ""));
            d.AddParameter("@ServerName", SqlDbType.VarChar, 200, u.DBValue(item["ServerName"]));
            d.AddParameter("@ServerID", SqlDbType.VarChar, 50, u.DBValue(item["ServerID"]));
            d.AddParameter("@Address", SqlDbType.VarChar, 500, u.DBValue(item["Address"]));
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(item["Active"]));
            d.AddParameter("@IncludeInBilling", SqlDbType.TinyInt, 16, u.DBValue(item["IncludeInBilling"]));
            d.AddParameter("@CheckWebsite", SqlDbType.TinyInt, 16, u.DBValue(item["CheckWebsite"]));
            d.AddParameter("@Port", SqlDbType.Int, 16, item["Port"]);
            d.AddParameter("@UseSSL", SqlDbType.TinyInt, 16, item["UseSSL"]);
            // The secondary address fields are not read from the row; they are sent as DBNull, 0
            // and 0 on every call.
            d.AddParameter("@SecondaryAddress", SqlDbType.VarChar, 500, System.DBNull.Value);
            d.AddParameter("@SecondaryPort", SqlDbType.Int, 16, 0);
            d.AddParameter("@SecondaryUseSSL", SqlDbType.TinyInt, 16, 0);
            d.AddParameter("@HostedServer", SqlDbType.TinyInt, 16, u.DBValue(item["HostedServer"]));
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
            d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "wjapp");
            d.ExecNonQuery("sptServerUpdate");
            if (d.ReturnValue < 0)
                appendError("-800", "row", u.OverrideBlank(item["ServerKey"], 0, "").ToString(), "NJAdmin");
            else
                key = d.ReturnValue;

            return key;
        }

        public override ASObject deleteData(ASObject request)
        {
            return setResponse();
        }

        public void deleteLine(ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@ServerKey", item["ServerKey"]);
            d.ExecNonQuery("sptServerDelete");
            if (d.ReturnValue < 0)
                appendError("-801", "row", u.OverrideBlank(item["ServerKey"], 0, "").ToString(), "NJAdmin");
        }
    }
}
