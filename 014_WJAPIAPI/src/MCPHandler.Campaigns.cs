/*
 * Exposes two tool handlers that read their arguments from an ASObject, work through the shared
 * database helper `d` and return a tool success or error result. ToolAddUpdateCampaign saves a
 * campaign through a stored procedure and, when the caller holds the edit right, also writes named
 * custom field values; these are validated before the save and written after it.
 * ToolCopySpecSheets resolves two project numbers to keys and hands them to CopySpecSheets.
 * CopySpecSheets clones each spec sheet of the source project, with its custom field values, onto
 * the destination project. Every database call first clears and then refills the parameters on
 * `d`, so the calls run one after another and none may interleave.
 */
using System;
using System.Collections;
using System.Data;
using System.Security.Cryptography;
using System.Text;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI.API
{
	public partial class MCPHandler : APIBase
	{
		/// <summary>
		/// Any exception is turned into an error result, but work already committed before it stays
		/// in place. Validation errors from the custom fields abort the call before the campaign is
		/// saved. A failure to create a custom field record after the save only adds a warning, and
		/// the campaign stays saved.
		/// </summary>
		private string ToolAddUpdateCampaign(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolAddUpdateCampaign: Method started");

				string campaignName = u.OverrideBlank(((Hashtable)args)["campaignName"]);
				string client = u.OverrideBlank(((Hashtable)args)["clientID"]);
				string campaignID = u.OverrideBlank(((Hashtable)args)["campaignID"]);
				string description = u.OverrideBlank(((Hashtable)args)["description"]);
				string objective = u.OverrideBlank(((Hashtable)args)["objective"]);
				string startDate = u.OverrideBlank(((Hashtable)args)["startDate"]);
				string endDate = u.OverrideBlank(((Hashtable)args)["endDate"]);
				string accountManager = u.OverrideBlank(((Hashtable)args)["accountManagerUserID"]);
				string projectManager = u.OverrideBlank(((Hashtable)args)["projectManagerUserID"]);
				string officeID = u.OverrideBlank(((Hashtable)args)["officeID"]);
				object activeValue = ((Hashtable)args)["active"];
				// A missing or blank "active" stays null and is sent as DBNull, so the stored
				// procedure receives no value. Any other value is converted to a number and cast
				// to byte.
				byte? active = null;
				if (activeValue != null && u.OverrideBlank(activeValue) != "")
					active = (byte)u.OverrideBlank(activeValue, 1L, "");

				writeToLog("ToolAddUpdateCampaign: Parameters - campaignName='" + campaignName + "', clientID='" + client + "', campaignID='" + campaignID + "'");

				Array customFields = ((Hashtable)args)["customFields"] as Array;
				// The Rights object is created on first use and kept for later calls.
				if (r == null) r = new Rights(userKey);

				CFManager cf = null;
				ASObject existingCF = null;
				long cfSetKey = 0;
				long existingCFKey = 0;
				ArrayList cfSavedInfo = new ArrayList();
				ArrayList cfWarnings = new ArrayList();

				// Custom fields are only processed when the user is an admin or holds
				// prjEditCampaign. Without either, any supplied customFields are reported back as
				// skipped, while the campaign itself is still saved.
				if (r.Admin || r.hasRight("prjEditCampaign"))
				{
					// For an existing campaign, its custom field record is found by ID. The match
					// ignores case and is limited to the current company.
					if (campaignID.Length > 0)
					{
						d.RemoveParameters();
						d.AddParameter("@CompanyKey", companyKey, 0, 0);
						d.AddParameter("@CampaignID", campaignID, 0, 0);
						DataTable cfTable = d.ExecuteDataTable(CommandType.Text, "SELECT CustomFieldKey FROM tCampaign (NOLOCK) WHERE CompanyKey = @CompanyKey AND UPPER(CampaignID) = UPPER(@CampaignID)");
						if (cfTable != null && cfTable.Rows.Count > 0)
							existingCFKey = u.OverrideBlank(cfTable.Rows[0]["CustomFieldKey"], 0L, "");
					}

					cf = new CFManager();
					// An existing record is loaded with its stored values. Otherwise the company's
					// "Campaign" field set is loaded empty, and cfSetKey is remembered so a record
					// can be created once the campaign exists.
					if (existingCFKey > 0)
					{
						existingCF = cf.loadCF(0, existingCFKey, false, (int)userKey, "", false, 0);
					}
					else
					{
						cfSetKey = cf.getFieldSetKey("Campaign", companyKey);
						if (cfSetKey > 0)
							existingCF = cf.loadCF(cfSetKey, 0, false, (int)userKey, "", false, 0);
					}

					if (existingCF != null)
					{
						Array fields = ((Hashtable)existingCF)["fields"] as Array;
						ASObject values = ((Hashtable)existingCF)["values"] as ASObject;

						if (fields != null && fields.Length > 0 && values != null)
						{
							// Maps each lower-cased caption to its FieldDefKey, so incoming names
							// match without regard to case. If two captions differ only in case,
							// the later one wins.
							Hashtable fieldNameToDefKey = new Hashtable();
							foreach (ASObject f in fields)
								fieldNameToDefKey[u.OverrideBlank(((Hashtable)f)["Caption"]).ToLower()] = ((Hashtable)f)["FieldDefKey"];

							if (customFields != null)
							{
								foreach (ASObject cfEntry in customFields)
								{
									string cfName = u.OverrideBlank(((Hashtable)cfEntry)["name"]).ToLower();
									string cfValue = u.OverrideBlank(((Hashtable)cfEntry)["value"]);
									// Unknown names are not an error; each one adds a warning and
									// is skipped.
									if (!fieldNameToDefKey.ContainsKey(cfName))
									{
										ASObject warn = new ASObject();
										warn.Add("field", ((Hashtable)cfEntry)["name"]);
										warn.Add("message", string.Format("Custom field '{0}' not found — skipped.", ((Hashtable)cfEntry)["name"]));
										cfWarnings.Add(warn);
									}
									else
									{
										((Hashtable)values)["f" + fieldNameToDefKey[cfName]] = cfValue;
										ASObject cfSaved = new ASObject();
										cfSaved.Add("field", ((Hashtable)cfEntry)["name"]);
										cfSaved.Add("value", cfValue);
										cfSavedInfo.Add(cfSaved);
									}
								}
							}

							// Validation runs on the merged values before the campaign is written.
							// A failure joins every error message with "; " and returns without
							// saving anything.
							if (!cf.validate(existingCF, false))
							{
								StringBuilder cfErrMsg = new StringBuilder();
								foreach (ASObject err in cf.errors)
								{
									if (cfErrMsg.Length > 0) cfErrMsg.Append("; ");
									cfErrMsg.Append(u.OverrideBlank(((Hashtable)err)["message"]));
								}
								writeToLog(string.Format("ToolAddUpdateCampaign: Custom field validation failed - {0}", cfErrMsg));
								return ToolErrorResult(id, "Custom field validation failed: " + cfErrMsg.ToString());
							}
						}
					}
					else if (customFields != null && customFields.Length > 0)
					{
						ASObject cfSkipNote = new ASObject();
						cfSkipNote.Add("field", "customFields");
						cfSkipNote.Add("message", "No custom fields are configured for campaigns in this company — customFields were skipped.");
						cfWarnings.Add(cfSkipNote);
					}
				}
				else if (customFields != null && customFields.Length > 0)
				{
					ASObject cfSkipNote = new ASObject();
					cfSkipNote.Add("field", "customFields");
					cfSkipNote.Add("message", "You do not have the prjEditCampaign right — customFields were skipped.");
					cfWarnings.Add(cfSkipNote);
				}

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey, 0, 0);
				d.AddParameter("@UserKey", userKey, 0, 0);
				d.AddParameter("@CampaignName", u.DBValue(campaignName), 0, 0);
				d.AddParameter("@Client", u.DBValue(client), 0, 0);
				d.AddParameter("@CampaignID", u.DBValue(campaignID), 0, 0);
				d.AddParameter("@Description", u.DBValue(description), 0, 0);
				d.AddParameter("@Objective", u.DBValue(objective), 0, 0);
				d.AddParameter("@StartDate", u.DBValue(startDate), 0, 0);
				d.AddParameter("@EndDate", u.DBValue(endDate), 0, 0);
				d.AddParameter("@AccountManager", u.DBValue(accountManager), 0, 0);
				d.AddParameter("@ProjectManager", u.DBValue(projectManager), 0, 0);
				// The nullable byte is unwrapped here because u.DBValue is not used for this
				// parameter.
				d.AddParameter("@Active", active.HasValue ? (object)active.Value : DBNull.Value, 0, 0);
				d.AddParameter("@OfficeID", u.DBValue(officeID), 0, 0);

				writeToLog("ToolAddUpdateCampaign: Executing spApiAICampaignAddUpdate");
				DataSet ds = d.ExecuteDataset("spApiAICampaignAddUpdate");
				writeToLog(string.Format("ToolAddUpdateCampaign: ExecuteDataset returned {0} tables", ds?.Tables.Count ?? 0));
				if (ds == null || ds.Tables.Count == 0)
				{
					writeToLog("ToolAddUpdateCampaign: No response from database");
					return ToolErrorResult(id, "No response from database.");
				}

				// The first table is checked for database errors before any result is read.
				DataTable tblErrors = ds.Tables[0];
				if (AItableErrorsExist(tblErrors))
				{
					string errMsg = getCombinedErrorMessage("An error occurred saving the campaign.");
					writeToLog("ToolAddUpdateCampaign: Error - " + errMsg);
					return ToolErrorResult(id, errMsg);
				}

				int tblIdx = 0;
				// A first table that has an errorType column but no campaignKey column, followed
				// by at least one more table, holds validation warnings. In that case the campaign
				// row is in the next table. For example, tables [warnings, result, changes] give
				// tblIdx 1 and changes at 2, while [result, changes] give 0 and 1.
				bool hasValidation = tblErrors.Columns.Contains("errorType") && !tblErrors.Columns.Contains("campaignKey") && ds.Tables.Count > 1;
				ArrayList validationWarnings = null;

				if (hasValidation)
				{
					tblIdx = 1;
					if (tblErrors.Rows.Count > 0)
						validationWarnings = McpGetRows(tblErrors);
				}

				if (ds.Tables.Count <= tblIdx)
				{
					writeToLog("ToolAddUpdateCampaign: Campaign result table missing");
					return ToolErrorResult(id, "Campaign operation failed — no result returned.");
				}
				DataTable tblResult = ds.Tables[tblIdx];
				if (tblResult == null || tblResult.Rows.Count == 0)
				{
					writeToLog("ToolAddUpdateCampaign: Campaign operation failed - no result returned");
					return ToolErrorResult(id, "Campaign operation failed — no result returned.");
				}

				DataRow drCampaign = tblResult.Rows[0];
				// wasUpdated equal to 1 means an existing campaign was changed. Any other value,
				// including a blank, is treated as a creation.
				bool wasUpdated = u.OverrideBlank(drCampaign["wasUpdated"], 0L, "") == 1L;
				long campaignKey = u.OverrideBlank(drCampaign["campaignKey"], 0L, "");
				long customFieldKey = u.OverrideBlank(drCampaign["customFieldKey"], 0L, "");
				string returnedID = u.OverrideBlank(drCampaign["campaignID"]);

				// The first result row becomes the returned campaign data, without the columns
				// named by getKeyIgnoreList.
				ASObject campaignData = (ASObject)McpGetRows(tblResult, getKeyIgnoreList(tblResult))[0];

				if (existingCF != null)
				{
					// A new custom field record is only created when the campaign has none and a
					// field set was found earlier. cfSetKey is only set when no existing custom
					// field key was found. The new key is then linked to the campaign with a
					// direct update.
					if (customFieldKey == 0 && cfSetKey > 0)
					{
						customFieldKey = cf.CreateNew(cfSetKey);
						if (customFieldKey <= 0)
						{
							ASObject cfCreateErr = new ASObject();
							cfCreateErr.Add("field", "customFields");
							cfCreateErr.Add("message", "Failed to create custom field record — customFields were skipped.");
							cfWarnings.Add(cfCreateErr);
							// Resetting to 0 skips UpdateDatabase below, so no values are written
							// against an invalid key.
							customFieldKey = 0;
						}
						else
						{
							d.RemoveParameters();
							d.AddParameter("@CampaignKey", campaignKey, 0, 0);
							d.AddParameter("@CustomFieldKey", customFieldKey, 0, 0);
							d.ExecNonQuery(CommandType.Text, "UPDATE tCampaign SET CustomFieldKey = @CustomFieldKey WHERE CampaignKey = @CampaignKey");
							writeToLog(string.Format("ToolAddUpdateCampaign: Created new customFieldKey={0} for campaignKey={1}", customFieldKey, campaignKey));
						}
					}
					if (customFieldKey > 0)
					{
						// The validated values are written only now, after the campaign row
						// exists.
						cf.UpdateDatabase(existingCF, customFieldKey, userKey);
						writeToLog(string.Format("ToolAddUpdateCampaign: Saved custom fields for customFieldKey={0}", customFieldKey));
					}
				}

				ArrayList changesArray = null;
				int changesTableIdx = tblIdx + 1;
				// Changes are only reported for updates, and only when the table after the result
				// table exists and has rows.
				if (wasUpdated && ds.Tables.Count > changesTableIdx && ds.Tables[changesTableIdx].Rows.Count > 0)
					changesArray = McpGetRows(ds.Tables[changesTableIdx], getKeyIgnoreList(ds.Tables[changesTableIdx]));

				ASObject oContent = new ASObject();
				oContent.Add("campaign", campaignData);
				// Optional sections are added only when non-empty, so a plain save returns just
				// "campaign".
				if (changesArray != null && changesArray.Count > 0)
					oContent.Add("changes", changesArray);
				if (validationWarnings != null && validationWarnings.Count > 0)
					oContent.Add("warnings", validationWarnings);
				if (cfSavedInfo.Count > 0)
					oContent.Add("customFieldsSaved", cfSavedInfo);
				if (cfWarnings.Count > 0)
					oContent.Add("customFieldWarnings", cfWarnings);

				string actionDesc = wasUpdated ? "updated" : "created";
				// An event log entry records whether the campaign was created or updated, using
				// the returned campaign ID.
				dw.LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign " + actionDesc, campaignKey,
					"Campaign " + returnedID + " " + actionDesc + " via MCP", returnedID, "", 0L);

				writeToLog(string.Format("ToolAddUpdateCampaign: Campaign {0} successfully - campaignKey={1}, campaignID='{2}'", actionDesc, campaignKey, returnedID));
				return ToolSuccessResult(id, oContent);
			}
			catch (System.Exception ex)
			{
				writeToLog("ToolAddUpdateCampaign: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolAddUpdateCampaign: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		/// <summary>
		/// Returns one entry per source spec sheet. Each entry has "subject" and "copied", and
		/// skipped sheets also have "reason". An empty list means the source project had no sheets.
		/// </summary>
		private ArrayList CopySpecSheets(long sourceProjectKey, long destProjectKey)
		{
			ArrayList results = new ArrayList();

			d.RemoveParameters();
			d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project");
			d.AddParameter("@EntityKey", SqlDbType.Int, sourceProjectKey);
			DataTable dtSheets = d.ExecuteDataTable("sptSpecSheetGetList");
			if (dtSheets == null || dtSheets.Rows.Count == 0) return results;

			CFManager cf = new CFManager();
			foreach (DataRow drSheet in dtSheets.Rows)
			{
				string subject = u.OverrideBlank(drSheet["Subject"]);
				long cfKey = u.OverrideBlank(drSheet["CustomFieldKey"], 0L, "");

				ASObject entry = new ASObject();
				entry.Add("subject", subject);

				if (cfKey <= 0)
				{
					// No custom field set on the source sheet — skip, there are no values to copy.
					entry.Add("copied", false);
					entry.Add("reason", "No custom field set attached — skipped.");
					results.Add(entry);
					continue;
				}

				// Each sheet's field values are copied into a new custom field record, so the
				// destination sheet does not share the source record. A failed copy is logged and
				// recorded as skipped, and the loop goes on with the next sheet.
				long newCFKey;
				try
				{
					newCFKey = cf.Copy(cfKey, userKey);
				}
				catch (Exception ex)
				{
					writeToLog(string.Format("CopySpecSheets: Failed copying custom field {0} - {1}", cfKey, ex.Message));
					entry.Add("copied", false);
					entry.Add("reason", "Failed to copy field values: " + ex.Message);
					results.Add(entry);
					continue;
				}

				// The new sheet keeps the source's field set, subject, description and draft mode,
				// and points at the copied record. An exception from this insert is not caught
				// here; it leaves earlier copies in place and reaches the caller's handler.
				d.RemoveParameters();
				d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project");
				d.AddParameter("@EntityKey", SqlDbType.Int, destProjectKey);
				d.AddParameter("@FieldSetKey", SqlDbType.Int, u.OverrideBlank(drSheet["FieldSetKey"], 0L, ""));
				d.AddParameter("@CustomFieldKey", SqlDbType.Int, newCFKey);
				d.AddParameter("@Subject", SqlDbType.VarChar, 200, subject);
				d.AddParameter("@Description", SqlDbType.Text, u.OverrideBlank(drSheet["Description"]));
				d.AddParameter("@UserKey", SqlDbType.Int, userKey);
				d.AddParameter("@DraftMode", u.OverrideBlank(drSheet["DraftMode"], 0L, ""), 0, 0);
				d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
				d.ExecNonQuery("sptSpecSheetInsert");

				// Only sheets that reach this point count as copied.
				entry.Add("copied", true);
				results.Add(entry);
			}
			return results;
		}

		/// <summary>
		/// Both project numbers are required and are resolved within the current company without
		/// regard to case. A number that is missing or not found returns an error before anything
		/// is copied.
		/// </summary>
		private string ToolCopySpecSheets(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolCopySpecSheets: Method started");
				string sourceProjectNumber = u.OverrideBlank(((Hashtable)args)["sourceProjectNumber"]);
				string destProjectNumber = u.OverrideBlank(((Hashtable)args)["destProjectNumber"]);

				writeToLog("ToolCopySpecSheets: Parameters - sourceProjectNumber='" + sourceProjectNumber + "', destProjectNumber='" + destProjectNumber + "'");

				if (sourceProjectNumber.Length == 0) return ToolErrorResult(id, "sourceProjectNumber is required.");
				if (destProjectNumber.Length == 0) return ToolErrorResult(id, "destProjectNumber is required.");

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey, 0, 0);
				d.AddParameter("@ProjectNumber", sourceProjectNumber, 0, 0);
				DataTable dtSrc = d.ExecuteDataTable(CommandType.Text,
					"SELECT ProjectKey, ProjectName FROM tProject WHERE CompanyKey = @CompanyKey AND UPPER(ProjectNumber) = UPPER(@ProjectNumber)");
				if (dtSrc == null || dtSrc.Rows.Count == 0)
					return ToolErrorResult(id, "Source project '" + sourceProjectNumber + "' was not found.");

				d.RemoveParameters();
				d.AddParameter("@CompanyKey", companyKey, 0, 0);
				d.AddParameter("@ProjectNumber", destProjectNumber, 0, 0);
				DataTable dtDest = d.ExecuteDataTable(CommandType.Text,
					"SELECT ProjectKey, ProjectName FROM tProject WHERE CompanyKey = @CompanyKey AND UPPER(ProjectNumber) = UPPER(@ProjectNumber)");
				if (dtDest == null || dtDest.Rows.Count == 0)
					return ToolErrorResult(id, "Destination project '" + destProjectNumber + "' was not found.");

				long sourceProjectKey = u.OverrideBlank(dtSrc.Rows[0]["ProjectKey"], 0L, "");
				long destProjectKey = u.OverrideBlank(dtDest.Rows[0]["ProjectKey"], 0L, "");

				// Copying a project onto itself is refused. The keys are compared rather than the
				// strings, since two spellings that differ only in case resolve to the same
				// project.
				if (sourceProjectKey == destProjectKey)
					return ToolErrorResult(id, "sourceProjectNumber and destProjectNumber must be different projects.");

				ArrayList copiedItems = CopySpecSheets(sourceProjectKey, destProjectKey);

				// Every entry is counted as either copied or skipped, so the two counts add up to
				// the number of source sheets.
				int copiedCount = 0;
				int skippedCount = 0;
				foreach (ASObject entry in copiedItems)
				{
					if ((bool)((Hashtable)entry)["copied"]) copiedCount++;
					else skippedCount++;
				}

				ASObject oContent = new ASObject();
				oContent.Add("sourceProjectNumber", sourceProjectNumber);
				oContent.Add("destProjectNumber", destProjectNumber);
				oContent.Add("specSheets", copiedItems);
				oContent.Add("copiedCount", copiedCount);
				oContent.Add("skippedCount", skippedCount);

				// For example, 3 sheets with 2 copied give "Copied 2 of 3 spec sheet(s) ... 1
				// skipped."; with none skipped, the final sentence is left off.
				string resultText = copiedItems.Count == 0
					? "No spec sheets found on project '" + sourceProjectNumber + "' to copy."
					: string.Format("Copied {0} of {1} spec sheet(s) (with field values) from '{2}' to '{3}'.", copiedCount, copiedItems.Count, sourceProjectNumber, destProjectNumber) +
					  (skippedCount > 0 ? string.Format(" {0} skipped.", skippedCount) : "");

				// Describes how the result is shown: a table with subject and copied columns, plus
				// a reason field for skipped rows.
				ASObject oDisplay = makeListDisplay(null, null,
					new object[] { makeColumn("subject", "Spec Sheet"), makeColumn("copied", "Copied") },
					new object[] { makeField("reason", "Reason Skipped") },
					"Render as a table of spec sheets with a Copied yes/no column. For rows where copied is false, show the 'reason' as an indented line below the row. Summarize the total copied/skipped counts above the table.");

				writeToLog(string.Format("ToolCopySpecSheets: Copied {0} of {1} spec sheets from projectKey={2} to projectKey={3}", copiedCount, copiedItems.Count, sourceProjectKey, destProjectKey));
				return ToolSuccessResult(id, oContent, resultText, oDisplay);
			}
			catch (System.Exception ex)
			{
				writeToLog("ToolCopySpecSheets: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolCopySpecSheets: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
	}
}
