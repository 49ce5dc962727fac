/*
 * Admin handlers for the company's task priorities. They list them, save edited lines in a batch
 * and apply drag reordering. Each public handler returns the current response straight away when
 * initRequest fails. The batch save goes through updateDM, which receives delegates to the private
 * line update and the public line delete. Both line methods tag their errors with
 * "adminTaskPriorities", unlike the plain error calls used for billing statuses.
 */
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using System.Data;

namespace MELVOTRO.Modules.Admin.Project
{
    public class TaskPriorities : RemoteObjectHandler
    {

        public ASObject loadPriorities(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            DataTable dt = d.ExecuteDataTable("sptTaskPriorityGetList");
            addTable(dt, "list");
            return setResponse();
        }

        public ASObject update(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            DataManager dm = new DataManager((ASObject)parms["lines"]);
            // The same update delegate is passed both by ref and as a new instance, followed by
            // the delete delegate. The keyMap that comes back is placed on the response.
            DataManager.UpdateMethodCall updateLine = new DataManager.UpdateMethodCall(updatePriorityLine);
            response["keyMap"] = updateDM(dm, "lines", "TaskPriorityKey", ref updateLine, new DataManager.UpdateMethodCall(updatePriorityLine), new DataManager.DeleteMethodCall(deletePriorityLine));
            return setResponse();
        }

        private long updatePriorityLine(ASObject item)
        {
            // A blank key becomes 0 before it is sent as @TaskPriorityKey.
            long TaskPriorityKey = u.OverrideBlank(item["TaskPriorityKey"], 0, "");
            d.RemoveParameters(false);
            d.AddParameter("@TaskPriorityKey", TaskPriorityKey, 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            d.AddParameter("@PriorityName", u.DBValue(item["PriorityName"]), 0, 0);
            d.AddParameter("@Active", u.OverrideBlank(item["Active"], 0, ""), 0, 0);
            d.AddParameter("@DisplayOrder", u.OverrideBlank(item["DisplayOrder"], 0, ""), 0, 0);
            d.AddParameter("@IsDefault", u.OverrideBlank(item["IsDefault"], 0, ""), 0, 0);
            d.ExecNonQuery("sptTaskPriorityUpdate");
            // A negative ReturnValue records error "-1" for the item's own key. Otherwise the key
            // becomes the returned value, so 0 sent in with 15 returned gives 15.
            if (d.ReturnValue < 0) this.appendError("-1", "row", u.OverrideBlank(item["TaskPriorityKey"], 0, "").ToString(), "adminTaskPriorities");
            else TaskPriorityKey = d.ReturnValue;
            // The final key goes into response and data under TaskPriorityKey and is returned to
            // the DataManager caller.
            response["TaskPriorityKey"] = TaskPriorityKey;
            data["TaskPriorityKey"] = TaskPriorityKey;
            return TaskPriorityKey;
        }

        public void deletePriorityLine(ASObject item)
        {
            d.RemoveParameters(false);
            d.AddParameter("@TaskPriorityKey", (item["TaskPriorityKey"]), 0, 0);
            d.ExecNonQuery("sptTaskPriorityDelete");
            // Delete failures use "-2" so the client can tell them from update failures.
            if (d.ReturnValue < 0) this.appendError("-2", "row", u.OverrideBlank(item["TaskPriorityKey"], 0, "").ToString(), "adminTaskPriorities");
        }

        public ASObject updateDisplayOrder(ASObject request)
        {
            if (!initRequest(request, true, false)) return response;
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            // The dragged key and its new display order come straight from the request. The
            // refreshed table goes back as "list", the same name loadPriorities uses.
            d.AddParameter("@InsertedKey", parms["dragKey"], 0, 0);
            d.AddParameter("@InsertedDisplayOrder", parms["displayOrder"], 0, 0);
            DataTable dt = d.ExecuteDataTable("sptTaskPriorityUpdateDisplayOrder");
            addTable(dt, "list");
            return setResponse();
        }
    }
}
