/*
 * Returns a project health rollup for the caller's company, optionally narrowed by project and
 * user keys read from the request parameters. The first table of the stored procedure's result
 * becomes the "projects" list with a row count. Fixed metadata naming three metrics and their
 * threshold numbers is then attached. Any exception inside the query block is turned into a
 * failure response carrying the message and exception type name.
 */
using System;
using System.Collections;
using System.Data;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.BusinessIntelligence
{
	public class ProjectHealth : RemoteObjectHandler
	{
		public ASObject getProjectHealth(ASObject request)
		{
			if (!initRequest(request, true, false)) { return response; }

			// Nullable so we can distinguish "caller didn't send" from "caller
			// sent 0" — no userKey means no @UserKey parameter.
			int? projectKey = null;
			int? userKey = null;
			// A key that is sent but blank, such as "", is treated the same as an absent key and
			// leaves the value null.
			if (((Hashtable)parms).ContainsKey("projectKey") &&
				u.OverrideBlank(((Hashtable)parms)["projectKey"], "").Length > 0)
			{
				projectKey = Convert.ToInt32(((Hashtable)parms)["projectKey"]);
			}
			if (((Hashtable)parms).ContainsKey("userKey") &&
				u.OverrideBlank(((Hashtable)parms)["userKey"], "").Length > 0)
			{
				userKey = Convert.ToInt32(((Hashtable)parms)["userKey"]);
			}

			try
			{
				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey", companyKey);
				// Filters go to the procedure only when they have a value, so an absent key sends
				// no parameter rather than sending 0.
				if (projectKey.HasValue) d.AddParameter("@ProjectKey", (long)projectKey.Value);
				if (userKey.HasValue)    d.AddParameter("@UserKey", (long)userKey.Value);

				DataSet dsResult = d.ExecuteDataset("spBIProjectHealth_GetRollup");

				// Defensive: if no DataSet or no tables came back, fall back to
				// an empty projects list instead of failing on dsResult.Tables[0].
				if (dsResult == null || dsResult.Tables.Count == 0)
				{
					((Hashtable)data)["projects"] = new ArrayList();
					((Hashtable)data)["projectCount"] = 0;
				}
				else
				{
					// Only the first result table is read; any further tables are ignored.
					DataTable dtProjects = dsResult.Tables[0];
					addTable(dtProjects, "projects", "");
					((Hashtable)data)["projectCount"] = dtProjects.Rows.Count;
				}

				// The metadata is built from constants and is identical on every call, whatever
				// rows came back.
				ASObject metadata = new ASObject();
				metadata.Add("rollupLogic", "worst-of-three");

				ArrayList metrics = new ArrayList();
				metrics.Add("margin");
				metrics.Add("schedule");
				metrics.Add("budget");
				metadata.Add("metrics", metrics);

				ASObject thresholds = new ASObject();

				ASObject margin = new ASObject();
				margin.Add("redBelow", 10);
				margin.Add("amberBelow", 20);
				thresholds.Add("margin", margin);

				ASObject schedule = new ASObject();
				// For schedule and budget the amber number is lower than the red one, so, for
				// example, a budget value of 115 is above amberAbove 110 but not above redAbove
				// 120.
				schedule.Add("redAbove", 10);
				schedule.Add("amberAbove", 5);
				thresholds.Add("schedule", schedule);

				ASObject budget = new ASObject();
				budget.Add("redAbove", 120);
				budget.Add("amberAbove", 110);
				thresholds.Add("budget", budget);

				metadata.Add("thresholds", thresholds);
				((Hashtable)data)["metadata"] = metadata;

				return setResponse();
			}
			catch (Exception ex)
			{
				((Hashtable)response)["success"] = false;
				((Hashtable)response)["error"] = ex.Message;
				((Hashtable)response)["errorType"] = ex.GetType().Name;
				// The response is returned directly rather than through setResponse, with success
				// set to false.
				return response;
			}
		}
	}
}
