/*
 * Serves the HTTP verbs for print items, using the company and user keys, request, error list and
 * data store inherited from APIBase. GET returns one item when an encrypted printItemKey is given,
 * or otherwise all items of ItemType 1 for the company. DELETE runs only when the AllowAPIDeletes
 * setting is on, and removes one item by sending a deletion list through Item.updateItem. POST and
 * PUT take a batch of 1 to 100 entries. They map each entry with addPrintItemFields, pass it to
 * EDI.ProcessData, and append a success or error for each entry.
 */
using System;
using System.Collections;
using System.Data;
using System.Linq;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.Purchasing;

namespace WJAPI.API
{
	public class PrintItems : APIBase
	{
		/// <summary>
		/// Stores the route path for the base class; no other state is set here.
		/// </summary>
		public PrintItems(string path)
		{
			this.path = path;
		}

		public override void deleteHandler()
		{
			// A missing or unparsable setting falls back to false, so deletes stay off unless the
			// setting is explicitly enabled.
			bool allowDeletes = Convert.ToBoolean(this.u.convertBoolean(this.u.GetAppSetting("AllowAPIDeletes"), false));
			if (!allowDeletes)
			{
				this.responseInvalid();
				return;
			}
			Item item = new Item();
			RemoteObjectRequest remoteObjectRequest = new RemoteObjectRequest(this.companyKey, this.userKey);
			ASObject aSObject = new ASObject();
			try
			{
				if (this.request.QueryString.HasKeys())
				{
					// A missing or empty key records error code -504 instead of throwing, and
					// nothing is deleted.
					if ((this.request.QueryString["printItemKey"] == null) || (this.request.QueryString["printItemKey"].Length <= 0))
					{
						this.errors.Add("-504");
					}
					else
					{
						DataManager dataManager = new DataManager();
						ArrayList arrayList = new ArrayList();
						ASObject deleteParms = new ASObject();
						// The client sends the key in its encrypted form, so it is decrypted
						// before it becomes the only row in the deleted-items list.
						deleteParms["ItemKey"] = APIBase.Decrypt(this.request.QueryString["printItemKey"]);
						arrayList.Add(deleteParms);
						dataManager.deletedItems = arrayList.ToArray();
						// The delete travels as an update whose "lines" payload is a DataManager
						// carrying just that one deleted row.
						remoteObjectRequest.clearParams();
						remoteObjectRequest.addParam("lines", dataManager.toASObject());
						item.updateItem(remoteObjectRequest);
						aSObject.Add("message", "Print Item Deleted.");
						this.appendSuccess(aSObject);
					}
				}
				else
				{
					this.errors.Add("-504");
				}
			}
			catch (Exception ex)
			{
				// Any failure, including a key that will not decrypt, is reported as error 500
				// while the HTTP status stays OK.
				this.appendError("Unknown error: " + ex.Message, "", 500L, APIBase.StatusCodes.OK);
			}
		}

		public override void getHandler()
		{
			RemoteObjectRequest remoteObjectRequest = new RemoteObjectRequest(this.companyKey, this.userKey);
			long printItemKey = 0L;
			Item item = new Item();
			DataTable dataTable = new DataTable();
			try
			{
				if (this.request.QueryString.HasKeys() && this.request.QueryString["printItemKey"] != null)
				{
					if (this.request.QueryString["printItemKey"] != null)
					{
						if (this.request.QueryString["printItemKey"].Length > 0)
						{
							// Convert.ToInt64 throws if the decrypted text is not numeric, and the
							// catch below reports it as an unknown error.
							printItemKey = Convert.ToInt64(APIBase.Decrypt(this.request.QueryString["printItemKey"]));
							remoteObjectRequest.clearParams();
							remoteObjectRequest.addParam("ItemKey", printItemKey);
							ASObject itemData = item.getData(remoteObjectRequest);
							// A single-item lookup returns its rows under data.table, while the
							// list call below uses data.list.
							dataTable = (DataTable)((ASObject)itemData["data"])["table"];
						}
						else
						{
							// With an empty key the table stays the blank one created above, so
							// printItems is built from no rows.
							this.errors.Add("-504");
						}
					}
				}
				else
				{
					remoteObjectRequest.clearParams();
					// Without a key, the list is limited to ItemType 1 items of the caller's
					// company.
					remoteObjectRequest.addParam("ItemType", 1);
					remoteObjectRequest.addParam("CompanyKey", this.companyKey);
					ASObject itemList = item.loadItems(remoteObjectRequest);
					dataTable = (DataTable)((ASObject)itemList["data"])["list"];
				}
				// A blank or absent isZap counts as 0, and only exactly 1 wraps the rows: isZap=1
				// gives printItems = [[row, row]], anything else gives [row, row].
				if (Convert.ToInt64(this.u.OverrideBlank(this.request.QueryString["isZap"], 0L, "")) == 1L)
				{
					ArrayList arrayList = new ArrayList();
					arrayList.Add(this.getArrayListFromDataTable(dataTable, null, null));
					this.data.Add("printItems", arrayList);
				}
				else
				{
					this.data.Add("printItems", this.getArrayListFromDataTable(dataTable, null, null));
				}
			}
			catch (Exception ex)
			{
				this.appendError("Unknown error: " + ex.Message, "", 500L, APIBase.StatusCodes.OK);
			}
		}

		public override void postHandler()
		{
			EDI edi = new EDI(EDI.ImportType.PrintItems, this.companyKey, this.userKey);
			ASObject result = new ASObject();
			ASObject results = new ASObject();
			ASObject importData = new ASObject();
			// More than 100 entries is rejected with code -500 and a 429 status, before any entry
			// is processed; exactly 100 is accepted.
			if (Convert.ToBoolean(((dynamic)this.parms["array"]).Length > 100))
			{
				result.Clear();
				result.Add("error", this.responseErrors(Convert.ToInt32("-500"), "printItems", APIBase.StatusCodes.OK));
				this.appendError(result);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
				return;
			}
			// An empty array gets code -501 and a 400 status.
			if (Convert.ToBoolean(((dynamic)this.parms["array"]).Length == 0))
			{
				result.Clear();
				result.Add("error", this.responseErrors(Convert.ToInt32("-501"), "printItems", APIBase.StatusCodes.OK));
				this.appendError(result);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
				return;
			}
			// Each entry is processed on its own, so earlier successes stay in the response even
			// when a later entry fails.
			foreach (ASObject item in (IEnumerable)this.parms["array"])
			{
				result = new ASObject();
				results = new ASObject();
				importData = new ASObject();
				addPrintItemFields(importData, item);
				// The false argument is the only difference from putHandler, which passes true.
				results = edi.ProcessData(importData, false);
				if (results.ContainsKey("ItemKey"))
				{
					// The new key is encrypted into the same form that the GET and DELETE query
					// strings accept.
					result.Add("printItemKey", APIBase.Encrypt(Convert.ToString((results["ItemKey"]))));
				}
				if (results.Contains("errors"))
				{
					ASObject error = new ASObject();
					// The inherited gridKey field is only overwritten when this entry has a
					// non-blank gridKey. It is never cleared between entries, so an entry without
					// one keeps the previous entry's value.
					if (u.OverrideBlank(item["gridKey"]).Length > 0)
					{
						gridKey = Convert.ToString((item["gridKey"]));
					}
					error.Add("error", this.responseErrors(results, "printItems", APIBase.StatusCodes.BAD_REQUEST));
					this.appendError(error);
				}
				else
				{
					// A success echoes the submitted entry back beside its encrypted key.
					result.Add("data", item);
					this.appendSuccess(result);
				}
			}

		}

		public override void putHandler()
		{
			EDI edi = new EDI(EDI.ImportType.PrintItems, this.companyKey, this.userKey);
			ASObject result = new ASObject();
			ASObject results = new ASObject();
			ASObject importData = new ASObject();
			// The size limits match postHandler: more than 100 gives 429 and -500, and none gives
			// 400 and -501.
			if (Convert.ToBoolean(((dynamic)this.parms["array"]).Length > 100))
			{
				result.Clear();
				result.Add("error", this.responseErrors(Convert.ToInt32("-500"), "printItems", APIBase.StatusCodes.OK));
				this.appendError(result);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
				return;
			}
			if (Convert.ToBoolean(((dynamic)this.parms["array"]).Length == 0))
			{
				result.Clear();
				result.Add("error", this.responseErrors(Convert.ToInt32("-501"), "printItems", APIBase.StatusCodes.OK));
				this.appendError(result);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json");
				return;
			}
			foreach (ASObject item in (IEnumerable)this.parms["array"])
			{
				result = new ASObject();
				results = new ASObject();
				importData = new ASObject();
				addPrintItemFields(importData, item);
				// The true argument here is the only difference from postHandler.
				results = edi.ProcessData(importData, true);
				if (results.ContainsKey("ItemKey"))
				{
					result.Add("printItemKey", APIBase.Encrypt(Convert.ToString ((results["ItemKey"]))));
				}
				if (results.Contains("errors"))
				{
					ASObject error = new ASObject();
					if (u.OverrideBlank(item["gridKey"]).Length > 0)
					{
						// As in postHandler, gridKey keeps its last non-blank value across
						// entries.
						gridKey = Convert.ToString((item["gridKey"]));
					}
					error.Add("error", this.responseErrors(results, "printItems", APIBase.StatusCodes.BAD_REQUEST));
					this.appendError(error);
				}
				else
				{
					result.Add("data", item);
					this.appendSuccess(result);
				}
			}
		}

		/// <summary>
		/// Copies the handler's isImport flag, then maps each camelCase request field onto its
		/// PascalCase import column. WorkTypeKey, ExpenseAccountKey and SalesAccountKey are read
		/// from names without the Key suffix.
		/// </summary>
		private void addPrintItemFields(ASObject dest, object src)
		{
			dest["isImport"] = this.isImport;
			this.addField(dest, (ASObject)src, "DepartmentKey", "departmentKey", false, null);
			this.addField(dest, (ASObject)src, "ItemID", "itemID", false, null);
			this.addField(dest, (ASObject)src, "ItemName", "itemName", false, null);
			this.addField(dest, (ASObject)src, "UnitRate", "unitRate", false, null);
			this.addField(dest, (ASObject)src, "Markup", "markup", false, null);
			this.addField(dest, (ASObject)src, "StandardDescription", "standardDescription", false, null);
			this.addField(dest, (ASObject)src, "WorkTypeKey", "workType", false, null);
			this.addField(dest, (ASObject)src, "ExpenseAccountKey", "expenseAccount", false, null);
			this.addField(dest, (ASObject)src, "SalesAccountKey", "salesAccount", false, null);
			this.addField(dest, (ASObject)src, "Taxable", "taxable", false, null);
			this.addField(dest, (ASObject)src, "Taxable2", "taxable2", false, null);
			this.addField(dest, (ASObject)src, "Active", "active", false, null);
			this.addField(dest, (ASObject)src, "AvalaraTaxCodeKey", "avalaraTaxCodeKey", false, null);
			// ItemKey, CompanyKey and ClassKey are the only fields passed true as the fifth
			// argument of addField.
			this.addField(dest, (ASObject)src, "ItemKey", "itemKey", true, null);
			this.addField(dest, (ASObject)src, "CompanyKey", "companyKey", true, null);
			this.addField(dest, (ASObject)src, "ItemType", "itemType", false, null);
			this.addField(dest, (ASObject)src, "UnitCost", "unitCost", false, null);
			this.addField(dest, (ASObject)src, "UnitDescription", "unitDescription", false, null);
			this.addField(dest, (ASObject)src, "ClassKey", "classKey", true, null);
			this.addField(dest, (ASObject)src, "QuantityOnHand", "quantityOnHand", false, null);
			this.addField(dest, (ASObject)src, "UseUnitRate", "useUnitRate", false, null);
			this.addField(dest, (ASObject)src, "CalcAsArea", "calcAsArea", false, null);
			this.addField(dest, (ASObject)src, "ConversionMultiplier", "conversionMultiplier", false, null);
			this.addField(dest, (ASObject)src, "MinAmount", "minAmount", false, null);
			this.addField(dest, (ASObject)src, "UseDescription", "useDescription", false, null);
		}
	}
}
