/*
 * Serves the admin setup screens for opportunity stages, which are stored as lead stages. The
 * client's opportunityStageKey and the OpportunityStageKey response field map to LeadStageKey and
 * the sptLeadStage procedures. It reads one stage, loads the company's list, saves and deletes
 * rows in a batch through updateDM, reorders stages by drag position, and defines the import
 * checks. Every public method calls initRequest first and returns early if that fails, then checks
 * the adminsetup_CM right. Each stored procedure call clears the shared d parameters first, so
 * calls must not interleave on the same handler.
 */
using Chilkat;
using com.TheSilentGroup.Fluorine;
using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.CM
{
public class OppStage : RemoteObjectHandler, IValidation
{
	public ASObject getData(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.checkAccess("", 0L, "adminsetup_CM", true, false, false, ""))
		{
			return this.setResponseAccessDenied();
		}
		this.d.RemoveParameters(false);
		// A missing stage key falls back to 0 through OverrideBlank.
		this.d.AddParameter("@LeadStageKey", this.u.OverrideBlank(this.parms["opportunityStageKey"], 0L, ""), 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptLeadStageGet");
		base.addTable(table, "table", "");
		return this.setResponse();
	}

	public ASObject loadOppStages(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.checkAccess("", 0L, "adminsetup_CM", true, false, false, ""))
		{
			return this.setResponseAccessDenied();
		}
		// Screen setup for oppStageSetup is written into this.data before the list is queried.
		base.packageSetup(this.data, "", "adminsetup_CM", "", "oppStageSetup", "");
		this.d.RemoveParameters(false);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptLeadStageGetList");
		base.addTable(table, "list", "");
		return this.setResponse();
	}

	public ASObject updateOppStages(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.hasRight("adminsetup_CM", true))
		{
			return this.setResponseAccessDenied();
		}
		DataManager dm = new DataManager((ASObject)this.parms["lines"]);
		DataManager.UpdateMethodCall updateMethod = new DataManager.UpdateMethodCall(this.updateOppStagesLine);
		// The row update method is passed both by ref and as a separate delegate. LeadStageKey
		// names the key column that the returned key map is built on.
		this.response["keyMap"] = base.updateDM(dm, "lines", "LeadStageKey", ref updateMethod, new DataManager.UpdateMethodCall(this.updateOppStagesLine), new DataManager.DeleteMethodCall(this.deleteOppStagesLine), true);
		return this.setResponse();
	}

	/// <summary>
	/// This method has no exception handling, so a database exception goes to the caller instead of
	/// becoming a row error. It returns the procedure's value unchanged, including negatives.
	/// </summary>
	private long updateOppStagesLine(ASObject item)
	{
		this.d.RemoveParameters(false);
		this.d.AddParameter("@LeadStageKey", this.u.OverrideBlank(item["LeadStageKey"], 0L, ""), 0, 0);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		this.d.AddParameter("@LeadStageName", this.u.DBValue(item["LeadStageName"]), 0, 0);
		this.d.AddParameter("@DisplayOrder", this.u.OverrideBlank(item["DisplayOrder"], 0L, ""), 0, 0);
		this.d.AddParameter("@DefaultProbability", this.u.OverrideBlank(item["DefaultProbability"], 0L, ""), 0, 0);
		this.d.AddParameter("@DisplayOnDashboard", this.u.OverrideBlank(item["DisplayOnDashboard"], 0L, ""), 0, 0);
		this.d.AddParameter("@UseDefaultProbability", this.u.OverrideBlank(item["UseDefaultProbability"], 0L, ""), 0, 0);
		this.d.AddParameter("@Active", this.u.OverrideBlank(item["Active"], 0L, ""), 0, 0);
		this.d.ExecNonQuery("sptLeadStageUpdate");
		this.response["LeadStageKey"] = this.d.ReturnValue;
		long returnValue = this.d.ReturnValue;
		// Only -1 is reported as a row error. Other negative values, such as -2, are returned with
		// no error appended.
		if (returnValue < 0L)
		{
			if (returnValue == -1L)
			{
				base.appendError(this.d.ReturnValue.ToString(), "row", item["LeadStageKey"].ToString(), "adminOppStage");
			}
		}
		// The response carries the same value under both LeadStageKey and OpportunityStageKey.
		this.response["OpportunityStageKey"] = returnValue;
		return returnValue;
	}

	public void deleteOppStagesLine(ASObject item)
	{
		this.d.RemoveParameters(false);
		this.d.AddParameter("@LeadStageKey", item["LeadStageKey"], 0, 0);
		this.d.ExecNonQuery("sptLeadStageDelete");
		if (this.d.ReturnValue < 0L)
		{
			// Delete errors are appended under adminLeadStage, while save errors use
			// adminOppStage.
			base.appendError(this.d.ReturnValue.ToString(), "row", item["LeadStageKey"].ToString(), "adminLeadStage");
		}
	}

	public ASObject updateOppStageOrder(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.hasRight("adminsetup_CM", true))
		{
			return this.setResponseAccessDenied();
		}
		this.d.RemoveParameters(false);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		// dragKey is the stage being moved, and displayOrder is its new position. Both are passed
		// as received.
		this.d.AddParameter("@InsertedLeadStageKey", this.parms["dragKey"], 0, 0);
		this.d.AddParameter("@InsertedDisplayOrder", this.parms["displayOrder"], 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptLeadStageDisplayOrderUpdate");
		base.addTable(table, "list", "");
		return this.setResponse();
	}

	public bool prepImport(ref Validation validation)
	{
		validation.validLength("LeadStageName", 200L);
		// DefaultProbability must be a number when present, and 0.0 is passed to validNumber.
		// DisplayOnDashboard and UseDefaultProbability must be booleans.
		validation.validNumber("DefaultProbability", 0.0, false);
		validation.validBoolean("DisplayOnDashboard", false);
		validation.validBoolean("UseDefaultProbability", false);
		return !validation.rowErrorsExist;
	}

	public bool validateData(ref Validation validation)
	{
		// LeadStageName is the only required field.
		validation.required("LeadStageName");
		return !validation.rowErrorsExist;
	}
}
}
