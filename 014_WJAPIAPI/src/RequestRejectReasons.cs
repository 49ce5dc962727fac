/*
 * Exposes request reject reasons through the API base class by overriding its delete, get, post
 * and put handlers. A delete decrypts one key from the query string and passes it as a deleted
 * item to the project module's update call, and a get loads the list and returns it under
 * "requestRejectReason". A post or put maps each incoming item through
 * addRequestRejectReasonFields, runs it through an EDI import, and appends a success or error
 * entry for that item. Results build up in base members such as data, errors, appendSuccess and
 * appendError.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using com.TheSilentGroup.Fluorine;
using MELVOTRO;
using MELVOTRO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.Project;

namespace WJAPI.API
{
	//---------------------------------------------------------------------------
	public class RequestRejectReasons : APIBase
	{
		//---------------------------------------------------------------------------
		public RequestRejectReasons(string path)
		{
			this.path = path;
		}
		//---------------------------------------------------------------------------
		public override void deleteHandler()
		{
			// /RequestRejectReasons?rejectReasonKey
			if (!Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false)))
			{
				// When the AllowAPIDeletes setting is missing or not true, convertBoolean falls
				// back to false, so the delete is refused before any object is touched.
				responseInvalid();
				return;
			}

			MELVOTRO.Modules.Admin.Project.RequestRejectReason rrcObj = new MELVOTRO.Modules.Admin.Project.RequestRejectReason();
			GALTEVIO.Framework.RemoteObjectRequest robj = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            ASObject returnObj = new ASObject();
			try
			{
				if (request.QueryString.HasKeys())
				{
					if (request.QueryString["rejectReasonKey"] != null)
					{
						// A missing query string, a missing key and an empty key all end in the
						// same "-504" error code, and no success entry is added.
						if (request.QueryString["rejectReasonKey"].Length > 0)
						{
                            GALTEVIO.Framework.DataManager dman = new GALTEVIO.Framework.DataManager();
							ArrayList theList = new ArrayList();
                            ASObject locData = new ASObject();
							// The key arrives encrypted; Decrypt turns it back into the stored
							// key, the reverse of the Encrypt applied to keys returned by post and
							// put.
							locData["RequestRejectReasonKey"] = Decrypt(request.QueryString["rejectReasonKey"]);
							theList.Add(locData);
							// There is no separate delete call: the item is listed in deletedItems
							// of a DataManager, which is serialized into the "lines" parameter of
							// the general update.
							dman.deletedItems = theList.ToArray();

							// Clearing first means "lines" is the only parameter sent with this
							// update.
							robj.clearParams();
							robj.addParam("lines", dman.toASObject());
							rrcObj.updateRequestRejectReasons(robj);

							returnObj.Add("message", "Reject Reason Deleted.");
							appendSuccess(returnObj);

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
				// Exceptions from decryption or the update are caught and reported as an error
				// message rather than thrown to the caller.
				appendError("Unknown error: " + ex.Message);
			}
			finally
			{
			}
		}
		//---------------------------------------------------------------------------
		public override void getHandler()
		{
			GALTEVIO.Framework.RemoteObjectRequest robj = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            DataTable theData;
            MELVOTRO.Modules.Admin.Project.RequestRejectReason rrcObj = new MELVOTRO.Modules.Admin.Project.RequestRejectReason();
			string topField = "requestRejectReason";            

			try
			{
				robj.clearParams();
                ASObject returnObj = rrcObj.loadRequestRejectReasons(robj);
                // The load result must hold a "data" object whose "list" entry is a DataTable;
                // otherwise the casts throw and the catch below reports the error.
                theData = (DataTable)((ASObject)returnObj["data"])["list"];

				// When isZap is 1, the row list is wrapped in one more ArrayList, so the response
				// holds a one-element array containing the list. A missing or blank isZap counts
				// as 0, and the list is returned directly.
				if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
				{
					ArrayList theObject = new ArrayList();
					theObject.Add(getArrayListFromDataTable(theData));

					data.Add(topField, theObject);
				}
				else
					data.Add(topField, getArrayListFromDataTable(theData));
			}
			catch (Exception ex)
			{
				appendError("Unknown error: " + ex.Message);
			}
            finally
            {
            }
		}
		//---------------------------------------------------------------------------
		public override void postHandler()
		{
			MELVOTRO.Framework.CommonObjects.EDI edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.RequestRejectReason, companyKey, userKey);
			ASObject singleObj = new ASObject();
			ASObject returnObj = new ASObject();
			ASObject tObj = new ASObject();

			// More than 100 items gives error -500 with TOO_MANY_REQUESTS, and an empty array
			// gives -501 with BAD_REQUEST. In both cases no item is processed. For example, 101
			// items reject the whole batch, while exactly 100 pass.
			if (Convert.ToBoolean(((dynamic)((ASObject)parms)["array"]).Length > 100))
			{
				singleObj.Clear();
				singleObj.Add("error", responseErrors(Convert.ToInt32("-500"), "requestRejectReason"));
				appendError(singleObj);
				WJAPI.API.APIBase.setupResponse(context, WJAPI.API.APIBase.StatusCodes.TOO_MANY_REQUESTS);
				return;
			}
			if (Convert.ToBoolean(((dynamic)((ASObject)parms)["array"]).Length == 0))
			{
				singleObj.Clear();
				singleObj.Add("error", responseErrors(Convert.ToInt32("-501"), "requestRejectReason"));
				appendError(singleObj);
				WJAPI.API.APIBase.setupResponse(context, WJAPI.API.APIBase.StatusCodes.BAD_REQUEST);
				return;
			}
			// Items are processed one by one, so a failing item adds an error entry while the rest
			// can still succeed, and the response can mix both kinds.
			foreach (ASObject reqRejectObj in (IEnumerable)((ASObject)parms)["array"])
			{
				singleObj = new ASObject();
				returnObj = new ASObject();
				tObj = new ASObject();

				addRequestRejectReasonFields(tObj, reqRejectObj);
				returnObj = edi.ProcessData(tObj, false);

				if (returnObj.ContainsKey("errors"))
				{
					ASObject errObj = new ASObject();

					// The failing item's gridKey is stored in the shared gridKey field before
					// responseErrors runs, linking the error to the caller's row. If the item has
					// no gridKey, the earlier value stays.
					if (u.OverrideBlank(reqRejectObj["gridKey"]).Length > 0)
						gridKey = Convert.ToString(reqRejectObj["gridKey"]);

					errObj.Add("error", responseErrors(returnObj, "requestRejectReason", WJAPI.API.APIBase.StatusCodes.BAD_REQUEST));
					appendError(errObj);
				}
				else
				{
					// The saved key is returned encrypted, and the submitted item is echoed under
					// "data".
					if (returnObj.ContainsKey("RequestRejectReasonKey"))
						singleObj.Add("requestRejectReasonKey", Encrypt(Convert.ToString(returnObj["RequestRejectReasonKey"])));

					singleObj.Add("data", reqRejectObj);
					appendSuccess(singleObj);
					
				}
			}
		}
		//---------------------------------------------------------------------------
		public override void putHandler()
		{
			// The body matches postHandler line for line, with the same limits and per-item
			// handling. Nothing here tells creating apart from updating.
			MELVOTRO.Framework.CommonObjects.EDI edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.RequestRejectReason, companyKey, userKey);
			ASObject singleObj = new ASObject();
			ASObject returnObj = new ASObject();
			ASObject tObj = new ASObject();

			if (Convert.ToBoolean(((dynamic)((ASObject)parms)["array"]).Length > 100))
			{
				singleObj.Clear();
				singleObj.Add("error", responseErrors(Convert.ToInt32("-500"), "requestRejectReason"));
				appendError(singleObj);
				WJAPI.API.APIBase.setupResponse(context, WJAPI.API.APIBase.StatusCodes.TOO_MANY_REQUESTS);
				return;
			}
			if (Convert.ToBoolean(((dynamic)((ASObject)parms)["array"]).Length == 0))
			{
				singleObj.Clear();
				singleObj.Add("error", responseErrors(Convert.ToInt32("-501"), "requestRejectReason"));
				appendError(singleObj);
				WJAPI.API.APIBase.setupResponse(context, WJAPI.API.APIBase.StatusCodes.BAD_REQUEST);
				return;
			}
			foreach (ASObject reqRejectObj in (IEnumerable)((ASObject)parms)["array"])
			{
				singleObj = new ASObject();
				returnObj = new ASObject();
				tObj = new ASObject();

				addRequestRejectReasonFields(tObj, reqRejectObj);
				returnObj = edi.ProcessData(tObj, false);

				if (returnObj.ContainsKey("errors"))
				{
					ASObject errObj = new ASObject();

					if (u.OverrideBlank(reqRejectObj["gridKey"]).Length > 0)
						gridKey = Convert.ToString(reqRejectObj["gridKey"]);

					errObj.Add("error", responseErrors(returnObj, "requestRejectReason", WJAPI.API.APIBase.StatusCodes.BAD_REQUEST));
					appendError(errObj);
				}
				else
				{
					if (returnObj.ContainsKey("RequestRejectReasonKey"))
						singleObj.Add("requestRejectReasonKey", Encrypt(Convert.ToString(returnObj["RequestRejectReasonKey"])));

					singleObj.Add("data", reqRejectObj);
					appendSuccess(singleObj);
					
				}
			}
		}
		//---------------------------------------------------------------------------
		private void addRequestRejectReasonFields(ASObject dest, ASObject src)
		{
			// isImport is copied from the base member onto every item. Then each addField call
			// pairs a stored field name with its camelCase request name.
			dest["isImport"] = isImport;

			addField(dest, src, "ReasonName", "reasonName");
			addField(dest, src, "Description", "description");
			addField(dest, src, "Active", "active"); 
		}
	}
}
