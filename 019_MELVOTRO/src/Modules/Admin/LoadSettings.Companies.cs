/*
 * Two remote handlers on this partial class. clearData needs a successful initRequest, Admin
 * permission and a matching password option, then picks one of two company-deletion stored
 * procedures from clearOption. sendCompanies may be called anonymously: it reads a configured list
 * of company keys, and when that list is not empty it returns the matching top-level, unlocked
 * companies sorted by name. Both handlers report failures as row errors in the response instead of
 * throwing.
 */
using System;
using System.Data;

using GALTEVIO;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin
{
  public partial class LoadSettings : RemoteObjectHandler
	{
		public ASObject clearData(ASObject request)
		{
			if (!this.initRequest(request, true, false))
				return this.response;
			if (!this.permissions.Admin)
				return this.setResponseAccessDenied();

			ASObject options = (ASObject) parms[(object) "options"];
			if (options[(object) "P"].ToString() != "CLEAR_DATA_PASSWORD")
			{
				this.appendError("Incorect Password", "row", "", "");
				return this.setResponse();
			}
			try
			{
				// Options 1 and 2 both call spCompanyDeleteTransactions and differ only in
				// @GLTransOnly. Options 3 and 4 both call spCompanyDeleteAll and differ only in
				// @DeleteSetupTables. Any other value matches no case, so nothing is deleted and
				// no error is added.
				switch (Convert.ToInt32(options[(object) "clearOption"]))
				{
				case 1:
					d.RemoveParameters(false);
					d.AddParameter("@CompanyKey", (object) companyKey, (short) 0, (short) 0);
					d.AddParameter("@StartDate", (object) "1/1/1990", (short) 0, (short) 0);
					d.AddParameter("@GLTransOnly", (object) 1L, (short) 0, (short) 0);
					d.ExecNonQuery("spCompanyDeleteTransactions");
					break;
				case 2:
					d.RemoveParameters(false);
					d.AddParameter("@CompanyKey", (object) companyKey, (short) 0, (short) 0);
					d.AddParameter("@StartDate", (object) "1/1/1990", (short) 0, (short) 0);
					d.AddParameter("@GLTransOnly", (object) (long) d.ZeroValue, (short) 0, (short) 0);
					d.ExecNonQuery("spCompanyDeleteTransactions");
					break;
				case 3:
					d.RemoveParameters(false);
					d.AddParameter("@CompanyKey", (object) companyKey, (short) 0, (short) 0);
					d.AddParameter("@DeleteSetupTables", (object) (long) d.ZeroValue, (short) 0, (short) 0);
					d.AddParameter("@DeleteTemplateProjects", (object) 1L, (short) 0, (short) 0);
					d.AddParameter("@LeaveCoreCompany", (object) 1L, (short) 0, (short) 0);
					d.ExecNonQuery("spCompanyDeleteAll");
					break;
				case 4:
					d.RemoveParameters(false);
					d.AddParameter("@CompanyKey", (object) companyKey, (short) 0, (short) 0);
					d.AddParameter("@DeleteSetupTables", (object) 1L, (short) 0, (short) 0);
					d.AddParameter("@DeleteTemplateProjects", (object) 1L, (short) 0, (short) 0);
					d.AddParameter("@LeaveCoreCompany", (object) 1L, (short) 0, (short) 0);
					d.ExecNonQuery("spCompanyDeleteAll");
					break;
				}
			}
			catch (Exception ex)
			{
				// A non-numeric clearOption or a failing procedure ends up here, and setResponse
				// still runs afterwards.
				appendError(ex.Message, "row", "", "");
            }
            return this.setResponse();
		}

		/// <summary>
		/// Splits the LoadSettingsCompanyKeys setting on commas, trims each token and keeps only
		/// positive longs. For example, "12, abc, -3,40" gives [12, 40], and an empty setting gives
		/// an empty array.
		/// </summary>
		private long[] sharedCompanyKeys()
		{
			System.Collections.Generic.List<long> keys = new System.Collections.Generic.List<long>();
			foreach (string token in u.OverrideBlank(u.GetAppSetting("LoadSettingsCompanyKeys"), "").Split(','))
			{
				long companyKey;
				if (long.TryParse(token.Trim(), out companyKey) && companyKey > 0)
					keys.Add(companyKey);
			}
			return keys.ToArray();
		}

		[AllowAnonymous]
		public ASObject sendCompanies(ASObject request)
		{
			if (!this.initRequest(request, false, false))
				return this.response;

			long[] sharedKeys = this.sharedCompanyKeys();
			// An empty key list means sharing is off, so the caller gets an error instead of a
			// list.
			if (sharedKeys.Length == 0)
			{
				this.appendError("This site does not share its settings", "row", "", "");
				return this.setResponse();
			}

			this.d.RemoveParameters(false);
			// The IN list holds only parsed positive longs.
			this.addTable(this.d.ExecuteDataTable(CommandType.Text, "Select CompanyKey, CompanyName from tCompany (nolock) Where OwnerCompanyKey is null and Locked = 0 and CompanyKey in (" + string.Join<long>(",", sharedKeys) + ") Order By CompanyName"), "companies", "");
			return this.setResponse();

		}
	}
}
