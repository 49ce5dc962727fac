/*
 * Serves the admin setup screens for opportunity statuses, which are stored as lead statuses
 * through the sptLeadStatus procedures. It reads one status, loads the list through spInitLoad,
 * saves and deletes batches through updateDM, reorders statuses, and defines the import checks.
 * Every public method calls initRequest first and returns early if that fails, then checks the
 * adminsetup_CM right. Each database call clears the shared d parameters before adding its own.
 * During import, prepImport fills in a default key and display order for blank cells, so that rows
 * without them can continue to the update step.
 */
using Chilkat;
using com.TheSilentGroup.Fluorine;
using System;
using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.CM
{
public class OppStatus : RemoteObjectHandler, IValidation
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
		// The client's opportunityStatusKey feeds @LeadStatusKey, with 0 as the blank fallback.
		this.d.AddParameter("@LeadStatusKey", this.u.OverrideBlank(this.parms["opportunityStatusKey"], 0L, ""), 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptLeadStatusGet");
		base.addTable(table, "table", "");
		return this.setResponse();
	}

	public ASObject loadOppStatus(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.checkAccess("", 0L, "adminsetup_CM", true, false, false, ""))
		{
			return this.setResponseAccessDenied();
		}
		base.packageSetup(this.data, "", "adminsetup_CM", "", "oppStatusSetup", "");
		this.d.RemoveParameters(false);
		// The @List name selects the tLeadStatus list, and @CheckTime is sent as a database null.
		this.d.AddParameter("@List", "tLeadStatus", 0, 0);
		this.d.AddParameter("@CheckTime", DBNull.Value, 0, 0);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		this.d.AddParameter("@UserKey", this.userKey, 0, 0);
		DataTable table = this.d.ExecuteDataTable("spInitLoad");
		base.addTable(table, "list", "");
		return this.setResponse();
	}

	public ASObject updateOppStatus(ASObject request)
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
		DataManager.UpdateMethodCall updateMethod = new DataManager.UpdateMethodCall(this.updateOppStatusLine);
		this.response["keyMap"] = base.updateDM(dm, "lines", "LeadStatusKey", ref updateMethod, new DataManager.UpdateMethodCall(this.updateOppStatusLine), new DataManager.DeleteMethodCall(this.deleteOppStatusLine), true);
		return this.setResponse();
	}

	/// <summary>
	/// The key goes through DBValue with a 0 fallback instead of OverrideBlank, and DisplayOrder
	/// goes through DBValue with no fallback. Two separate active flags, Active and
	/// LeadStatusActive, are sent.
	/// </summary>
	private long updateOppStatusLine(ASObject item)
	{
		this.d.RemoveParameters(false);
		this.d.AddParameter("@LeadStatusKey", this.u.DBValue(item["LeadStatusKey"], 0L), 0, 0);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		this.d.AddParameter("@LeadStatusName", this.u.DBValue(item["LeadStatusName"]), 0, 0);
		this.d.AddParameter("@DisplayOrder", this.u.DBValue(item["DisplayOrder"]), 0, 0);
		this.d.AddParameter("@Active", this.u.OverrideBlank(item["Active"], 0L, ""), 0, 0);
		this.d.AddParameter("@LeadStatusActive", this.u.OverrideBlank(item["LeadStatusActive"], 0L, ""), 0, 0);
		this.d.ExecNonQuery("sptLeadStatusUpdate");
		this.response["LeadStatusKey"] = this.d.ReturnValue;
		long returnValue = this.d.ReturnValue;
		// Only a return of -1 is appended as a row error. Any other negative value is returned
		// silently, and it is still written to the response under both key names.
		if (returnValue < 0L)
		{
			if (returnValue == -1L)
			{
				base.appendError(this.d.ReturnValue.ToString(), "row", item["LeadStatusKey"].ToString(), "adminOppStatus");
			}
		}
		this.response["OpportunityStatusKey"] = returnValue;
		return returnValue;
	}

	public void deleteOppStatusLine(ASObject item)
	{
		this.d.RemoveParameters(false);
		this.d.AddParameter("@LeadStatusKey", item["LeadStatusKey"], 0, 0);
		this.d.ExecNonQuery("sptLeadStatusDelete");
		if (this.d.ReturnValue < 0L)
		{
			// The appended code is one less than the return value, so a return of -1 is reported
			// as "-2".
			base.appendError((this.d.ReturnValue - 1L).ToString(), "row", item["LeadStatusKey"].ToString(), "adminLeadStatus");
		}
	}

	public ASObject updateOppStatusDisplayOrder(ASObject request)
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
		// The dragged status key and its new display order are passed as received.
		this.d.AddParameter("@InsertedLeadStatusKey", this.parms["dragKey"], 0, 0);
		this.d.AddParameter("@InsertedDisplayOrder", this.parms["displayOrder"], 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptLeadStatusDisplayOrderUpdate");
		base.addTable(table, "list", "");
		return this.setResponse();
	}

	public bool prepImport(ref Validation validation)
	{
		validation.validLength("LeadStatusName", 200L);
		// The non-short-circuit | evaluates both getFieldValue calls. A null or empty key is set
		// to -1 for the import row.
		if (validation.getFieldValue("LeadStatusKey") == null | string.IsNullOrEmpty(validation.getFieldValue("LeadStatusKey")))
		{
			validation.setFieldValue("LeadStatusKey", -1);
		}
		// A null or empty DisplayOrder becomes 0.
		if (validation.getFieldValue("DisplayOrder") == null | string.IsNullOrEmpty(validation.getFieldValue("DisplayOrder")))
		{
			validation.setFieldValue("DisplayOrder", 0);
		}
		return !validation.rowErrorsExist;
	}

	public bool validateData(ref Validation validation)
	{
		// LeadStatusName is the only required field.
		validation.required("LeadStatusName");
		return !validation.rowErrorsExist;
	}
}
}
