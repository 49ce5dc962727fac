/*
 * Gathers the dashboard's summary tables in one call: after initRequest succeeds it runs package
 * setup on the first load, then stores five result tables on the shared data object.
 */
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.JaldeLio
{
    public class Dash : RemoteObjectHandler
    {
        public ASObject loadDashboard(ASObject request)
        {
            if (!initRequest(request))
                return response;

            // packageSetup runs only when loaded("loaded") reports false, so repeat calls skip it.
            if (!loaded("loaded"))
                packageSetup(data);

            d.RemoveParameters();
            data["issuesByStageList"] = d.ExecuteDataTable("spDashboardGetByStage");
            data["issuesByAssignmentList"] = d.ExecuteDataTable("spDashboardGetByAssignment");
            data["issuesByPriorityList"] = d.ExecuteDataTable("spDashboardGetByPriority");
            data["issuesByWeekList"] = d.ExecuteDataTable("spDashboardGetIssueCounts");
            data["serverStatusList"] = d.ExecuteDataTable("sptServerGetCheckList");

            return setResponse();
        }
    }
}
