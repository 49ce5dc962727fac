/*
 * Admin handlers for project billing statuses. They read one status or the company's list, save
 * edited lines in a batch, reorder by drag, and check imported or entered rows. Each public
 * request handler returns the current response at once when initRequest fails. Otherwise it clears
 * the parameters, adds companyKey and request values, runs a named procedure and finishes with
 * setResponse. Batch saves hand each line to the private update method or the delete method
 * through DataManager delegates. Those methods add errors to the same response rather than
 * throwing.
 */
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using System.Data;

namespace MELVOTRO.Modules.Admin.Project
{
    public class ProjectBillingCodes : RemoteObjectHandler, IValidation
    {

        public ASObject getData(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            d.RemoveParameters(false);
            // The value comes from the request's ProjectBillingKey entry, and a blank entry
            // becomes 0. This is the same entry name that the line update writes back after a
            // save.
            d.AddParameter("@ProjectBillingStatusKey", (u.OverrideBlank(parms["ProjectBillingKey"], 0, "")), 0, 0);
            d.AddParameter("@ProjectBillingStatusID", u.OverrideBlank(parms["ProjectBillingStatusID"]), 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            DataTable dt = d.ExecuteDataTable("sptProjectBillingStatusGet");
            addTable(dt, "table");
            return setResponse();
        }

        public ASObject loadProjectBillingStatus(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            // A fixed -1 key is passed with the company key, so the call is not narrowed to one
            // status.
            d.AddParameter("@ProjectBillingStatusKey", -1, 0, 0);
            DataTable dt = d.ExecuteDataTable("sptProjectBillingStatusGetList");
            addTable(dt, "list");
            return setResponse();
        }

        public ASObject updateProjectBillingStatus(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            DataManager dm = new DataManager((ASObject)parms["lines"]);
            DataManager.UpdateMethodCall updateLine = new DataManager.UpdateMethodCall(updateProjectBillingStatusLine);
            // The line-update delegate is passed twice, once by ref and once as a new delegate,
            // together with the delete delegate. Whatever updateDM returns is stored as keyMap for
            // the client.
            response["keyMap"] = updateDM(dm, "lines", "ProjectBillingStatusKey", ref updateLine, new DataManager.UpdateMethodCall(updateProjectBillingStatusLine), new DataManager.DeleteMethodCall(deleteProjectBillingStatusLine));
            return setResponse();
        }

        private long updateProjectBillingStatusLine(ASObject item)
        {
            // A blank or missing key becomes 0 and is sent to the update procedure as is.
            long ProjectBillingStatusKey = u.OverrideBlank(item["ProjectBillingStatusKey"], 0, "");
            d.RemoveParameters(false);
            d.AddParameter("@ProjectBillingStatusKey", ProjectBillingStatusKey, 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@ProjectBillingStatusID", u.DBValue(item["ProjectBillingStatusID"]), 0, 0);
            d.AddParameter("@ProjectBillingStatus", u.DBValue(item["ProjectBillingStatus"]), 0, 0);
            d.AddParameter("@DisplayOrder", u.OverrideBlank(item["DisplayOrder"], 0, ""), 0, 0);
            d.AddParameter("@Active", u.OverrideBlank(item["Active"], 0, ""), 0, 0);
            d.AddParameter("@IsDefault", u.OverrideBlank(item["IsDefault"], 0, ""), 0, 0);
            d.ExecNonQuery("sptProjectBillingStatusUpdate");
            // A negative ReturnValue adds error "-1" for the row and keeps the key from the item.
            // Any other value replaces the key, so a line saved with key 0 that gets 42 back
            // returns 42.
            if (d.ReturnValue < 0) this.appendError("-1", "row", u.OverrideBlank(item["ProjectBillingStatusKey"], 0, "").ToString());
            else ProjectBillingStatusKey = d.ReturnValue;
            // The resulting key is written to both response and data and is also returned to the
            // DataManager caller.
            response["ProjectBillingKey"] = ProjectBillingStatusKey;
            data["ProjectBillingKey"] = ProjectBillingStatusKey;
            return ProjectBillingStatusKey;
        }

        public void deleteProjectBillingStatusLine(ASObject item)
        {
            d.RemoveParameters(false);
            d.AddParameter("@ProjectBillingStatusKey", (item["ProjectBillingStatusKey"]), 0, 0);
            d.ExecNonQuery("sptProjectBillingStatusDelete");
            // A failed delete is flagged with "-2", which tells it apart from the update failure
            // code "-1".
            if (d.ReturnValue < 0) this.appendError("-2", "row", u.OverrideBlank(item["ProjectBillingStatusKey"], 0, "").ToString());
        }

        public ASObject updateProjectBillingStatusOrder(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            // dragKey and displayOrder are passed unconverted. The returned table is stored as
            // "list", the same name loadProjectBillingStatus uses.
            d.AddParameter("@InsertedKey", parms["dragKey"], 0, 0);
            d.AddParameter("@InsertedDisplayOrder", parms["displayOrder"], 0, 0);
            DataTable dt = d.ExecuteDataTable("sptProjectBillingStatusUpdateDisplayOrder");
            addTable(dt, "list");
            return setResponse();
        }

        /// <summary>
        /// Checks the format of an imported row: ID up to 30 characters, description up to 200,
        /// DisplayOrder numeric and Active boolean. IsDefault is not checked.
        /// </summary>
        public bool prepImport(ref Validation validation)
        {
            validation.validLength("ProjectBillingStatusID", 30);
            validation.validLength("ProjectBillingStatus", 200);
            validation.validNumber("DisplayOrder", 0.0, false);
            validation.validBoolean("Active", true);
            // Every check runs before this single test. The result is false when the validation
            // object holds any row error, including errors recorded before this method was called.
            return validation.rowErrorsExist ? false : true;
        }

        /// <summary>
        /// Requires ID, description and DisplayOrder. Active and IsDefault may be left empty.
        /// </summary>
        public bool validateData(ref Validation validation)
        {
            validation.required("ProjectBillingStatusID");
            validation.required("ProjectBillingStatus");
            validation.required("DisplayOrder");
            return validation.rowErrorsExist ? false : true;
        }
    }
}
