/*
 * Admin-only remote calls that list reasons and apply edited reason rows through updateDM, keyed
 * on ReasonKey. updateLine serves as both the insert and the update callback, and deleteLine
 * removes rows. Failures are reported with error codes -600 and -601 under NJAdmin.
 */
using System.Data;
using System.Data.SqlClient;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.JaldeLio
{
    public class Reasons : TransactionEntryBase
    {
        public ASObject loadReasons(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            d.RemoveParameters();
            addTable(d.ExecuteDataTable("sptReasonGetList"), "list");

            return setResponse();
        }

        public override ASObject updateData(ASObject request)
        {
            if (!initRequest(request))
                return response;
            if (!hasRight("sys_admin"))
                return setResponseAccessDenied();

            DataManager dm = new DataManager((ASObject)parms["lines"]);
            // The same updateLine delegate is passed for inserts and for updates, so
            // sptReasonUpdate handles both kinds of row.
            DataManager.UpdateMethodCall ueocm = new DataManager.UpdateMethodCall(updateLine);
            response["keyMap"] = updateDM(dm, "lines", "ReasonKey", ref ueocm, updateLine, deleteLine);
 
            return setResponse();
        }

        /// <summary>
        /// Starts with the row's incoming key and replaces it with ReturnValue when that value is
        /// zero or more. A negative ReturnValue keeps the original key and records -600. For
        /// example, a row whose ReasonKey yields 0 from OverrideBlank, with a procedure return of
        /// 17, makes the method return 17.
        /// </summary>
        private long updateLine(ASObject item)
        {
            long key = u.OverrideBlank(item["ReasonKey"], 0, "");
            d.RemoveParameters();
            d.AddParameter("@ReasonKey", SqlDbType.Int, 16, u.OverrideBlank(item["ReasonKey"], 0, ""));
            d.AddParameter("@ReasonDesc", SqlDbType.VarChar, 500, u.DBValue(item["ReasonDesc"]));
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item["Active"], 0, ""));
            d.ExecNonQuery("sptReasonUpdate");
            if (d.ReturnValue < 0)
                appendError("-600", "row", u.OverrideBlank(item["ReasonKey"], 0, "").ToString(), "NJAdmin");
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
            d.AddParameter("@ReasonKey", item["ReasonKey"]);
            d.ExecNonQuery("sptReasonDelete");
            if (d.ReturnValue < 0)
                appendError("-601", "row", u.OverrideBlank(item["ReasonKey"], 0, "").ToString(), "NJAdmin");
        }
    }
}
