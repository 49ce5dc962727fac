/*
 * Serves billing items (work types) through the API's DELETE, GET, POST and PUT handlers. GET
 * decrypts a workTypeKey from the query string, loads the record through BillingItem.getData and
 * returns a camelCase copy with its key fields encrypted. POST and PUT take an array of up to 100
 * items and map each through addBillingItemFields into an EDI import. They then record one success
 * or error per item. DELETE runs only when the AllowAPIDeletes setting is true, and it sends the
 * decrypted key to updateBillingItems as a deleted line.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections;
using com.TheSilentGroup.Fluorine;
namespace WJAPI.API
{
	public class BillingItems : APIBase
	{
		#region Constructor
		public BillingItems(string path)
		{
			this.path = path;
		}
		#endregion

		#region Delete
		public override void deleteHandler()
		{
			// The setting passes through u.convertBoolean with false as its second argument. A
			// false result ends the request through responseInvalid before any object is built.
			bool APIDelete = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
			if(!(APIDelete))
			{
				responseInvalid();
				return;
			}
			MELVOTRO.Modules.Admin.Billing.BillingItem billingItem = new MELVOTRO.Modules.Admin.Billing.BillingItem();
			GALTEVIO.Framework.RemoteObjectRequest ror = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
			ASObject results = new ASObject();
			try
			{
				// No query string, no workTypeKey, or an empty workTypeKey each add the same -504
				// code to errors rather than throwing.
				if(request.QueryString.HasKeys())
				{
					if(request.QueryString["workTypeKey"] != null){
						if(request.QueryString["workTypeKey"].Length>0){
							var workTypeKey = Decrypt(request.QueryString["workTypeKey"]);
							GALTEVIO.Framework.DataManager dm = new GALTEVIO.Framework.DataManager();
							ArrayList deletedItems = new ArrayList();
							// The delete is sent as an update: a DataManager holds one
							// deletedItems entry carrying only WorkTypeKey, and it goes to
							// updateBillingItems as the "lines" parameter.
							ASObject t = new ASObject();
							t["WorkTypeKey"] = workTypeKey;
							deletedItems.Add(t);
							dm.deletedItems = deletedItems.ToArray();
							ror.clearParams();
							ror.addParam("lines", dm.toASObject());
							billingItem.updateBillingItems(ror);
							results.Add("message", "Billing Item Deleted.");
							appendSuccess(results);
						}
						else{
							errors.Add("-504");
						}
					}
					else
					{
						errors.Add("-504");
					}
				}
				else{
					errors.Add("-504");
				}
			}
			catch (Exception e)
			{
				// Any exception, including a failed Decrypt, becomes a 500 response with the
				// exception message appended to "Unknown error: ".
				appendError("Unknown error: "+e.Message, "", 500);
			}
			finally
			{
			}
		}
		#endregion

		#region Get
		public override void getHandler()
		{
			ASObject get;
			MELVOTRO.Modules.Admin.Billing.BillingItem billingItem = new MELVOTRO.Modules.Admin.Billing.BillingItem();
			long workTypeKey = 0;
			GALTEVIO.Framework.RemoteObjectRequest ror = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
			try
			{
				if(request.QueryString.HasKeys())
				{
					// OverrideBlank lets a missing key count as length zero. In that case, or with
					// no query string, the handler adds nothing to data and appends no error.
					if(u.OverrideBlank(request.QueryString["workTypeKey"]).Length>0)
					{
						// A decrypted value that is not numeric makes ToInt64 throw, which the
						// catch below turns into a 500.
						workTypeKey = Convert.ToInt64(Decrypt(request.QueryString["workTypeKey"]));

						//create get item request
						ror.clearParams();
						ror.addParam("workTypeKey", workTypeKey);

						//get item
						get = billingItem.getData(ror);

						// On access denial the returned object is cleared and reused to carry the
						// -905 error. The handler returns before data gets a billingItem entry.
						if(billingItem.accessDenied)
						{
							get.Clear();
							get.Add("error", responseErrors(Convert.ToInt32("-905"), "billingItems"));
							appendError(get);
							return;
						}

						// The record sits under "data" in getData's result, and
						// generateBillingItemResponse then reads "billingItem" from that.
						data.Add("billingItem", generateBillingItemResponse((ASObject)get["data"]));

					}
				}
			}
			catch(Exception e)
			{
				appendError("Unknown error: "+e.Message, "", 500);
			}
		}
		#endregion

		#region Post
		public override void postHandler()
		{
			MELVOTRO.Framework.CommonObjects.EDI import = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.API,companyKey,userKey);
			ASObject importData = new ASObject();
			ASObject results = new ASObject();
			ASObject result = new ASObject();
			// The size check runs before the empty check. An array of 101 items gets -900 with 429
			// Too Many Requests, and none of its items are imported.
			if(Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
			{
				result.Clear();
				result.Add("error", responseErrors(Convert.ToInt32("-900"), "billingItems"));
				appendError(result);
				APIBase.setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
				return;
			}
			// An empty array gets -901 with 400 Bad Request.
			if(Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
			{
				result.Clear();
				result.Add("error", responseErrors(Convert.ToInt32("-901"), "billingItems"));
				appendError(result);
				APIBase.setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
				return;
			}
			// Items are processed one at a time. A failing item does not stop the rest, so the
			// response holds one entry per item, in order.
			foreach(ASObject item in (IEnumerable)parms["array"])
			{
				result = new ASObject();
				results = new ASObject();
				importData = new ASObject();
				addBillingItemFields(importData, item);
				results = import.ProcessData(importData);
				// The key that the import returns is encrypted before it goes back to the caller.
				if(results.ContainsKey("workTypeKey"))
				{
					result.Add("workTypeKey", Encrypt(Convert.ToString(results["workTypeKey"])));
				}
				if(results.ContainsKey("errors")) 
				{
					//Send the supplied gridKey or the origional gridKey
					if(u.OverrideBlank(item["gridKey"]).Length>0){
						// gridKey is a shared field, so an item without its own gridKey reports
						// whatever value an earlier item left there.
						gridKey = Convert.ToString(item["gridKey"]);
					}
					result.Add("error", responseErrors(results, "billingItems", StatusCodes.BAD_REQUEST));
					appendError(result);
				}
				else
				{
					// On success the request item is echoed back as it was sent, not the stored
					// record.
					result.Add("data", item);
					appendSuccess(result);
				}
			}
		}
		#endregion

		#region PUT

		public override void putHandler()
		{
			MELVOTRO.Framework.CommonObjects.EDI import = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.API,companyKey,userKey);
			ASObject importData = new ASObject();
			ASObject results = new ASObject();
			ASObject result = new ASObject();
			// Uses the same batch limits and status codes as postHandler.
			if(Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
			{
				result.Clear();
				result.Add("error", responseErrors(Convert.ToInt32("-900"), "billingItems"));
				appendError(result);
				APIBase.setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
				return;
			}
			if(Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
			{
				result.Clear();
				result.Add("error", responseErrors(Convert.ToInt32("-901"), "billingItems"));
				appendError(result);
				APIBase.setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
				return;
			}
			foreach(ASObject item in (IEnumerable)parms["array"])
			{
				result = new ASObject();
				results = new ASObject();
				importData = new ASObject();
				// ItemKey is copied only when supplied, so an item with a blank itemKey reaches
				// the import without that field.
				if(u.OverrideBlank(item["itemKey"]).Length>0)
				{
					addField(importData, item, "ItemKey", "itemKey", true);
				}
				addBillingItemFields(importData, item);
				// Unlike postHandler, this call passes true as ProcessData's second argument.
				results = import.ProcessData(importData, true);
				if(results.ContainsKey("workTypeKey"))
				{
					result.Add("workTypeKey", Encrypt(Convert.ToString(results["workTypeKey"])));
				}
				if(results.ContainsKey("errors"))
				{
					//Send the supplied gridKey or the origional gridKey
					if(u.OverrideBlank(item["gridKey"]).Length>0){
						gridKey = Convert.ToString(item["gridKey"]);
					}
					result.Add("error", responseErrors(results, "billingItems", StatusCodes.BAD_REQUEST));
					appendError(result);
				}
				else
				{
					result.Add("data", item);
					appendSuccess(result);
				}
			}
		}
		#endregion

		#region Common Methods
		/// <summary>
		/// Maps request names to import field names, and some of them change meaning. For example,
		/// glAccountNumber fills GLAccountKey, departmentID fills DepartmentKey and classID fills
		/// ClassKey. isImport is set on every call.
		/// </summary>
		private void addBillingItemFields(ASObject billingItemData, ASObject item){
			billingItemData["isImport"] =  isImport;
			addField(billingItemData, item, "WorkTypeID", "workTypeID");
			addField(billingItemData, item, "WorkTypeName", "workTypeName");
			addField(billingItemData, item, "StandardPrice", "standardPrice");
			addField(billingItemData, item, "Description", "description");
			addField(billingItemData, item, "GLAccountKey", "glAccountNumber");
			addField(billingItemData, item, "DisplayOrder", "displayOrder");
			addField(billingItemData, item, "DepartmentKey", "departmentID");
			addField(billingItemData, item, "Taxable", "taxable");
			addField(billingItemData, item, "Taxable2", "taxable2");
			addField(billingItemData, item, "Active", "active");
			addField(billingItemData, item, "ClassKey", "classID");
		}

		/// <summary>
		/// Reverses the mapping for GET. WorkTypeKey, GLAccountKey, ClassKey and DepartmentKey are
		/// encrypted, and every other field passes through OverrideBlank. If data has no ASObject
		/// under "billingItem", the cast throws and getHandler reports a 500.
		/// </summary>
		private ASObject generateBillingItemResponse(ASObject data){
			ASObject result = new ASObject();
			var billingItemData = (ASObject)data["billingItem"];
			result.Add("workTypeKey", Encrypt(Convert.ToString(billingItemData["WorkTypeKey"])));
			result.Add("workTypeID", u.OverrideBlank(billingItemData["WorkTypeID"]));
			result.Add("workTypeName", u.OverrideBlank(billingItemData["WorkTypeName"]));
			result.Add("description", u.OverrideBlank(billingItemData["Description"]));
			result.Add("standardPrice", u.OverrideBlank(billingItemData["StandardPrice"]));
			result.Add("glAccountKey", Encrypt(u.OverrideBlank(billingItemData["GLAccountKey"])));
			result.Add("classKey", Encrypt(u.OverrideBlank(billingItemData["ClassKey"])));
			result.Add("active", u.OverrideBlank(billingItemData["Active"]));
			result.Add("taxable", u.OverrideBlank(billingItemData["Taxable"]));
			result.Add("taxable2", u.OverrideBlank(billingItemData["Taxable2"]));
			result.Add("departmentKey", Encrypt(u.OverrideBlank(billingItemData["DepartmentKey"])));
			result.Add("accountNumber", u.OverrideBlank(billingItemData["AccountNumber"]));
			result.Add("classID", u.OverrideBlank(billingItemData["ClassID"]));
			return result;
		}
		#endregion
	}
}
