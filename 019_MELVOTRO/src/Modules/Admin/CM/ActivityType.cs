/*
 * Serves the admin setup screens for activity types: it reads one record, loads the list, saves
 * batches of edited and deleted rows, and supplies the import validation rules. Each public
 * request method first calls initRequest and returns the unchanged response if that fails. It then
 * checks the adminsetup_CM right before it touches the database. Every database call goes through
 * the shared d object, and RemoveParameters is called first so parameters from an earlier call are
 * not sent to the next stored procedure. updateActivityTypes gives updateDM the row list, the row
 * update and delete methods as delegates, and the key column name, and puts the key map it returns
 * into the response.
 */
using Chilkat;
using com.TheSilentGroup.Fluorine;
using System;
using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.CM
{
public class ActivityType : RemoteObjectHandler, IValidation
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
		// OverrideBlank is given 0 as the fallback value, so the stored procedure is sent that
		// value when the client supplies no activityTypeKey.
		this.d.AddParameter("@ActivityTypeKey", this.u.OverrideBlank(this.parms["activityTypeKey"], 0L, ""), 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptActivityTypeGet");
		base.addTable(table, "table", "");
		return this.setResponse();
	}

	public ASObject loadActivityTypes(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.checkAccess("", 0L, "adminsetup_CM", true, false, false, ""))
		{
			return this.setResponseAccessDenied();
		}
		// Screen setup for activityTypeSetup is written into this.data before the list query runs.
		base.packageSetup(this.data, "", "adminsetup_CM", "", "activityTypeSetup", "");
		this.d.RemoveParameters(false);
		// The @List name selects the tActivityType list, and @CheckTime is sent as a database
		// null.
		this.d.AddParameter("@List", "tActivityType", 0, 0);
		this.d.AddParameter("@CheckTime", DBNull.Value, 0, 0);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		this.d.AddParameter("@UserKey", this.userKey, 0, 0);
		DataTable table = this.d.ExecuteDataTable("spInitLoad");
		base.addTable(table, "list", "");
		return this.setResponse();
	}

	public ASObject updateActivityTypes(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		// Saving checks only the named right through hasRight, not the record-level checkAccess
		// that the read methods use.
		if (!base.hasRight("adminsetup_CM", true))
		{
			return this.setResponseAccessDenied();
		}
		// The lines parameter must be an ASObject, because the cast throws an InvalidCastException
		// for any other type.
		DataManager dm = new DataManager((ASObject)this.parms["lines"]);
		DataManager.UpdateMethodCall updateMethod = new DataManager.UpdateMethodCall(this.updateActivityTypeLine);
		this.response["keyMap"] = base.updateDM(dm, "lines", "ActivityTypeKey", ref updateMethod, new DataManager.UpdateMethodCall(this.updateActivityTypeLine), new DataManager.DeleteMethodCall(this.deleteActivityTypeLine), true);
		return this.setResponse();
	}

	/// <summary>
	/// Returns the key reported by sptActivityTypeUpdate. It returns 0 when the procedure reports a
	/// negative value and -1 when an exception is caught.
	/// </summary>
	private long updateActivityTypeLine(ASObject item)
	{
		long result;
		try
		{
			this.d.RemoveParameters(false);
			this.d.AddParameter("@ActivityTypeKey", this.u.OverrideBlank(item["ActivityTypeKey"], 0L, ""), 0, 0);
			this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
			this.d.AddParameter("@TypeName", this.u.DBValue(item["TypeName"]), 0, 0);
			this.d.AddParameter("@Active", this.u.OverrideBlank(item["Active"], 0L, ""), 0, 0);
			this.d.AddParameter("@AutoRollDate", this.u.OverrideBlank(item["AutoRollDate"], 0L, ""), 0, 0);
			this.d.AddParameter("@TypeColor", this.u.DBValue(item["TypeColor"]), 0, 0);
			this.d.AddParameter("@Description", this.u.DBValue(item["Description"]), 0, 0);
			this.d.ExecNonQuery("sptActivityTypeUpdate");
			// A negative return value becomes a row error, with the value as its code and the
			// row's key as its reference. Convert.ToInt64(false) yields 0, so 0 is returned for
			// this row.
			if (this.d.ReturnValue < 0L)
			{
				base.appendError(this.d.ReturnValue.ToString(), "row", item["ActivityTypeKey"].ToString(), "adminActivityType");
				result = Convert.ToInt64(false);
			}
			else
			{
				long returnValue = this.d.ReturnValue;
				// Both data and response hold the key of the most recently saved row, so after a
				// batch they show the last successful row.
				this.data["ActivityTypeKey"] = returnValue;
				this.response["activityTypeKey"] = returnValue;
				result = returnValue;
			}
		}
		catch (Exception ex)
		{
			// The exception message is appended with an empty row reference, so the error is not
			// tied to a specific row.
			base.appendError(ex.Message, "row", "", "");
			result = -1L;
		}
		return result;
	}

	/// <summary>
	/// The key is passed as received, without a blank fallback, and a negative result is reported
	/// as a row error. Nothing is returned to the caller.
	/// </summary>
	public void deleteActivityTypeLine(ASObject item)
	{
		this.d.RemoveParameters(false);
		this.d.AddParameter("@ActivityTypeKey", item["ActivityTypeKey"], 0, 0);
		this.d.ExecNonQuery("sptActivityTypeDelete");
		if (this.d.ReturnValue < 0L)
		{
			base.appendError(this.d.ReturnValue.ToString(), "row", item["ActivityTypeKey"].ToString(), "adminActivityType");
			return;
		}
	}

	/// <summary>
	/// Import checks: TypeName is at most 500 characters, and Active and AutoRollDate must be
	/// booleans. Returns true only when the validation object reports no row errors.
	/// </summary>
	public bool prepImport(ref Validation validation)
	{
		validation.validLength("TypeName", 500L);
		validation.validBoolean("Active", false);
		validation.validBoolean("AutoRollDate", false);
		return !validation.rowErrorsExist;
	}

	/// <summary>
	/// TypeName is the only required field.
	/// </summary>
	public bool validateData(ref Validation validation)
	{
		validation.required("TypeName");
		return !validation.rowErrorsExist;
	}
}
}
