/*
 * Backs the admin billing group setup screen: listing groups, fetching one, saving or deleting
 * rows, and checking imported rows. loadBillingGroups and getData only read. updateData passes the
 * submitted "lines" set to updateDM, with updateBillingGroup and deleteBillingGroup as the per-row
 * callbacks, and stores the returned key map in the response. updateEDI wraps one billing group
 * object into that same "lines" shape, reuses updateData, and then copies the resulting key to a
 * top-level "billingGroupKey" entry. prepImport and validateData implement IValidation for import
 * rows.
 */
using System;
using System.Collections.Generic;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.Billing
{
#region Billing Groups
public class BillingGroup : GALTEVIO.Framework.RemoteObjectHandler, GALTEVIO.Framework.IValidation
{	public ASObject loadBillingGroups(ASObject request)
	{   if (!initRequest(request, true, false)) { return response; }
		// If initRequest fails, its own response is returned unchanged. A failed
		// adminsetup_billing check returns an access-denied response instead of the list.
		if (!checkAccess("", 0, "adminsetup_billing", true, false, false, "")) { return setResponseAccessDenied(); }
		//
		string flags = "UseGLCompany,RequireGLCompany";
		string help = "billingGroupSetup";
		// Package setup, with the GL company flags and help key, runs only when loaded("loaded")
		// returns false.
		if (!loaded("loaded")) { packageSetup(this.data, "", "", flags, help, ""); }
		//
		d.RemoveParameters(false);
		d.AddParameter("@List", "tBillingGroup");
		d.AddParameter("@CheckTime", System.DBNull.Value);
		d.AddParameter("@CompanyKey", companyKey);
		d.AddParameter("@UserKey", userKey);
		this.addTable(d.ExecuteDataTable("spInitLoad"), "list");
		//
		return setResponse();
	}

	public ASObject updateData(ASObject request)
	{	if (!initRequest(request, true, false)) { return response; }
		if (!this.hasRight("adminsetup_billing", true)) { return setResponseAccessDenied(); }
		//
		var DM = new GALTEVIO.Framework.DataManager((ASObject)this.parms["lines"]);
		//
		GALTEVIO.Framework.DataManager.UpdateMethodCall updateMethod = updateBillingGroup;
		// updateDM gets updateBillingGroup both through the ref delegate and directly, plus
		// deleteBillingGroup, keyed on BillingGroupKey. Its result goes into response["keyMap"],
		// which updateEDI reads back.
		response["keyMap"] = updateDM(DM, "lines", "BillingGroupKey", ref updateMethod, updateBillingGroup, deleteBillingGroup);
		//
		return setResponse();
	}
	
	/// <summary>
	/// Saves one row through sptBillingGroupUpdate and returns its ReturnValue. CompanyKey comes
	/// from the handler, not the row. A negative value adds a row error but is still written to
	/// data and response and returned. An exception becomes a row error and returns -1.
	/// </summary>
	private long updateBillingGroup(ASObject dataItem)
	{	try
		{	d.RemoveParameters(false);
			d.AddParameter("@BillingGroupKey", System.Data.SqlDbType.Int, 16, u.OverrideBlank(dataItem["BillingGroupKey"], 0, ""));
			d.AddParameter("@CompanyKey", System.Data.SqlDbType.Int, 16, this.companyKey);
			d.AddParameter("@GLCompanyKey", System.Data.SqlDbType.Int, 16, u.DBValue(dataItem["GLCompanyKey"]));
			d.AddParameter("@BillingGroupCode", System.Data.SqlDbType.VarChar, 200, dataItem["BillingGroupCode"]);
			d.AddParameter("@Description", System.Data.SqlDbType.VarChar, 200, u.DBValue(dataItem["Description"]));
			d.AddParameter("@Active", System.Data.SqlDbType.TinyInt, 16, u.DBValue(dataItem["Active"]));
			d.AddParameter("@Comments", u.DBValue(dataItem["Comments"]));
			d.ExecNonQuery("sptBillingGroupUpdate");
			long outValue = d.ReturnValue;
			// For -1 to -4, the numeric code itself is passed as the error text with context
			// adminBillingGroup. Any other negative value gets the fixed text "Error saving this
			// record."
			if (outValue < 0)
			{	switch (outValue)
				{	case -1:
						appendError((-1).ToString(), "row", u.OverrideBlank(dataItem["BillingGroupKey"], 0, "").ToString(), "adminBillingGroup");
                        break;
					case -2:
						appendError((-2).ToString(), "row", u.OverrideBlank(dataItem["BillingGroupKey"], 0, "").ToString(), "adminBillingGroup");
						break;
					case -3:
						appendError((-3).ToString(), "row", u.OverrideBlank(dataItem["BillingGroupKey"], 0, "").ToString(), "adminBillingGroup");
						break;
					case -4:
						appendError((-4).ToString(), "row", u.OverrideBlank(dataItem["BillingGroupKey"], 0, "").ToString(), "adminBillingGroup");
						break;
					default:
						appendError("Error saving this record.", "row", u.OverrideBlank(dataItem["BillingGroupKey"], 0, "").ToString(), "adminBillingGroup");
						break;
				}
			}
			
            ((ASObject)data)["BillingGroupKey"] = outValue;
			((ASObject)response)["BillingGroupKey"] = outValue;
			// outValue has been copied into data and response under BillingGroupKey, negative or
			// not. When several rows are saved, only the last row's value remains there.
			return outValue;
		}
		catch(Exception ex)
		{	appendError(ex.Message, "row", "", "");
			return -1;
		}
	}
	
	/// <summary>
	/// Convert.ToInt64 throws if the key cannot be converted, and this method has no catch.
	/// </summary>
	public void deleteBillingGroup(ASObject dataItem)
	{	long itemKey = System.Convert.ToInt64(u.OverrideBlank(dataItem["BillingGroupKey"]));
		//
		d.RemoveParameters(false);
		d.AddParameter("@BillingGroupKey", itemKey);
		d.ExecNonQuery("sptBillingGroupDelete");
		// Codes -1 to -3 become row errors whose text is the code, with context
		// adminBillingGroupDelete. Other negative values get "Error deleting this record."
		if (d.ReturnValue < 0)
		{	switch (d.ReturnValue)
			{	case -1:
					appendError((-1).ToString(), "row", itemKey.ToString(), "adminBillingGroupDelete");
                    break;
				case -2:
					appendError((-2).ToString(), "row", itemKey.ToString(), "adminBillingGroupDelete");
					break;
				case -3:
					appendError((-3).ToString(), "row", itemKey.ToString(), "adminBillingGroupDelete");
					break;
				default:
					appendError("Error deleting this record.", "row", itemKey.ToString(), "adminBillingGroupDelete");
					break;
			}
		}
	}
	
	/// <summary>
	/// Looks up by key or code within the caller's company. The object is filled only when exactly
	/// one row comes back, so zero or several rows leave an empty "billingGroup". It returns
	/// response without calling setResponse.
	/// </summary>
	public ASObject getData(ASObject request)
	{	if (!initRequest(request, true, false)) { return response; }
		//
		d.RemoveParameters(false);
		d.AddParameter("@BillingGroupKey", u.OverrideBlank(this.parms["billingGroupKey"], 0, ""));
		d.AddParameter("@BillingGroupCode", u.OverrideBlank(this.parms["billingGroupCode"], string.Empty));
		d.AddParameter("@CompanyKey", companyKey);
		dt = d.ExecuteDataTable("sptBillingGroupGet");
		ASObject t = new ASObject();
		if (dt.Rows.Count == 1) { t = u.getASObjectFromDataRow(dt.Rows[0], false); }
		data.Add("billingGroup", t);
		//
		return response;
	}

	/// <summary>
	/// Turns parameters.billingGroup into a one-row DataManager set. That set is wrapped as "lines"
	/// in a new request for the same company and user and then passed to updateData.
	/// </summary>
	public ASObject updateEDI(ASObject request)
	{	if(!initRequest(request, true, false)) { return response; }
		//
		var DM = new GALTEVIO.Framework.DataManager();
		var tables = new List<ASObject>();
		var parameters = new ASObject();
		//
		parameters = (ASObject)request["parameters"];
		tables.Add((ASObject)parameters["billingGroup"]);
		//
		DM.loadFromListOfObject(tables, "BillingGroupKey");
		var newRequest = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
		newRequest.clearParams();
		ASObject newParms = new ASObject();
		ASObject newParameters = new ASObject();
		newParameters = DM.toASObject();
		newParms.Add("lines", newParameters);
		newRequest["parameters"] = (ASObject) newParms;
		//
		response = updateData(newRequest);
		ASObject r = (ASObject)response["data"];
		int newBillingGroupKey = System.Convert.ToInt32(r["BillingGroupKey"]);
		//
		var map = (object[])response["keyMap"];
		// A null key map returns the response without billingGroupKey. A non-empty map supplies
		// the NewKey of its first entry.
		if (map == null) { return response; }
		if (map.Length != 0)
		{	var myKeyMap = (object[])response["keyMap"];
			var myMapItem = (GALTEVIO.Framework.KeyMap.TableItem)myKeyMap[0];
			response.Add("billingGroupKey", myMapItem.NewKey);
		}
		else if (tables.Count > 0)
		{	//if we didn't make a new item, we need to grab the key from the original table
			response.Add("billingGroupKey", tables[0]["BillingGroupKey"]);
		}
		//
		return response;
	}
	
	#region IValidation Members
		/// <summary>
		/// Limits BillingGroupCode and Description to 200 characters, the same widths used for the
		/// update parameters. It then resolves GLCompanyKey: when RestrictToGLCompany is set, the
		/// lookup also receives userKey. Both lookups pass -1 as the last argument.
		/// </summary>
		public bool prepImport(ref GALTEVIO.Framework.Validation validation)
		{	GALTEVIO.Framework.Functions f = new GALTEVIO.Framework.Functions();
			//
			validation.validLength("BillingGroupCode", (long)200);
			validation.validLength("Description", (long)200);
			validation.validBoolean("Active", true);
			long outValue;
			if (validation.s.RestrictToGLCompany) { outValue = f.ValidGLCompanyRestrict(validation.companyKey, validation.getFieldValue("GLCompanyKey"), validation.userKey, -1); }
			else { outValue = f.ValidGLCompany(validation.companyKey, validation.getFieldValue("GLCompanyKey"), -1); }
			validation.setEntityKey("GLCompanyKey", outValue, false);
			return !validation.rowErrorsExist;
		}
		
		public bool validateData(ref GALTEVIO.Framework.Validation validation)
		{	validation.required("BillingGroupCode");
			// GLCompanyKey is required only when RequireGLCompanies is set.
			if (validation.s.RequireGLCompanies) { validation.required("GLCompanyKey"); }
			return !validation.rowErrorsExist;
		}
	#endregion
}
#endregion
}
