/*
 * Serves the admin setup screens for calendar types, which the methods and screen names call
 * meeting types. It reads one record, loads the list, saves and deletes rows in batches, reorders
 * rows, and defines the import checks. Each public method calls initRequest and returns early if
 * that fails, then checks the adminsetup_CM right. Every stored procedure call starts by clearing
 * the shared d object's parameters. updateMeetingTypes sends the row list through updateDM with
 * updateMeetingTypeLine and deleteMeetingTypeLine as the row callbacks.
 * updateMeetingTypeDisplayOrder moves one dragged row to a new position and returns the list that
 * sptCalendarTypeDisplayOrderUpdate produces.
 */
using Chilkat;
using com.TheSilentGroup.Fluorine;
using System;
using System.Data;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.CM
{
public class CalendarType : RemoteObjectHandler, IValidation
{
	public ASObject getData(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		// Unlike the other getData methods, access is checked against the tCalendarType record
		// itself. Convert.ToInt64 turns a null key into 0 but throws a FormatException on a blank
		// string, before OverrideBlank below is reached.
		if (!base.checkAccess("tCalendarType", Convert.ToInt64(this.parms["calendarTypeKey"]), "adminsetup_CM", true, false, false, ""))
		{
			return this.setResponseAccessDenied();
		}
		this.d.RemoveParameters(false);
		this.d.AddParameter("@CalendarTypeKey", this.u.OverrideBlank(this.parms["calendarTypeKey"], 0L, ""), 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptCalendarTypeGet");
		base.addTable(table, "table", "");
		return this.setResponse();
	}

	public ASObject loadmeetingTypes(ASObject request)
	{
		if (!this.initRequest(request, true, false))
		{
			return this.response;
		}
		if (!base.checkAccess("", 0L, "adminsetup_CM", true, false, false, ""))
		{
			return this.setResponseAccessDenied();
		}
		// Package setup for both named rights is added only when loaded("loaded") is false.
		if (!base.loaded("loaded"))
		{
			base.packageSetup(this.data, "", "adminsetup_CM,adminsetup_meetingrequest", "", "meetingTypeSetup", "");
		}
		this.d.RemoveParameters(false);
		this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
		// @InitFieldSetKeys is always sent as 1 from this screen.
		this.d.AddParameter("@InitFieldSetKeys", 1L, 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptCalendarTypeGetList");
		base.addTable(table, "list", "");
		return this.setResponse();
	}

	public void deleteMeetingTypeLine(ASObject item)
	{
		this.d.RemoveParameters(false);
		this.d.AddParameter("@CalendarTypeKey", item["CalendarTypeKey"], 0, 0);
		this.d.ExecNonQuery("sptCalendarTypeDelete");
		if (this.d.ReturnValue < 0L)
		{
			// The code reported is one less than the return value. For example, a return of -2 is
			// appended as "-3".
			base.appendError((this.d.ReturnValue - 1L).ToString(), "row", item["CalendarTypeKey"].ToString(), "adminMeetingType");
			return;
		}
	}

	public ASObject updateMeetingTypes(ASObject request)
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
		DataManager.UpdateMethodCall updateMethod = new DataManager.UpdateMethodCall(this.updateMeetingTypeLine);
		this.response["keyMap"] = base.updateDM(dm, "lines", "CalendarTypeKey", ref updateMethod, new DataManager.UpdateMethodCall(this.updateMeetingTypeLine), new DataManager.DeleteMethodCall(this.deleteMeetingTypeLine), true);
		return this.setResponse();
	}

	/// <summary>
	/// Returns whatever sptCalendarTypeUpdate reports, or -1 after an exception. No negative check
	/// is made, so a negative result is also written into data and response as CalendarTypeKey.
	/// </summary>
	private long updateMeetingTypeLine(ASObject item)
	{
		long result;
		try
		{
			this.d.RemoveParameters(false);
			this.d.AddParameter("@CalendarTypeKey", this.u.OverrideBlank(item["CalendarTypeKey"], 0L, ""), 0, 0);
			this.d.AddParameter("@CompanyKey", this.companyKey, 0, 0);
			this.d.AddParameter("@TypeName", this.u.DBValue(item["TypeName"]), 0, 0);
			this.d.AddParameter("@TypeColor", this.u.DBValue(item["TypeColor"]), 0, 0);
			this.d.AddParameter("@DisplayOrder", this.u.OverrideBlank(item["DisplayOrder"], 0L, ""), 0, 0);
			this.d.AddParameter("@UseApproval", this.u.OverrideBlank(item["UseApproval"], 0L, ""), 0, 0);
			this.d.ExecNonQuery("sptCalendarTypeUpdate");
			long returnValue = this.d.ReturnValue;
			this.data["CalendarTypeKey"] = returnValue;
			this.response["CalendarTypeKey"] = returnValue;
			result = returnValue;
		}
		catch (Exception ex)
		{
			base.appendError(ex.Message, "row", "", "");
			result = -1L;
		}
		return result;
	}

	public ASObject updateMeetingTypeDisplayOrder(ASObject request)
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
		// dragKey and displayOrder are passed as received, without blank fallbacks.
		this.d.AddParameter("@InsertedCalendarTypeKey", this.parms["dragKey"], 0, 0);
		this.d.AddParameter("@InsertedDisplayOrder", this.parms["displayOrder"], 0, 0);
		DataTable table = this.d.ExecuteDataTable("sptCalendarTypeDisplayOrderUpdate");
		// The table the reorder procedure returns is added under list, so the client receives the
		// full list after the move.
		base.addTable(table, "list", "");
		return this.setResponse();
	}

	/// <summary>
	/// Import checks: Active must be a boolean, with true as its flag. TypeName is at most 200
	/// characters and TypeColor at most 50.
	/// </summary>
	public bool prepImport(ref Validation validation)
	{
		validation.validBoolean("Active", true);
		validation.validLength("TypeName", 200L);
		validation.validLength("TypeColor", 50L);
		return !validation.rowErrorsExist;
	}

	public bool validateData(ref Validation validation)
	{
		// TypeName is the only required field.
		validation.required("TypeName");
		return !validation.rowErrorsExist;
	}
}
}
