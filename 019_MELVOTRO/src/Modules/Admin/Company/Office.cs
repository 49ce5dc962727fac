/*
 * Handles office setup requests for a company: reading one office, loading the office list with
 * display fields filled in, saving and deleting batches of office rows, and checking imported
 * office rows. Every public entry point first calls initRequest and returns the existing response
 * when that fails, and the list and save paths then check the adminsetup_globaloptionslists right.
 * Each stored procedure call begins with d.RemoveParameters, so it is sent only the parameters
 * added after it. The reschedule date is shown in local time by loadOffices and turned back into
 * UTC by updateOfficeLine, both using the office's TimeZoneIndex or, when that is blank, the
 * company's zone.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using MELVOTRO.Framework;
using MELVOTRO.Framework.Utility;


namespace MELVOTRO.Modules.Admin.Company
{
	public class Office : RemoteObjectHandler, IValidation
	{
		public ASObject getData(ASObject request)
		{
			if(!initRequest(request)) return response;

			d.RemoveParameters(); 
			d.AddParameter("@OfficeKey", u.OverrideBlank(parms["OfficeKey"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@OfficeID", u.OverrideBlank(parms["OfficeID"]), ParameterDir.Input);
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);	
			DataTable table = d.ExecuteDataTable("sptOfficeGet");
			addTable(table);
			return setResponse();
		}

		public ASObject loadOffices(ASObject request)
		{
			if(!initRequest(request)) return response;
			// Unlike getData, listing offices requires the adminsetup_globaloptionslists access
			// check.
			if (!checkAccess("", 0, "adminsetup_globaloptionslists")) return setResponseAccessDenied();
		    
			packageSetup(data, "", "", "ProjectNumStyle");

			// get default time zone from company
			long defaultTimeZone = (long)35; //eastern
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			// The company row supplies the fallback time zone; if no row comes back, the default
			// of 35 set above stays, and a null TimeZoneIndex also falls back to 35.
			DataRow drCo = d.ExecuteDataRow("sptCompanyGet");
			if(drCo != null)
			{
				defaultTimeZone = u.OverrideNull(drCo["TimeZoneIndex"], (long)35);
			}

			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@Active", -1, ParameterDir.Input, ParameterType.Long);
			DataTable table = d.ExecuteDataTable("sptOfficeGetList");

			foreach(DataRow dr in table.Rows)
			{
				// A null OfficeCulture becomes 0 and is skipped, so only rows with a positive
				// culture get a CultureName filled in from u.ci.
				if(Convert.ToInt32(u.OverrideNull(dr["OfficeCulture"], (long)0)) > 0)
				{
					int culture = Convert.ToInt32(dr["OfficeCulture"]);
					dr["CultureName"] = u.ci(culture).EnglishName;
				}

				// RescheduleProjects is shifted to the office's time zone, or to the company
				// default when the row's TimeZoneIndex is blank.
				u.RowToLocalTime(dr, "RescheduleProjects", u.OverrideBlank(dr["TimeZoneIndex"], defaultTimeZone,""));
			}

			data["defaultTimeZone"] = defaultTimeZone;

			addTable(table, "list");
			

			// webdav servers
			d.RemoveParameters(); 
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			DataTable servers = d.ExecuteDataTable("sptWebDavServerGetList");
			// The WebDAV server rows are packaged as a lookup list built from their Name and
			// WebDavServerKey columns and stored under data["servers"].
			data["servers"] = LookupUtils.packageLookupList(
				servers, 
				"Name", 
				"WebDavServerKey", 
				"", 
				"", 
				"", 
				false, 
				false, 
				((long)0), 
				"All",
				"",
				"",
				false,
				((long)0),
				"Is Blank"); 

			return setResponse();
		}

		public ASObject updateOffice(ASObject request)
		{
			if(!initRequest(request)) return response;
			if (!hasRight("adminsetup_globaloptionslists")) return setResponseAccessDenied();

			// The client's changed rows arrive under lines; updateDM is given the save and delete
			// callbacks below with OfficeKey as the key column, and its result is returned as
			// keyMap.
			DataManager dm = new DataManager((ASObject)parms["lines"]);	
			DataManager.UpdateMethodCall update = new DataManager.UpdateMethodCall(updateOfficeLine);
			response["keyMap"] = updateDM(dm, "lines", "OfficeKey", ref update, new DataManager.UpdateMethodCall (updateOfficeLine), new DataManager.DeleteMethodCall (deleteOfficeLine), true);

			return setResponse();
		}
	
		/// <summary>
		/// Saves one office row and returns the procedure's return value, which is negative on
		/// failure. The company's time zone is read again for every row so that a blank row
		/// TimeZoneIndex can fall back to it when the reschedule date is converted.
		/// </summary>
		private long updateOfficeLine(ASObject item)
		{
			long defaultTimeZone = (long)35; //eastern
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			DataRow drCo = d.ExecuteDataRow("sptCompanyGet");
			if(drCo != null)
			{
				defaultTimeZone = u.OverrideNull(drCo["TimeZoneIndex"], (long)35);
			}

			d.RemoveParameters();
			d.AddParameter("@OfficeKey", u.DBValue(item["OfficeKey"], ((long)0)), ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@CompanyKey", companyKey, ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@OfficeID", u.DBValue(item["OfficeID"]), ParameterDir.Input);
			d.AddParameter("@OfficeName", u.DBValue(item["OfficeName"]), ParameterDir.Input);
			d.AddParameter("@ProjectNumPrefix", u.DBValue(item["ProjectNumPrefix"]), ParameterDir.Input);
			d.AddParameter("@NextProjectNum", u.OverrideBlank(item["NextProjectNum"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@Active", u.OverrideBlank(item["Active"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@AddressKey", u.OverrideBlank(item["AddressKey"], ((long)0), ""), ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@WebDavServerKey", u.OverrideBlank(item["WebDavServerKey"], ((long)0), ""), ParameterDir.Input);
			d.AddParameter("@OfficeCulture", u.DBValue(u.OverrideBlank(item["OfficeCulture"], ((long)0) , ""),((long)0)), ParameterDir.Input);
			// A blank RescheduleProjects is stored as null; otherwise the date is converted to UTC
			// using the row's TimeZoneIndex or the company default, mirroring the local-time
			// conversion in loadOffices.
			d.AddParameter("@RescheduleProjects", u.DBDateValue(u.OverrideBlank(item["RescheduleProjects"])=="" ? DBNull.Value : u.ToUTCTime(Convert.ToDateTime(u.OverrideBlank(item["RescheduleProjects"], DateTime.MinValue, "")), Convert.ToInt32(u.OverrideBlank(item["TimeZoneIndex"], defaultTimeZone, ""))), false), ParameterDir.Input);			
			d.AddParameter("@WJApp", 1, ParameterDir.Input, ParameterType.Long);
			// The stored TimeZoneIndex itself falls back to 35 when blank, not to the company zone
			// used for the date conversion above.
			d.AddParameter("@TimeZoneIndex", u.OverrideBlank(item["TimeZoneIndex"], ((long)35), ""), ParameterDir.Input, ParameterType.Long);
			d.AddParameter("@OfficeColor", u.OverrideBlank(item["OfficeColor"], ""), ParameterDir.Input);
			d.ExecNonQuery("sptOfficeUpdate");
			

			long result = d.ReturnValue;			

			// A negative return value is recorded as a row error keyed by the item's OfficeKey,
			// with the code as the message text; the negative value is still returned and written
			// to the response.
			if(d.ReturnValue < 0)
			{
				appendError(d.ReturnValue.ToString(), "row", Convert.ToString(item["OfficeKey"]), "adminOffice");
			}

			// Each call overwrites response["OfficeKey"], so it holds the key from the most recent
			// row saved.
			response["OfficeKey"] = result;
			return result;
		}

		/// <summary>
		/// Deletes one office by key and reports a negative return value as a row error in the same
		/// form as updateOfficeLine.
		/// </summary>
		public void deleteOfficeLine(ASObject item)
		{
			d.RemoveParameters();
			d.AddParameter("@OfficeKey", item["OfficeKey"]);
			d.ExecNonQuery("sptOfficeDelete");

			if(d.ReturnValue < 0)
			{
				appendError(d.ReturnValue.ToString(), "row", Convert.ToString(item["OfficeKey"]), "adminOffice");
			}
		}

		/// <summary>
		/// Delegates to updateOffice with the same request, so the EDI path gets the same right
		/// check and batch save.
		/// </summary>
		public ASObject updateEDI(ASObject request)
		{
			if(!initRequest(request)) return response;

			return updateOffice(request);
		}

		#region Import

		/// <summary>
		/// Import checks: OfficeID up to 50 characters, OfficeName up to 200, the prefix (under the
		/// field name Project Number Prefix) up to 20, NextProjectNum numeric and Active boolean;
		/// returns true only when the row has no errors.
		/// </summary>
		public bool prepImport(ref Validation validation)
		{
			validation.validLength("OfficeID", ((long)50));
			validation.validLength("OfficeName", ((long)200));
			validation.validNumber("NextProjectNum", (double)0, false);
			validation.validLength("Project Number Prefix", ((long)20));
			validation.validBoolean("Active", true);

			return !validation.rowErrorsExist;
		}

		/// <summary>
		/// OfficeID and OfficeName must both be present for an imported row to pass.
		/// </summary>
		public bool validateData(ref Validation validation)
		{
			validation.required("OfficeID");
			validation.required("OfficeName");
			return !validation.rowErrorsExist;
		}

		#endregion

	}
}
