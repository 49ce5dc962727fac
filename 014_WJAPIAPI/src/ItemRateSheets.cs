/*
 * Serves item rate sheets over the API, one method per HTTP verb. Delete and get read an encrypted
 * itemRateSheetKey from the query string, decrypt it and call ItemRateSheet. Post and put take a
 * batch of 1 to 100 entries from parms["array"] and map each one through addRateSheetFields into a
 * header. That header goes to a shared EDI importer, with post passing false and put passing true
 * to ProcessData. Each entry is reported on its own through appendSuccess or appendError, so one
 * batch can hold both successes and errors.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.Common;
using System.Web;
using System.Web.UI;
using MELVOTRO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.Purchasing;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
	public class ItemRateSheets : APIBase
	{
		public ItemRateSheets(string path)
		{
			this.path = path;
		}

		public override void deleteHandler()
		{
			// Deletes are allowed only when the AllowAPIDeletes app setting converts to true;
			// otherwise responseInvalid is called and nothing is deleted.
			Boolean allowdeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes")));
			if (!allowdeletes)
				responseInvalid();
			else
			{
				ItemRateSheet serviceRateSheet = new ItemRateSheet();
				RemoteObjectRequest parameters = new RemoteObjectRequest(companyKey, userKey);
				ASObject results = new ASObject();

				try
				{
					// The query string must have keys, and itemRateSheetKey must be present and
					// non-empty; if any check fails, -504 is added to errors and no delete is
					// attempted.
					if (this.request.QueryString.HasKeys())
					{
						if (this.request.QueryString["itemRateSheetKey"] != null)
						{
							if (this.request.QueryString["itemRateSheetKey"].Length > 0)
							{
								parameters.clearParams();
								// The success message is added only after deleteItemRateSheet
								// returns without throwing; an exception is reported as a 500 with
								// its message.
								parameters.addParam("itemRateSheetKey", Decrypt(this.request.QueryString["itemRateSheetKey"]));
								serviceRateSheet.deleteItemRateSheet(parameters);

								results.Add("message", "Item Rate Sheet Deleted.");
								appendSuccess(results);
							}
							else
								errors.Add("-504");
						}
						else
							errors.Add("-504");
					}
					else
						errors.Add("-504");
				}
				catch (Exception ex)
				{
					appendError("Unknown error: " + ex.Message, "", 500, 0);
				}
				finally
				{
					//do nothing
				}
			}
		}

		public override void getHandler()
		{
			long serviceRateSheetKey = 0;

			ItemRateSheet serviceRateSheet = new ItemRateSheet();
			RemoteObjectRequest parameters = new RemoteObjectRequest(companyKey, userKey);
			ASObject results = new ASObject();

			try
			{
				if (this.request.QueryString.HasKeys())
				{
					// OverrideBlank makes a missing key count as empty, so with no key the method
					// adds neither data nor an error.
					if (u.OverrideBlank(this.request.QueryString["itemRateSheetKey"]).Length > 0)
					{
						// The decrypted text must parse as a long, or Convert throws and the catch
						// below reports a 500.
						serviceRateSheetKey = Convert.ToInt64(Decrypt(this.request.QueryString["itemRateSheetKey"]));

						parameters.clearParams();
						parameters.addParam("ItemRateSheetKey", serviceRateSheetKey);
						results = serviceRateSheet.loadItemRateSheetDetails(parameters);

						// accessDenied is checked after the load, and the loaded results are then
						// replaced by a -905 error instead of being returned.
						if (serviceRateSheet.accessDenied)
						{
							results.Clear();
							results.Add("error", responseErrors(Convert.ToInt32("-905"), "serviceRateSheet"));
							appendError(results);
						}
						else
							data.Add("itemRateSheet", generateItemRateSheetResponse((ASObject)results["data"]));
					}
				}
			}
			catch (Exception ex)
			{
				appendError("Unknown error: " + ex.Message, "", 500, 0);
			}
		}

		public override void postHandler()
		{
			EDI append = new EDI(EDI.ImportType.ItemRateSheet, this.companyKey, this.userKey);
			ASObject header = new ASObject();
			ASObject result = new ASObject();
			ASObject results = new ASObject();
			long itemRateSheetKey = 0;

			// Batches of more than 100 entries get -900 with status 429, and empty batches get
			// -901 with status 400. The dynamic Length lookup needs parms["array"] to expose
			// Length at run time.
			if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
			{
				results.Clear();
				results.Add("error", responseErrors(Convert.ToInt32("-900"), "adminItemRateSheet"));
				appendError(results);
				setupResponse(this.context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
			}
			else
			{
				if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
				{
					results.Clear();
					results.Add("error", responseErrors(Convert.ToInt32("-901"), "adminItemRateSheet"));
					appendError(results);
					setupResponse(this.context, StatusCodes.BAD_REQUEST, 0, "application/json");
				}
				else
				{
					// header, result and results are reused for every entry, so they are cleared
					// first to keep one entry's values out of the next.
					foreach (ASObject srcFields in (IEnumerable)parms["array"])
					{
						results.Clear();
						result.Clear();
						header.Clear();
						itemRateSheetKey = 0;

						this.addRateSheetFields(header, srcFields);
						append.parentChildMode = true;
						result = append.ProcessData(header, false);

						// A missing key falls back to 0 through OverrideBlank, and only a positive
						// key is returned, encrypted.
						if (result["data"] != null)
							itemRateSheetKey = u.OverrideBlank(((ASObject)result["data"])["itemRateSheetKey"], 0, "");

						if (itemRateSheetKey > 0)
							results.Add("itemRateSheetKey", Encrypt(Convert.ToString(itemRateSheetKey)));

						// An entry whose result has "errors" gets an error; otherwise the caller's
						// own fields are echoed back as data.
						if (result.ContainsKey("errors"))
							results.Add("error", responseErrors(result, "adminServiceRateSheet", StatusCodes.BAD_REQUEST));
						else
							results.Add("data", srcFields);

						if (result.ContainsKey("errors"))
						{
							// The caller's gridKey is copied into the inherited field just before
							// appendError. It is never reset between entries, so a later failing
							// entry without a gridKey keeps the earlier one.
							if (u.OverrideBlank(srcFields["gridKey"]).Length > 0)
								gridKey = Convert.ToString(srcFields["gridKey"]);

							appendError(results);
						}
						else
							appendSuccess(results);
					}
				}
			}
		}

		public override void putHandler()
		{
			EDI append = new EDI(EDI.ImportType.ItemRateSheet, this.companyKey, this.userKey);
			ASObject header = new ASObject();
			ASObject result = new ASObject();
			ASObject results = new ASObject();
			long itemRateSheetKey = 0;

			// This method mirrors postHandler except for the true passed to ProcessData and the
			// "itemRateSheetKey" name passed to responseErrors.
			if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
			{
				results.Clear();
				results.Add("error", responseErrors(Convert.ToInt32("-900"), "adminItemRateSheet"));
				appendError(results);
				setupResponse(this.context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
			}
			else
			{
				if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
				{
					results.Clear();
					results.Add("error", responseErrors(Convert.ToInt32("-901"), "adminItemRateSheet"));
					appendError(results);
					setupResponse(this.context, StatusCodes.BAD_REQUEST, 0, "application/json");
				}
				else
				{
					foreach (ASObject srcFields in (IEnumerable)parms["array"])
					{
						results.Clear();
						result.Clear();
						header.Clear();
						itemRateSheetKey = 0;

						this.addRateSheetFields(header, srcFields);
						append.parentChildMode = true;
						result = append.ProcessData(header, true);
						
						if (result["data"] != null)
							itemRateSheetKey = u.OverrideBlank(((ASObject)result["data"])["itemRateSheetKey"], 0, "");

						if (itemRateSheetKey > 0)
							results.Add("itemRateSheetKey", Encrypt(Convert.ToString(itemRateSheetKey)));

						if (result.ContainsKey("errors"))
							results.Add("error", responseErrors(result, "itemRateSheetKey", StatusCodes.BAD_REQUEST));
						else
							results.Add("data", srcFields);

						if (result.ContainsKey("errors"))
						{
							if (u.OverrideBlank(srcFields["gridKey"]).Length > 0)
								gridKey = Convert.ToString(srcFields["gridKey"]);

							appendError(results);
						}
						else
							appendSuccess(results);
					}
				}
			}
		}

		/// <summary>
		/// Expects "header" and "lines" DataTables in data. It fills one object from the header
		/// row's fields and attaches the whole lines table as a list.
		/// </summary>
		private ASObject generateItemRateSheetResponse(ASObject data)
		{
			ASObject resultData = new ASObject();
			ArrayList lines = new ArrayList();
			ASObject resultSet2 = new ASObject();

			DataTable data1 = (DataTable)data["header"];

			foreach (DataRow dr in data1.Rows)
			{
				resultData.Add("itemRateSheetKey", Encrypt(Convert.ToString(dr["ItemRateSheetKey"])));
				resultData.Add("rateSheetName", u.OverrideBlank(dr["RateSheetName"]));
				resultData.Add("active", u.OverrideBlank(dr["Active"]));
				resultData.Add("lastModified", u.OverrideBlank(dr["LastModified"]));

				DataTable data2 = (DataTable)data["lines"];
				resultData.Add("lines", getArrayListFromDataTable(data2));

			}
			return resultData;
		}

		/// <summary>
		/// Maps the API's camelCase names onto column names in dest; isImport is set first on every
		/// header.
		/// </summary>
		private void addRateSheetFields(ASObject dest, ASObject src)
		{
			dest["isImport"] = this.isImport;
			ArrayList detailRows = new ArrayList();
			ASObject detailRow = new ASObject();

			addField(dest, src, "RateSheetName", "rateSheetName");
			addField(dest, src, "Active", "active");

			if (src.ContainsKey("details"))
			{
				// Each detail gets a decreasing counter that is passed to addField for
				// ItemRateSheetDetailKey. For example, three details yield -1, -2 and -3.
				int idCounter = 0;
				foreach (ASObject detail in (IEnumerable)src["details"])
				{
					// The parent's importMap is copied into each detail before that detail's
					// fields are mapped.
					if (src.ContainsKey("importMap"))
						detail["importMap"] = src["importMap"];

					detailRow = new ASObject();
					idCounter--;

					addField(detailRow, detail, "ItemRateSheetDetailKey", "itemRateSheetDetailKey", false, idCounter);
					addField(detailRow, detail, "ChildGridKey", "childGridKey");
					addField(detailRow, detail, "ItemKey", "itemID");
					addField(detailRow, detail, "Markup", "markup");
					addField(detailRow, detail, "UnitRate", "unitRate");

					detailRows.Add(detailRow);
				}

				// A details array is added only when the source has details, so a header without
				// them has no details key.
				dest.Add("details", detailRows.ToArray());
			}
		}
	}
}
