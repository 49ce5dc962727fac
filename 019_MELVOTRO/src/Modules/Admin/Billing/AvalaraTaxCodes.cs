/*
 * Serves admin requests for the Avalara tax code list: loading it, checking a code against AvaTax,
 * and saving or deleting edited rows. Each public method first runs initRequest and an access
 * check, then fills data or response before returning setResponse. updateData hands the edited
 * lines to updateDM, with updateAvalaraTaxCode and deleteAvalaraTaxCode as the per-row save and
 * delete handlers keyed by AvalaraTaxCodeKey. The save handler reads the stored row before
 * writing, so it can log the change to the row through f.LogEvent.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Runtime.Remoting;
using System.Collections.Generic;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using Newtonsoft.Json;

namespace MELVOTRO.Modules.Admin.Billing
{
	public class AvalaraTaxCodes : RemoteObjectHandler
	{
		public ASObject loadTaxCodes(ASObject request)
		{
			// When initRequest fails, the current response goes back as is, and the access check
			// and every query are skipped.
			if (!initRequest(request))
				return response;

			if (!checkAccess("", 0, "adminsetup_billing"))
				return setResponseAccessDenied();

			packageSetup(data, "", "adminsetup_billing", "", "billingItemSetup");

			// Parameters are cleared before each stored-procedure call in this class, so only the
			// ones added next are sent with it.
			d.RemoveParameters();
			// spInitLoad takes the list name tAvalaraTaxCode and a null @CheckTime here. The table
			// it returns goes into the reply under "list".
			d.AddParameter("@List", "tAvalaraTaxCode");
			d.AddParameter("@CheckTime", DBNull.Value);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@UserKey", userKey);
			addTable(d.ExecuteDataTable("spInitLoad"), "list");
			
			return setResponse();
		}

		public ASObject validateTaxCode(ASObject request)
		{
			if (!initRequest(request))
				return response;

			if (!checkAccess("", 0, "adminsetup_billing"))
				return setResponseAccessDenied();

			// The AvaTax object is built for the current company and user. Its validateTaxCode
			// result carries an ASObject resp, which becomes the reply entry, with its
			// @recordsetCount value copied to count.
			AvalaraAvaTax av = new AvalaraAvaTax(companyKey, userKey, 0, false);
			AvaTaxResponse avalaraST;
			ASObject resp = new ASObject();
			avalaraST = av.validateTaxCode(parms["avalaraTaxCode"].ToString());
			resp = avalaraST.resp;
			resp["count"] = avalaraST.resp["@recordsetCount"];
			
			data.Add("avalaraTaxCode", resp);
			return setResponse();
		}

		public ASObject updateData(ASObject request)
		{
			if (!initRequest(request))
				return response;

			// Saving checks the right with hasRight alone, where the load methods call
			// checkAccess.
			if (!hasRight("adminsetup_billing"))
				return setResponseAccessDenied();

			var dm = new DataManager((ASObject)parms["lines"]);

			// updateDM receives the lines, the key field name and both handlers. Whatever it
			// returns is placed in the reply as keyMap.
			DataManager.UpdateMethodCall callReference = updateAvalaraTaxCode;
			response["keyMap"] = updateDM(dm, "lines", "AvalaraTaxCodeKey", ref callReference, updateAvalaraTaxCode, deleteAvalaraTaxCode);
			return setResponse();
		}
		/// <summary>
		/// Returns the return value of sptAvalaraTaxCodeUpdate as the row key. A negative value is
		/// reported as a row error and returned unchanged, with no event logged. An exception is
		/// reported and yields -1. On success it logs one of three outcomes. If no stored row was
		/// found, it logs an add. If the code text changed, it logs a delete of the old code
		/// followed by an add of the new one. If only the description changed, it logs a change.
		/// </summary>
		private long updateAvalaraTaxCode(ASObject dataItem)
		{
			try
			{

				ASObject prevData = new ASObject();

				string evtDesc = "";

				d.RemoveParameters();
				d.AddParameter("@AvalaraTaxCodeKey", dataItem["AvalaraTaxCodeKey"]);
				// The stored row is read before the update, because the later comparisons need the
				// values from before the save.
				prevData = u.getASObjectFromDataRow(d.ExecuteDataRow("sptAvalaraTaxCodeGet"), false);

				d.RemoveParameters();
				d.AddParameter("@AvalaraTaxCodeKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem["AvalaraTaxCodeKey"], 0, ""));
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
				d.AddParameter("@AvalaraTaxCode", SqlDbType.VarChar, 100, dataItem["AvalaraTaxCode"]);
				d.AddParameter("@Description", SqlDbType.NVarChar, 4000, u.DBValue(dataItem["Description"]));
				d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem["Active"]));
				
				d.ExecNonQuery("sptAvalaraTaxCodeUpdate");



				// The procedure's return value is used as the saved row's key, and anything below
				// zero counts as a failed save.
				long newKey = d.ReturnValue;
				if (newKey < 0)
				{
					Language lang = new Language((int)userKey);
					// Every negative return gets the same translated message, code -99 under
					// adminAvalaraTaxCodes, tagged with the row's key from the incoming line.
					appendError(lang.translateString("adminAvalaraTaxCodes", -99, ""), "row", dataItem["AvalaraTaxCodeKey"].ToString());
					return newKey;
				}

				// A previous row with Count 0 means the key matched nothing, so the save is logged
				// as an add under newKey.
				if (prevData.Count == 0)
				{
					evtDesc = "Avalara Tax Code '" + dataItem["AvalaraTaxCode"].ToString() + "' was added";
					f.LogEvent(companyKey, userKey, "Avalara Tax Codes", newKey, "Avalara Tax Code Added", 0, evtDesc, dataItem["AvalaraTaxCode"].ToString(), "", 0);
				}
				else
				{
					// Only one kind of event is logged per save. A changed code takes priority
					// over a changed description, so editing both logs just the delete and add
					// pair.
					if (u.OverrideBlank(prevData["AvalaraTaxCode"], "") != u.OverrideBlank(dataItem["AvalaraTaxCode"], ""))
					{
						evtDesc = "Avalara Tax Code '" + prevData["AvalaraTaxCode"].ToString() + "' was deleted through a tax code update";
						// Both events of the pair use the incoming row's AvalaraTaxCodeKey rather
						// than newKey.
						f.LogEvent(companyKey, userKey, "Avalara Tax Codes", Convert.ToInt64(dataItem["AvalaraTaxCodeKey"]), "Avalara Tax Code Deleted", 0, evtDesc, dataItem["AvalaraTaxCode"].ToString(), "", 0);

						evtDesc = "Avalara Tax Code '" + dataItem["AvalaraTaxCode"].ToString() + "' was added through a tax code update";
						f.LogEvent(companyKey, userKey, "Avalara Tax Codes", Convert.ToInt64(dataItem["AvalaraTaxCodeKey"]), "Avalara Tax Code Added", 0, evtDesc, dataItem["AvalaraTaxCode"].ToString(), "", 0);
					}
					else if (u.OverrideBlank(prevData["Description"], "") != u.OverrideBlank(dataItem["Description"], ""))
					{
						evtDesc = "Avalara Tax Code Description was changed from '" + prevData["Description"].ToString() + "' to '" + dataItem["Description"].ToString() + "'";
						f.LogEvent(companyKey, userKey, "Avalara Tax Codes", Convert.ToInt64(dataItem["AvalaraTaxCodeKey"]), "Avalara Tax Code Changed", 0, evtDesc, dataItem["AvalaraTaxCode"].ToString(), "", 0);
					}
				}
					

				// The key is written to data and response under the same name. When one call saves
				// several rows, the last saved key is what remains.
				data["AvalaraTaxCodeKey"] = newKey;
				response["AvalaraTaxCodeKey"] = newKey;
				return newKey;
			}
			catch (Exception ex)
			{
				appendError(ex.Message, "row", "");
				return -1;
			}
		}

		/// <summary>
		/// Runs sptAvalaraTaxCodeDelete for the row's key. Negative returns -1 through -8 each map
		/// to their own translated message under adminAvalaraTaxCodeDelete, and any other negative
		/// value maps to -99. The code then writes a delete event naming the row's AvalaraTaxCode.
		/// </summary>
		private void deleteAvalaraTaxCode(ASObject dataItem)
		{
			var avalaraTaxCodeKey = Convert.ToInt64(u.OverrideBlank(dataItem["AvalaraTaxCodeKey"]));

			string evtDesc = "";

			d.RemoveParameters();
			d.AddParameter("@AvalaraTaxCodeKey", avalaraTaxCodeKey);
			d.ExecNonQuery("sptAvalaraTaxCodeDelete");
			if (d.ReturnValue < 0)
			{
				Language lang = new Language((int)userKey);
				switch (d.ReturnValue)
				{
					case -1:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -1, ""), "row", avalaraTaxCodeKey.ToString());
						break;
					case -2:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -2, ""), "row", avalaraTaxCodeKey.ToString());
						break;
					case -3:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -3, ""), "row", avalaraTaxCodeKey.ToString());
						break;
					case -4:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -4, ""), "row", avalaraTaxCodeKey.ToString());
						break;
					case -5:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -5, ""), "row", avalaraTaxCodeKey.ToString());
						break;
					case -6:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -6, ""), "row", avalaraTaxCodeKey.ToString());
						break;
					case -7:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -7, ""), "row", avalaraTaxCodeKey.ToString());
						break;
					case -8:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -8, ""), "row", avalaraTaxCodeKey.ToString());
						break;
					default:
						appendError(lang.translateString("adminAvalaraTaxCodeDelete", -99, ""), "row", avalaraTaxCodeKey.ToString());
						break;
				}
			}

			evtDesc = "Avalara Tax Code '" + dataItem["AvalaraTaxCode"].ToString() + "' was deleted";
			f.LogEvent(companyKey, userKey, "Avalara Tax Codes", Convert.ToInt64(dataItem["AvalaraTaxCodeKey"]), "Avalara Tax Code Deleted", 0, evtDesc, dataItem["AvalaraTaxCode"].ToString(), "", 0);
		}

	}
}
