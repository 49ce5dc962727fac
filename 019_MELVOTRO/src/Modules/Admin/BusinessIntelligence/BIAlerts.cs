using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.BusinessIntelligence
{
	/// <summary>
	/// BI Alerts admin — load/update alert rule configuration.
	///
	/// AUTHORIZATION: every method requires the "adminsetup_globaloptions"
	/// admin right. Config edits have company-wide effect.
	/// </summary>
	public class BIAlerts : RemoteObjectHandler
	{
		/// <summary>
		/// List all rules for the caller's company, plus the master
		/// catalog of available features and the per-company targets.
		/// </summary>
		public ASObject loadRules(ASObject request)
		{
			if (!initRequest(request, true, false)) { return response; }
			if (!checkAccess("", 0L, "adminsetup_globaloptions", true, false, false, "")) { return setResponseAccessDenied(); }

			if (!loaded("loaded"))
			{ packageSetup(data, "", "adminsetup_globaloptions", "", "businessIntelligenceAlerts", ""); }

			((Hashtable)data)["CompanyKey"] = companyKey;

			// Master catalog
			d.RemoveParameters(false);
			addTable(d.ExecuteDataTable("sptBIFeatureDefGetList"), "features", "");

			// Rules for this company
			d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", companyKey);
			addTable(d.ExecuteDataTable("sptBIAlertRuleGetList"), "rules", "");

			// Per-company targets for each rule
			d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", companyKey);
			addTable(d.ExecuteDataTable("sptBIAlertRuleTargetGetListByCompany"), "targets", "");

			return setResponse();
		}

		/// <summary>
		/// Return a single rule's data + its targets.
		/// </summary>
		public ASObject getData(ASObject request)
		{
			if (!initRequest(request, true, false)) { return response; }
			if (!checkAccess("", 0L, "adminsetup_globaloptions", true, false, false, "")) { return setResponseAccessDenied(); }

			long who_ruleKey = u.OverrideBlank(((Hashtable)parms)["ruleKey"], 0L, "");
			if (who_ruleKey > 0)
			{
				d.RemoveParameters(false);
				d.AddParameter("@RuleKey", who_ruleKey);
				DataSet ds = d.ExecuteDataset("sptBIAlertRuleGet");
				if (ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0
					&& u.OverrideBlank(ds.Tables[0].Rows[0]["CompanyKey"], 0L, "") == companyKey)
				{
					((Hashtable)data)["rule"] = getASObjectFromDataRow(ds.Tables[0].Rows[0], false);
					((Hashtable)data)["targets"] = ds.Tables[1];
				}
			}
			return setResponse();
		}

		/// <summary>
		/// Save config changes for a rule. The admin-form passes a
		/// rule object + a targets array. Rule object:
		///   { RuleKey (0 = create), FeatureDefKey, CompanyKey, Active,
		///     Severity, Channels, Cooldown, Options }
		/// Targets array: array of {Entity, EntityKey}.
		/// </summary>
		public ASObject updateRule(ASObject request)
		{
			if (!initRequest(request, true, false)) { return response; }
			if (!checkAccess("", 0L, "adminsetup_globaloptions", true, false, false, "")) { return setResponseAccessDenied(); }

			ASObject ruleIn = (ASObject)((Hashtable)parms)["rule"];

			// Reject rules sent for a company other than the caller's
			if (u.OverrideBlank(((Hashtable)ruleIn)["CompanyKey"], 0L, "") != companyKey)
			{ return setResponseAccessDenied(); }

			d.RemoveParameters(false);
			d.AddParameter("@RuleKey",      u.OverrideBlank(((Hashtable)ruleIn)["RuleKey"],      0L, ""));
			d.AddParameter("@CompanyKey",   companyKey);
			d.AddParameter("@FeatureDefKey",u.OverrideBlank(((Hashtable)ruleIn)["FeatureDefKey"],0L, ""));
			d.AddParameter("@Active",       u.OverrideBlank(((Hashtable)ruleIn)["Active"],       0L, ""));
			d.AddParameter("@Severity",     u.DBValue(u.OverrideBlank(((Hashtable)ruleIn)["Severity"])));
			d.AddParameter("@Channels",     u.DBValue(u.OverrideBlank(((Hashtable)ruleIn)["Channels"])));
			d.AddParameter("@Cooldown",     u.DBValue(u.OverrideBlank(((Hashtable)ruleIn)["Cooldown"])));
			d.AddParameter("@Options",      u.DBValue(u.OverrideBlank(((Hashtable)ruleIn)["Options"])));
			d.AddParameter("@UserKey",      userKey);
			d.ExecNonQuery("sptBIAlertRuleUpdate");
			long who_ruleKey = d.ReturnValue;

			if (who_ruleKey > 0)
			{
				Array targetsIn = (Array)((Hashtable)parms)["targets"];

				// Replace targets by diffing against the existing set.
				// Delete anything in DB that's not in the incoming list.

				// First pull the current target set
				d.RemoveParameters(false);
				d.AddParameter("@RuleKey", who_ruleKey);
				DataSet currDs = d.ExecuteDataset("sptBIAlertRuleGet");
				DataTable currTargets = (currDs.Tables.Count > 1) ? currDs.Tables[1] : null;

				// Delete any DB targets NOT in the incoming list
				if (currTargets != null)
				{
					foreach (DataRow drCurr in currTargets.Rows)
					{
						string currEntity = drCurr["Entity"].ToString();
						long currKey = u.OverrideBlank(drCurr["EntityKey"], 0L, "");
						bool mustKeep = false;
						foreach (ASObject oIn in targetsIn)
						{
							string inEntity = u.OverrideBlank(((Hashtable)oIn)["Entity"]).ToString();
							long inKey = u.OverrideBlank(((Hashtable)oIn)["EntityKey"], 0L, "");
							if (inEntity == currEntity && inKey == currKey) { mustKeep = true; break; }
						}
						if (!mustKeep)
						{
							d.RemoveParameters(false);
							d.AddParameter("@RuleKey",   who_ruleKey);
							d.AddParameter("@Entity",    currEntity);
							d.AddParameter("@EntityKey", currKey);
							d.ExecNonQuery("sptBIAlertRuleTargetDelete");
						}
					}
				}

				// Insert each incoming target
				foreach (ASObject o in targetsIn)
				{
					string newEntity = u.OverrideBlank(((Hashtable)o)["Entity"]).ToString();
					long newKey = u.OverrideBlank(((Hashtable)o)["EntityKey"], 0L, "");
					bool alreadyPresent = false;
					if (currTargets != null)
					{
						foreach (DataRow drCurr in currTargets.Rows)
						{
							if (drCurr["Entity"].ToString() == newEntity && u.OverrideBlank(drCurr["EntityKey"], 0L, "") == newKey) { alreadyPresent = true; break; }
						}
					}
					if (alreadyPresent) { continue; }
					d.RemoveParameters(false);
					d.AddParameter("@RuleKey",   who_ruleKey);
					d.AddParameter("@Entity",    u.OverrideBlank(((Hashtable)o)["Entity"]));
					d.AddParameter("@EntityKey", u.OverrideBlank(((Hashtable)o)["EntityKey"], 0L, ""));
					d.ExecNonQuery("sptBIAlertRuleTargetInsert");
				}

				((Hashtable)data)["ruleKey"] = who_ruleKey;
			}

			return setResponse();
		}
	}
}
