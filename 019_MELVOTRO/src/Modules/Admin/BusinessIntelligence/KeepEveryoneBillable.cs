/*
 * Reads an optional weekCount from the raw request, which defaults to 4, and passes it with the
 * caller's company key to a stored procedure whose result table goes back as "utilization".
 */
using System.Collections;
using System.Data;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.BusinessIntelligence
{
	public class KeepEveryoneBillable : RemoteObjectHandler
	{
		/// <summary>
		/// Weekly consultant utilization over the trailing weekCount weeks.
		/// </summary>
		public ASObject getUtilization(ASObject request)
		{
			if (!initRequest(request, true, false)) { return response; }

			int weekCount = 4;
			object oWC = ((Hashtable)request)["weekCount"];
			int parsedWC;
			// Missing or non-integer input such as "abc" keeps 4, while any parsed integer,
			// including zero or negative, replaces it.
			if (oWC != null && int.TryParse(oWC.ToString(), out parsedWC)) weekCount = parsedWC;

			d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@WeekCount", (long)weekCount);

			DataTable dt = d.ExecuteDataTable("spBIKeepEveryoneBillable_GetUtilization");
			addTable(dt, "utilization", "");

			return setResponse();
		}
	}
}
