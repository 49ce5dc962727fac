/*
 * Serves the admin setup screens for lead sources. It reads one source, loads the company's list,
 * saves and deletes rows in a batch, and defines the import checks. Each public method calls
 * initRequest first and returns early if that fails, then checks the adminsetup_CM right. Every
 * stored procedure call clears the shared d parameters before adding its own. updateSources,
 * unlike the other setup handlers, passes the raw lines ASObject to updateDM and false as its last
 * argument. updateSourceLine writes the key into data and response only when the save succeeds.
 */
using Chilkat;
using com.TheSilentGroup.Fluorine;
using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.CM
{
public class Source : RemoteObjectHandler, IValidation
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
		// A missing sourceKey falls back to 0.
		this.d.AddParameter("@SourceKey", this.u.OverrideBlank(this.parms["sourceKey"], 0L, ""), 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptSourceGet");
		base.addTable(table, "table", "");
		return this.setResponse();
	}

	public ASObject loadSources(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.checkAccess("", 0L, "adminsetup_CM", true, false, false, ""))
		{
			return this.setResponseAccessDenied();
		}
		// Screen setup for adminSource is written into this.data before the list query.
		base.packageSetup(this.data, "", "adminsetup_CM", "", "adminSource", "");
		this.d.RemoveParameters(false);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptSourceGetList");
		base.addTable(table, "list", "");
		return this.setResponse();
	}

	public ASObject updateSources(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.hasRight("adminsetup_CM", true))
		{
			return this.setResponseAccessDenied();
		}
		DataManager.UpdateMethodCall updateMethod = new DataManager.UpdateMethodCall(this.updateSourceLine);
		// The lines object is passed straight to updateDM, without first being wrapped in a
		// DataManager.
		this.response["keyMap"] = base.updateDM((ASObject)this.parms["lines"], "lines", "SourceKey", ref updateMethod, new DataManager.UpdateMethodCall(this.updateSourceLine), new DataManager.DeleteMethodCall(this.deleteSourceLine), false);
		return this.setResponse();
	}

	/// <summary>
	/// There is no exception handling here, so a database exception goes to the caller.
	/// </summary>
	private long updateSourceLine(ASObject item)
	{
		this.d.RemoveParameters(false);
		this.d.AddParameter("@SourceKey", this.u.OverrideBlank(item["SourceKey"], 0L, ""), 0, 0);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		this.d.AddParameter("@SourceName", this.u.DBValue(item["SourceName"]), 0, 0);
		this.d.AddParameter("@Active", this.u.OverrideBlank(item["Active"], 0L, ""), 0, 0);
		this.d.ExecNonQuery("sptSourceUpdate");
		// A negative return value is reported as a row error and is not stored as the key.
		long returnValue = this.d.ReturnValue;
		if (returnValue < 0L)
		{
			// The row reference uses the key after OverrideBlank, so a blank key is reported as 0
			// instead of calling ToString on a null value.
			base.appendError(returnValue.ToString(), "row", this.u.OverrideBlank(item["SourceKey"], 0L, "").ToString(), "adminSource");
			return returnValue;
		}
		this.data["SourceKey"] = returnValue;
		this.response["SourceKey"] = returnValue;
		return returnValue;
	}

	private void deleteSourceLine(ASObject item)
	{
		this.d.RemoveParameters(false);
		this.d.AddParameter("@SourceKey", item["SourceKey"], 0, 0);
		this.d.ExecNonQuery("sptSourceDelete");
		if (this.d.ReturnValue < 0L)
		{
			// A negative delete result becomes a row error under adminSource.
			base.appendError(this.d.ReturnValue.ToString(), "row", item["SourceKey"].ToString(), "adminSource");
		}
	}

	public bool prepImport(ref Validation validation)
	{
		// Import checks: SourceName is at most 200 characters, and Active must be a boolean.
		validation.validLength("SourceName", 200L);
		validation.validBoolean("Active", false);
		return !validation.rowErrorsExist;
	}

	public bool validateData(ref Validation validation)
	{
		// SourceName is the only required field.
		validation.required("SourceName");
		return !validation.rowErrorsExist;
	}
}
}
