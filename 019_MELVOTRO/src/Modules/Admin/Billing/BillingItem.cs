/*
 * Backs the billing item setup screen, where each billing item is stored as a work type (tWorkType
 * and the sptWorkType procedures). loadBillingItems and getData read. updateBillingItems passes
 * the "lines" set to updateDM, with updateWorkTypeLine and deleteWorkTypeLine as the row
 * callbacks. updateWorkTypeLine reads the stored row before saving so it can log Avalara tax code
 * changes against the old value. updateEDI wraps one object into the same shape and reuses
 * updateBillingItems, and updateWorkTypeDisplayOrder reorders items in a single call. prepImport
 * and validateData check import rows.
 */
using System;
using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.Billing
{
#region Billing Item
public class BillingItem : GALTEVIO.Framework.RemoteObjectHandler, GALTEVIO.Framework.IValidation
{   public ASObject loadBillingItems(ASObject request)
	{   if (!initRequest(request, true, false)) { return response; }
		if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) { return setResponseAccessDenied(); }
		// Unlike the billing group screen, package setup runs on every call here, and it passes
		// the AvalaraEnabled flag and the adminsetup_billing right.
		packageSetup(data, "", "adminsetup_billing", "AvalaraEnabled", "billingItemSetup", "");
		//
		d.RemoveParameters(false);
		d.AddParameter("@List", "tWorkType");
		d.AddParameter("@CheckTime", System.DBNull.Value);
		d.AddParameter("@CompanyKey", companyKey);
		d.AddParameter("@UserKey", userKey);
		this.addTable(d.ExecuteDataTable("spInitLoad"), "list");
		//
		return setResponse();
	}

	/// <summary>
	/// Looks up by WorkTypeKey or WorkTypeID within the company. Only a single-row result is
	/// copied; no rows or several rows return an empty "billingItem".
	/// </summary>
	public ASObject getData(ASObject request)
	{   if (!initRequest(request, true, false)) { return response; }
		//
		d.RemoveParameters(false);
		d.AddParameter("@WorkTypeKey", u.OverrideBlank(this.parms["workTypeKey"], 0, ""));
		d.AddParameter("@WorkTypeID", u.OverrideBlank(this.parms["workTypeID"], string.Empty));
		d.AddParameter("@CompanyKey", companyKey);
		dt = d.ExecuteDataTable("sptWorkTypeGet");
		ASObject item = new ASObject();
		if (dt.Rows.Count == 1) { item = u.getASObjectFromDataRow(dt.Rows[0], false); }
		data.Add("billingItem", item);
		//
		return response;
	}

	public ASObject updateBillingItems(ASObject request)
	{   if (!initRequest(request, true, false)) { return response; }
		if (!this.hasRight("adminsetup_billing", true)) { return setResponseAccessDenied(); }
		//
		var DM = new GALTEVIO.Framework.DataManager((ASObject)this.parms["lines"]);
		//
		GALTEVIO.Framework.DataManager.UpdateMethodCall updateMethod = updateWorkTypeLine;
		// Keyed on WorkTypeKey. The key map from updateDM is stored in response["keyMap"], where
		// updateEDI looks for the new key.
		response["keyMap"] = updateDM(DM, "lines", "WorkTypeKey", ref updateMethod, updateWorkTypeLine, deleteWorkTypeLine);
		//
		return setResponse();
	}

	/// <summary>
	/// Saves one work type and returns sptWorkTypeUpdate's ReturnValue, or -1 after an exception
	/// has been recorded as a row error.
	/// </summary>
	private long updateWorkTypeLine(ASObject item)
	{	try
		{	var workTypeKey = u.OverrideBlank(item["WorkTypeKey"], 0, "");
			d.RemoveParameters(false);
			d.AddParameter("@WorkTypeKey", workTypeKey);
			// The stored row must be read before the update, because the tax code audit below
			// compares against the old value. This read uses only WorkTypeKey.
			System.Data.DataRow originalItem = (System.Data.DataRow)d.ExecuteDataRow("sptWorkTypeGet");
			string logEventPayload = "";
			//	
			d.RemoveParameters(false);
			d.AddParameter("@WorkTypeKey", workTypeKey);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@WorkTypeID", u.DBValue(item["WorkTypeID"]));
			d.AddParameter("@WorkTypeName", u.DBValue(item["WorkTypeName"]));
			d.AddParameter("@Description", u.DBValue(item["Description"]));
			d.AddParameter("@StandardPrice", u.OverrideBlank(item["StandardPrice"], 0.00));
			d.AddParameter("@GLAccountKey", u.OverrideBlank(item["GLAccountKey"], 0, ""));
			d.AddParameter("@ClassKey", u.OverrideBlank(item["ClassKey"], 0, ""));
			d.AddParameter("@Active", u.OverrideBlank(item["Active"], 0, ""));
			d.AddParameter("@Taxable", u.OverrideBlank(item["Taxable"], 0.00));
			d.AddParameter("@Taxable2", u.OverrideBlank(item["Taxable2"], 0.00));
			d.AddParameter("@DepartmentKey", u.OverrideBlank(item["DepartmentKey"], 0, ""));
			d.AddParameter("@DisplayOrder", u.OverrideBlank(item["DisplayOrder"], 0, ""));
			d.AddParameter("@AvalaraTaxCodeKey", u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, ""));
			d.ExecNonQuery("sptWorkTypeUpdate");
			long outValue = d.ReturnValue;
			((ASObject)data)["ActivityTypeKey"] = outValue;
			// The audit runs only when a stored row was found and the old and new
			// AvalaraTaxCodeKey differ. If the old key is above 0, the log says the code was
			// either changed from X to Y (new key above 0) or removed. If the old key is 0, the
			// log says the code was updated to Y. Example: old 12 and new 0 logs that code 12's
			// text was removed; old 0 and new 7 logs an update to code 7's text. Each case writes
			// one LogEvent named with the item's WorkTypeName.
			if (originalItem != null)
				{	if (u.OverrideBlank(originalItem["AvalaraTaxCodeKey"], 0, "") != u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, ""))
					{	if (u.OverrideNull(item["AvalaraTaxCodeKey"], 0) != u.OverrideNull(originalItem["AvalaraTaxCodeKey"], 0) && u.OverrideBlank(originalItem["AvalaraTaxCodeKey"], 0, "") > 0)
						{	if (u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, "") > 0)
							{	logEventPayload = "Avalara Tax Code was changed from '" + f.GetAvalaraTaxCode(u.OverrideBlank(originalItem["AvalaraTaxCodeKey"], 0, "")) + "' to '" + f.GetAvalaraTaxCode(u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, "")) + "'";
							}
							else
							{	logEventPayload = "Avalara Tax Code '" + f.GetAvalaraTaxCode(u.OverrideBlank(originalItem["AvalaraTaxCodeKey"], 0, "")) +"' was removed";
							}
							f.LogEvent(companyKey, userKey, "Billing Item", u.OverrideBlank(item["WorkTypeKey"], 0, ""), "Avalara Tax Code Changed", 0, logEventPayload, item["WorkTypeName"].ToString(), "", 0);
						}
						if (u.OverrideNull(item["AvalaraTaxCodeKey"], 0) != u.OverrideNull(originalItem["AvalaraTaxCodeKey"], 0) && u.OverrideBlank(originalItem["AvalaraTaxCodeKey"], 0, "") == 0)
						{	logEventPayload = "Avalara Tax Code was updated to '" + f.GetAvalaraTaxCode(u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, "")) + "'";
							f.LogEvent(companyKey, userKey, "Billing Item", u.OverrideBlank(item["WorkTypeKey"], 0, ""), "Avalara Tax Code Changed", 0, logEventPayload, item["WorkTypeName"].ToString(), "", 0);
						}
					}
				}
			return outValue;
		}
		catch (Exception ex)
		{   appendError(ex.Message, "row", "", "");
			return -1;
		}
	}
	
	/// <summary>
	/// Deletes by the incoming WorkTypeKey. itemKey is used only as the error's row reference, but
	/// Convert.ToInt64 runs before the delete and throws if the key cannot be converted.
	/// </summary>
	public void deleteWorkTypeLine(ASObject item)
	{	long itemKey = System.Convert.ToInt64(u.OverrideBlank(item["WorkTypeKey"]));
		//
		d.RemoveParameters(false);
		d.AddParameter("@WorkTypeKey", item["WorkTypeKey"]);
		d.ExecNonQuery("sptWorkTypeDelete");
		// Every negative return value, whatever the code, is reported as -1 with context
		// adminBillingItem.
		if (d.ReturnValue < 0)
		{	appendError((-1).ToString(), "row", itemKey.ToString(), "adminBillingItem");
		}
    }

	/// <summary>
	/// Sends the dragged item's key and its target display order to sptWorkTypeDisplayOrderUpdate,
	/// together with the company and user. The table that comes back is returned under "list".
	/// </summary>
	public ASObject updateWorkTypeDisplayOrder(ASObject request) {
        if(!initRequest(request, true, false)) {return response;}
        if (!this.hasRight("adminsetup_billing", true)) {return setResponseAccessDenied();}
        d.RemoveParameters(false);
        d.AddParameter("@CompanyKey", companyKey);
        d.AddParameter("@InsertedWorkTypeKey", this.parms["dragKey"]);
        d.AddParameter("@InsertedDisplayOrder", this.parms["displayOrder"]);
        d.AddParameter("@UserKey", userKey);
        this.addTable(d.ExecuteDataTable("sptWorkTypeDisplayOrderUpdate"), "list");
        return setResponse();
    }

	/// <summary>
	/// Works like the billing group adapter, except that the item comes in parameters.table. The
	/// key is returned as workTypeKey.
	/// </summary>
	public ASObject updateEDI(ASObject request)
	{	if(!initRequest(request, true, false)) { return response; }
		//
		GALTEVIO.Framework.DataManager DM = new GALTEVIO.Framework.DataManager();
		List<ASObject> tables = new List<ASObject>();
		ASObject parameters = new ASObject();
		//
		parameters = (ASObject)request["parameters"];
		tables.Add((ASObject)parameters["table"]);
		//
		DM.loadFromListOfObject(tables, "WorkTypeKey");
		GALTEVIO.Framework.RemoteObjectRequest newRequest = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
		newRequest.clearParams();
		ASObject newParms = new ASObject();
		ASObject newParameters = new ASObject();
		newParameters = DM.toASObject();
		newParms.Add("lines", newParameters);
		newRequest["parameters"] = (ASObject) newParms;
		//
		response = updateBillingItems(newRequest);
		ASObject r = (ASObject)response["data"];
		//
		var map = (object[])response["keyMap"];
		// A null key map returns without workTypeKey. Otherwise the first entry's NewKey is used.
		if (map == null) { return response; }
		if (map.Length != 0)
		{	var myKeyMap = (object[])response["keyMap"];
			var myMapItem = (GALTEVIO.Framework.KeyMap.TableItem)myKeyMap[0];
			response.Add("workTypeKey", myMapItem.NewKey);
		}
		else if (tables.Count > 0)
		{	//if we didn't make a new item, we need to grab the key from the original table
			response.Add("workTypeKey", tables[0]["WorkTypeKey"]);
		}
		//
		return response;
	}
    
	#region IValidation Members
		/// <summary>
		/// Limits WorkTypeID to 100 characters and WorkTypeName to 200. StandardPrice and
		/// DisplayOrder are checked as numbers, and the Taxable, Taxable2 and Active flags as
		/// booleans. The GL account (any type), class, department and Avalara tax code values are
		/// resolved to keys and stored with setEntityKey.
		/// </summary>
		public bool prepImport(ref GALTEVIO.Framework.Validation validation)
		{	var f = new GALTEVIO.Framework.Functions();
            //
			validation.validLength("WorkTypeID", (long)100);
			validation.validLength("WorkTypeName", (long)200);
			validation.validNumber("StandardPrice", 0.00);
			validation.setEntityKey("GLAccountKey", f.ValidGLAccount(validation.s.CompanyKey, validation.getFieldValue("GLAccountKey"), GALTEVIO.Framework.GLAccountType.All, false));
			validation.setEntityKey("ClassKey", f.ValidClassID(validation.s.CompanyKey, validation.getFieldValue("ClassKey")));
			validation.setEntityKey("DepartmentKey", f.ValidDepartment(validation.s.CompanyKey, validation.getFieldValue("DepartmentKey")));
			validation.validNumber("DisplayOrder", 0.00);
			validation.validBoolean("Taxable", 0);
			validation.validBoolean("Taxable2", 0);
			validation.validBoolean("Active", 1);
			validation.setEntityKey("AvalaraTaxCodeKey", f.ValidAvalaraTaxCode(validation.companyKey, validation.getFieldValue("AvalaraTaxCodeKey")));
			return !validation.rowErrorsExist;
		}

		public bool validateData(ref GALTEVIO.Framework.Validation validation)
		{	validation.required("WorkTypeID");
			validation.required("WorkTypeName");
			return !validation.rowErrorsExist;
		}
	#endregion
}
#endregion
}
