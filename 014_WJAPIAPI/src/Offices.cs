/*
 * Exposes office records through request handlers: GET returns one office by its encrypted key or
 * lists every office of the company, POST and PUT pass each element of the request's "array"
 * through an EDI import, and DELETE sends each decrypted key to the office module as a deleted
 * line. Each batch handler rejects an array longer than 100 or an empty one before touching any
 * item, then appends one success or error entry per item, so a single request can report mixed
 * outcomes. The handlers share state held by the base class, such as companyKey, userKey, parms,
 * request and data.
 */
using System;
using System.Collections;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin.Company;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
	public class Offices : APIBase
	{
		public Offices(string path)
		{
			this.path = path;
		}

		public override void deleteHandler()
		{
			// Deletes stay disabled unless the AllowAPIDeletes setting converts to true, with
			// false passed as the fallback; when disabled the response is marked invalid and
			// nothing is deleted.
			bool allowDelete = System.Convert.ToBoolean(this.u.convertBoolean(this.u.GetAppSetting("AllowAPIDeletes"), false));
			if (!allowDelete)
			{
				this.responseInvalid();
				return;
			}
			MELVOTRO.Modules.Admin.Company.Office o = new MELVOTRO.Modules.Admin.Company.Office();
			RemoteObjectRequest ror = new RemoteObjectRequest(this.companyKey, this.userKey);
			ASObject result = new ASObject();
			// The over-100 check runs before the empty check, so a 101-item array gets -900 with
			// TOO_MANY_REQUESTS and an empty one gets -901 with BAD_REQUEST; both read Length
			// through dynamic, so the array value needs a Length member.
			if (System.Convert.ToBoolean(((dynamic)this.parms["array"]).Length > 100))
			{
				result.Clear();
				result.Add("error", this.responseErrors(System.Convert.ToInt32("-900"), "offices"));
				this.appendError(result);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
				return;
			}
			if (System.Convert.ToBoolean(((dynamic)this.parms["array"]).Length == 0))
			{
				result.Clear();
				result.Add("error", this.responseErrors(System.Convert.ToInt32("-901"), "offices"));
				this.appendError(result);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.BAD_REQUEST);
				return;
			}
			// Each item gets its own updateOffice call: a fresh DataManager whose deletedItems
			// holds one row keyed by the decrypted officeKey, sent as the "lines" parameter.
			// clearParams runs first so the previous item's lines are not resent.
			foreach (ASObject item in (IEnumerable)this.parms["array"])
			{
				DataManager dm = new DataManager();
				ArrayList arr = new ArrayList();
				ASObject row = new ASObject();
				row["OfficeKey"] = Decrypt(System.Convert.ToString(item["officeKey"]));
				arr.Add(row);
				dm.deletedItems = arr.ToArray();
				ror.clearParams();
				ror.addParam("lines", dm.toASObject());
				o.updateOffice(ror);
				// A new object per item keeps each success entry separate in the response.
				result = new ASObject();
				result.Add("message", "Office successfully Deleted.");
				this.appendSuccess(result);
			}
		}

		public override void getHandler()
		{
			GALTEVIO.Framework.RemoteObjectRequest ror = new GALTEVIO.Framework.RemoteObjectRequest(this.companyKey, this.userKey);
			long OfficeKey = 0;
			MELVOTRO.Modules.Admin.Company.Office O = new MELVOTRO.Modules.Admin.Company.Office();
			System.Data.DataTable dt = new System.Data.DataTable();
			try
			{
				// If the query string has no officeKey, all offices are loaded, even when other
				// keys such as isZap are present.
				if ((this.request.QueryString.HasKeys()) && (this.request.QueryString["officeKey"] != null))
				{
					// An officeKey that is present but empty records -504, and dt stays the new
					// empty table.
					if ((this.request.QueryString["officeKey"] != null))
					{
						if ((this.request.QueryString["officeKey"].Length > 0))
						{
							// A key that fails to decrypt or to parse as a long throws and reaches
							// the catch below as a 500 error.
							OfficeKey = System.Convert.ToInt64(APIBase.Decrypt(this.request.QueryString["officeKey"]));
							ror.clearParams();
							ror.addParam("OfficeKey", OfficeKey);
							ror.addParam("CompanyKey", this.companyKey);
							ASObject tmp = (ASObject)O.getData(ror);
							// The single-office lookup reads the rows from "table", while the
							// company-wide list below reads them from "list".
							dt = (System.Data.DataTable)((ASObject)tmp["data"])["table"];
						}
						else
						{
							this.errors.Add("-504");
						}
					}
				}
				else
				{
					ror.clearParams();
					ror.addParam("CompanyKey", this.companyKey);
					ASObject tmp = (ASObject)O.loadOffices(ror);
					dt = (System.Data.DataTable)((ASObject)tmp["data"])["list"];
				}
				// isZap defaults to 0; only the value 1 wraps the rows in a one-element list, so
				// three offices come back as [[o1, o2, o3]] rather than [o1, o2, o3].
				long temp = this.u.OverrideBlank(
				this.request.QueryString["isZap"], (long)0, "");
				if ((System.Convert.ToInt64(temp) == 1))
				{
					ArrayList tmp = new ArrayList();
					tmp.Add(this.getArrayListFromDataTable(dt));
					this.data.Add("office", tmp);
				}
				else
				{
					this.data.Add("office", this.getArrayListFromDataTable(dt));
				}
			}
			catch (Exception ex)
			{
				appendError("Unknown error: " + ex.Message, "", 500L);
			}
		}

		public override void postHandler()
		{
			EDI ediProc = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.WJ_WEBSERVICES_API, this.companyKey, this.userKey);
			ASObject dest = new ASObject();
			ASObject results = new ASObject();
			ASObject ediInput = new ASObject();
			// POST uses -500 for more than 100 items and -501 for an empty array.
			if (System.Convert.ToBoolean(((dynamic)this.parms["array"]).Length > 100))
			{
				dest.Clear();
				dest.Add("error", this.responseErrors(System.Convert.ToInt32("-500"), "offices"));
				this.appendError(dest);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
				return;
			}
			if (System.Convert.ToBoolean(((dynamic)this.parms["array"]).Length == 0))
			{
				dest.Clear();
				dest.Add("error", this.responseErrors(System.Convert.ToInt32("-501"), "offices"));
				this.appendError(dest);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.BAD_REQUEST);
				return;
			}
			foreach (ASObject row in (IEnumerable)this.parms["array"])
			{

				dest = new ASObject();
				results = new ASObject();
				ediInput = new ASObject();
				this.addOfficeFields(ediInput, row);
				// The second ProcessData argument is false here and true in putHandler; otherwise
				// the two handlers match.
				results = ediProc.ProcessData(ediInput, false);
				if ((results.ContainsKey("errors")))
				{
					ASObject errObj = new ASObject();
					// A non-empty gridKey on the failing row is stored on the instance before
					// responseErrors builds the error entry.
					if (((string)this.u.OverrideBlank(row["gridKey"])).Length > 0)
					{
						this.gridKey = System.Convert.ToString(row["gridKey"]);
					}
					errObj.Add("error", this.responseErrors(results, "offices", APIBase.StatusCodes.BAD_REQUEST));
					this.appendError(errObj);
				}
				else
				{
					if ((results.ContainsKey("OfficeKey")))
					{
						// The new key is encrypted with the same scheme that GET and DELETE
						// decrypt, and the entry echoes the row as sent.
						dest.Add("officeKey", APIBase.Encrypt(System.Convert.ToString(results["OfficeKey"])));
					}
					dest.Add("data", row);
					this.appendSuccess(dest);
				}
			}
		}
		/// <summary>
		/// Mirrors postHandler with the same limits and error codes, but calls ProcessData with
		/// true.
		/// </summary>
		public override void putHandler()
		{
			EDI ediProc = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.WJ_WEBSERVICES_API, this.companyKey, this.userKey);
			ASObject dest = new ASObject();
			ASObject results = new ASObject();
			ASObject ediInput = new ASObject();
			if (System.Convert.ToBoolean(((dynamic)this.parms["array"]).Length > 100))
			{
				dest.Clear();
				dest.Add("error", this.responseErrors(System.Convert.ToInt32("-500"), "offices"));
				this.appendError(dest);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
				return;
			}
			if (System.Convert.ToBoolean(((dynamic)this.parms["array"]).Length == 0))
			{
				dest.Clear();
				dest.Add("error", this.responseErrors(System.Convert.ToInt32("-501"), "offices"));
				this.appendError(dest);
				APIBase.setupResponse(this.context, APIBase.StatusCodes.BAD_REQUEST);
				return;
			}
			foreach (ASObject row in (IEnumerable)this.parms["array"])
			{

				dest = new ASObject();
				results = new ASObject();
				ediInput = new ASObject();
				this.addOfficeFields(ediInput, row);
				results = ediProc.ProcessData(ediInput, true);
				if ((results.ContainsKey("errors")))
				{
					ASObject errObj = new ASObject();
					if (((string)this.u.OverrideBlank(row["gridKey"])).Length > 0)
					{
						this.gridKey = System.Convert.ToString(row["gridKey"]);
					}
					errObj.Add("error", this.responseErrors(results, "offices", APIBase.StatusCodes.BAD_REQUEST));
					this.appendError(errObj);
				}
				else
				{
					if ((results.ContainsKey("OfficeKey")))
					{
						dest.Add("officeKey", APIBase.Encrypt(System.Convert.ToString(results["OfficeKey"])));
					}
					dest.Add("data", row);
					this.appendSuccess(dest);
				}
			}
		}
		/// <summary>
		/// Sets isImport, then pairs five PascalCase names with their camelCase counterparts
		/// through addField; src is cast to ASObject on every call, so any other type throws
		/// InvalidCastException.
		/// </summary>
		private void addOfficeFields(ASObject dest, object src)
		{
			dest["isImport"] = this.isImport;
			this.addField(dest, (ASObject)src, "OfficeID", "officeID", false);
			this.addField(dest, (ASObject)src, "OfficeName", "officeName", false);
			this.addField(dest, (ASObject)src, "ProjectNumPrefix", "projectNumPrefix", false);
			this.addField(dest, (ASObject)src, "NextProjectNum", "nextProjectNum", false);
			this.addField(dest, (ASObject)src, "Active", "active", false);
		}
	}
}
