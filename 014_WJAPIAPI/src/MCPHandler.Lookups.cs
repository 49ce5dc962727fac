using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI.API
{
	/// <summary>
	/// MCP (Model Context Protocol) tools for AI chat integration.
	/// Extends APIBase to reuse the data access layer, utilities, context properties (companyKey, userKey, etc.)
	/// and existing security methods. Parameters come from an ASObject body rather than QueryString.
	/// </summary>
	public partial class MCPHandler : APIBase
	{
		#region Lookup List Tool

		/// <summary>
		/// Get list of lookup items (currency, titles, etc.)
		/// </summary>
		private string ToolGetLookupList(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolGetLookupList: Method started");

				string list = utl.OverrideBlank(args["list"]);
				
				writeToLog($"ToolGetLookupList: Parameters - list='{list}'");
				
				if (list.Length == 0)
				{
					writeToLog("ToolGetLookupList: 'list' parameter is required");
					return ToolErrorResult(id, "'list' parameter is required.");
				}
			
			// CompanyCustomFields is a virtual list type: the company's custom field
			// definitions (tFieldDef) rather than a table with this exact name. Used to
			// discover the valid fieldName values for customFields on add_update_company.
			if (list.Equals("CompanyCustomFields", StringComparison.OrdinalIgnoreCase))
			{
				// This branch builds Rights on its own because it returns before the shared
				// initialisation below it.
				if (rights == null) rights = new Rights(userKey, true);
				if (!rights.Admin && !rights.hasRight("viewCompanyCustomFields", true))
				{
					writeToLog("ToolGetLookupList: ACCESS_DENIED - CompanyCustomFields requires viewCompanyCustomFields right");
					return ToolErrorResult(id,
						"ACCESS_DENIED: You do not have the 'View Company Custom Fields' right required to retrieve company custom field definitions.");
				}

				// RemoveParameters clears parameters left on the shared dal by earlier calls, so
				// stale ones are not sent to this procedure.
				dal.RemoveParameters(false);
				dal.AddParameter("@OwnerEntityKey", companyKey);
				dal.AddParameter("@AssociatedEntity", "General");
				dal.AddParameter("@Active", DBNull.Value);

				writeToLog("ToolGetLookupList: Executing spCF_tFieldDefGetList for CompanyCustomFields");
				DataTable fieldDefTable = dal.ExecuteDataTable("spCF_tFieldDefGetList");
				int fieldDefCount = fieldDefTable?.Rows.Count ?? 0;
				writeToLog($"ToolGetLookupList: spCF_tFieldDefGetList returned {fieldDefCount} fields");

				// An empty definition list is reported as an error, not as an empty success, so
				// the caller knows there are no fields to pass.
				if (fieldDefTable == null || fieldDefCount == 0)
				{
					return ToolErrorResult(id, "No custom fields are configured for Companies in this account.");
				}

				// fieldName is the value to use in add_update_company customFields[].
				var fieldDefData = new ASObject();
				fieldDefData.Add("list", "CompanyCustomFields");
				fieldDefData.Add("items", McpGetRows(fieldDefTable));
				return ToolSuccessResult(id, fieldDefData,
					$"{fieldDefCount} company custom field(s) retrieved. Use the 'fieldName' value when passing customFields to add_update_company.");
			}

			// Client and Vendor are tested against the raw caller input here, before name
			// resolution, so "client" and "tclient" both hit the gate. Any later gate must compare
			// spListName instead, because the caller may send either the bare or the prefixed
			// form.
			if (rights == null) rights = new Rights(userKey, true);

			// The "User" virtual list is served by the dedicated user lookup and requires the
			// 'adminemployee' right or administrator access.
			if (list.Equals("User", StringComparison.OrdinalIgnoreCase) || list.Equals("tUser", StringComparison.OrdinalIgnoreCase))
			{
				if (!rights.Admin && !rights.hasRight("adminemployee", true))
				{
					writeToLog("ToolGetLookupList: ACCESS_DENIED - User list requires adminemployee right or admin access");
					return ToolErrorResult(id,
						"ACCESS_DENIED: Retrieving the User list requires the 'adminemployee' right or administrator access.");
				}
				// This returns before name resolution and the disallowed-list check, so neither
				// "User" nor "tUser" is ever looked up through spInitLoad.
				return ToolGetUserLookupList(id, list);
			}

			// The "Client" list requires a client-list, view-other-companies or use-companies right.
			if (list.Equals("Client", StringComparison.OrdinalIgnoreCase) || list.Equals("tClient", StringComparison.OrdinalIgnoreCase))
			{
				if (!rights.Admin && !rights.hasRight("cm_viewclientlist,viewOtherCompanies,useCompanies", true))
				{
					writeToLog("ToolGetLookupList: ACCESS_DENIED - Client list requires cm_viewclientlist, viewOtherCompanies, or useCompanies right");
					return ToolErrorResult(id,
						"ACCESS_DENIED: Retrieving the Client list requires the 'cm_viewclientlist', 'viewOtherCompanies', or 'useCompanies' right.");
				}
			}

			// The "Vendor" list requires the 'cm_viewvendorlist' right.
			if (list.Equals("Vendor", StringComparison.OrdinalIgnoreCase) || list.Equals("tVendor", StringComparison.OrdinalIgnoreCase))
			{
				if (!rights.Admin && !rights.hasRight("cm_viewvendorlist", true))
				{
					writeToLog("ToolGetLookupList: ACCESS_DENIED - Vendor list requires cm_viewvendorlist right");
					return ToolErrorResult(id,
						"ACCESS_DENIED: Retrieving the Vendor list requires the 'cm_viewvendorlist' right or administrator access.");
				}
			}

			// Built-in virtual list types that must NOT have the "t" prefix added automatically
			// by the name-resolution below.
			string[] virtualListTypes = new string[] { "strings", "preferences", "timePreferences", "listings", "dynamicReports", "ActionLogActions", "ActionLogSection", "POLineType", "ProjectTemplates", "currentUser" };

			// Resolve the actual spInitLoad list name:
			//   1. If already a known virtual type (case-insensitive), keep the canonical name as-is
			//   2. If it already starts with "t" (lowercase), the caller passed the full table name  -> keep as-is
			//   3. Anything else is a bare name -> prepend "t" so 'Currency' resolves to 'tCurrency'
			string spListName     = list;
			bool   isVirtualList  = false;
			foreach (string vlt in virtualListTypes)
			{
				if (list.Equals(vlt, StringComparison.OrdinalIgnoreCase))
				{
					isVirtualList = true;
					spListName    = vlt;
					break;
				}
			}
			// Bare names are prefixed with a lowercase "t" only when they don't already start with
			// one, so "Currency" becomes "tCurrency" and "tCurrency" is kept. The check is
			// case-sensitive, so "TCurrency" becomes "tTCurrency", and a bare name that happens to
			// begin with a lowercase "t" is passed through unprefixed.
			if (!isVirtualList && !list.StartsWith("t", StringComparison.Ordinal))
				spListName = "t" + list;

			writeToLog($"ToolGetLookupList: Resolved list name - spListName='{spListName}'");

			// Block disallowed tables regardless of what the caller passed.
			if (Array.Exists(_disallowedLookupLists, dl => spListName.Equals(dl, StringComparison.OrdinalIgnoreCase)))
			{
				writeToLog($"ToolGetLookupList: BLOCKED - '{spListName}' is a disallowed list");
				return ToolErrorResult(id, $"The '{list}' list is not available via get_lookup_list.");
			}

			// Right gates per list group. An admin always passes.
			// GL Settings lists [adminsetup_GLSettings]: tGLAccount, tClass, and tCheckFormat.
			if (spListName.Equals("tGLAccount", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tClass", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tCheckFormat", StringComparison.OrdinalIgnoreCase))
			{
				if (rights == null) rights = new Rights(userKey, true);
				// loadRights is called before hasRight for each settings group so that this right
				// is available to check. The Client and Vendor gates above do not call it.
				rights.loadRights("adminsetup_GLSettings", "");
				if (!rights.Admin && !rights.hasRight("adminsetup_GLSettings", true))
				{
					writeToLog($"ToolGetLookupList: Access denied - user lacks adminsetup_GLSettings for '{spListName}' list");
					return ToolErrorResult(id, $"Access denied: the GL Settings permission (adminsetup_GLSettings) is required to view {list}.");
				}
			}

			// Global Options lists [adminsetup_globaloptionslists]: tDepartment, tOffice, tGLCompany,
			// tProjectType, tProjectStatus, tProjectBillingStatus, and tRequestRejectReason.
			if (spListName.Equals("tDepartment", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tOffice", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tGLCompany", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tProjectType", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tProjectStatus", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tProjectBillingStatus", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tRequestRejectReason", StringComparison.OrdinalIgnoreCase))
			{
				if (rights == null) rights = new Rights(userKey, true);
				rights.loadRights("adminsetup_globaloptionslists", "");
				if (!rights.Admin && !rights.hasRight("adminsetup_globaloptionslists", true))
				{
					writeToLog($"ToolGetLookupList: Access denied - user lacks adminsetup_globaloptionslists for '{spListName}' list");
					return ToolErrorResult(id, $"Access denied: the Global Options Lists permission (adminsetup_globaloptionslists) is required to view {list}.");
				}
			}

			// Currency Rates list [gl_currencyrates]: tCurrency.
			if (spListName.Equals("tCurrency", StringComparison.OrdinalIgnoreCase))
			{
				if (rights == null) rights = new Rights(userKey, true);
				rights.loadRights("gl_currencyrates", "");
				if (!rights.Admin && !rights.hasRight("gl_currencyrates", true))
				{
					writeToLog("ToolGetLookupList: Access denied - user lacks gl_currencyrates for tCurrency list");
					return ToolErrorResult(id, $"Access denied: the Currency Rates permission (gl_currencyrates) is required to view {list}.");
				}
			}

			// Billing Settings lists [adminsetup_billing]: tWorkType, tItem, tCheckMethod,
			// tPaymentTerms, tBillingGroup, tSalesTax, tAvalaraTaxCode, and tWriteOffReason.
			if (spListName.Equals("tWorkType", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tItem", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tCheckMethod", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tPaymentTerms", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tBillingGroup", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tSalesTax", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tAvalaraTaxCode", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tWriteOffReason", StringComparison.OrdinalIgnoreCase))
			{
				if (rights == null) rights = new Rights(userKey, true);
				rights.loadRights("adminsetup_billing", "");
				if (!rights.Admin && !rights.hasRight("adminsetup_billing", true))
				{
					writeToLog($"ToolGetLookupList: Access denied - user lacks adminsetup_billing for '{spListName}' list");
					return ToolErrorResult(id, $"Access denied: the Billing Settings permission (adminsetup_billing) is required to view {list}.");
				}
			}

			// Purchasing Settings lists [adminsetup_purchasing]: tItemRateSheet, tPurchaseOrderType.
			if (spListName.Equals("tItemRateSheet", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tPurchaseOrderType", StringComparison.OrdinalIgnoreCase))
			{
				if (rights == null) rights = new Rights(userKey, true);
				rights.loadRights("adminsetup_purchasing", "");
				if (!rights.Admin && !rights.hasRight("adminsetup_purchasing", true))
				{
					writeToLog($"ToolGetLookupList: Access denied - user lacks adminsetup_purchasing for '{spListName}' list");
					return ToolErrorResult(id, $"Access denied: the Purchasing Settings permission (adminsetup_purchasing) is required to view {list}.");
				}
			}

			// Templates Settings lists [adminsetup_templates]: ProjectTemplates.
			if (spListName.Equals("ProjectTemplates", StringComparison.OrdinalIgnoreCase))
			{
				if (rights == null) rights = new Rights(userKey, true);
				rights.loadRights("adminsetup_templates", "");
				if (!rights.Admin && !rights.hasRight("adminsetup_templates", true))
				{
					writeToLog("ToolGetLookupList: Access denied - user lacks adminsetup_templates for ProjectTemplates list");
					return ToolErrorResult(id, $"Access denied: the Templates Settings permission (adminsetup_templates) is required to view {list}.");
				}
			}

			// Time Options lists [adminsetup_timeoptions]: tService, tTimeRateSheet, tTitle, tTitleRateSheet.
			if (spListName.Equals("tService", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tTimeRateSheet", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tTitle", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tTitleRateSheet", StringComparison.OrdinalIgnoreCase))
			{
				if (rights == null) rights = new Rights(userKey, true);
				rights.loadRights("adminsetup_timeoptions", "");
				if (!rights.Admin && !rights.hasRight("adminsetup_timeoptions", true))
				{
					writeToLog($"ToolGetLookupList: Access denied - user lacks adminsetup_timeoptions for '{spListName}' list");
					return ToolErrorResult(id, $"Access denied: the Time Options permission (adminsetup_timeoptions) is required to view {list}.");
				}
			}

			// CRM Settings lists [adminsetup_CM]: tLeadOutcome, tLeadStage, tLeadStatus,
			// tSource, and tCompanyType.
			if (spListName.Equals("tLeadOutcome", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tLeadStage", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tLeadStatus", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tSource", StringComparison.OrdinalIgnoreCase) ||
				spListName.Equals("tCompanyType", StringComparison.OrdinalIgnoreCase))
			{
				if (rights == null) rights = new Rights(userKey, true);
				rights.loadRights("adminsetup_CM", "");
				if (!rights.Admin && !rights.hasRight("adminsetup_CM", true))
				{
					writeToLog($"ToolGetLookupList: Access denied - user lacks adminsetup_CM for '{spListName}' list");
					return ToolErrorResult(id, $"Access denied: the CRM Settings permission (adminsetup_CM) is required to view {list}.");
				}
			}

			// Prepare parameters for spInitLoad
			dal.RemoveParameters(false);
			dal.AddParameter("@List", spListName);
			dal.AddParameter("@CheckTime", DBNull.Value);
			dal.AddParameter("@CompanyKey", companyKey);
			dal.AddParameter("@UserKey", userKey);

			writeToLog($"ToolGetLookupList: Executing spInitLoad");
			
			DataTable dataTable = dal.ExecuteDataTable("spInitLoad");
			int rowCount = dataTable?.Rows.Count ?? 0;
			
			writeToLog($"ToolGetLookupList: ExecuteDataTable returned {rowCount} items");
			
			// An empty list is reported as an error that points at a possible wrong name, because
			// spInitLoad returns nothing for an unknown list.
			if (dataTable == null || dataTable.Rows.Count == 0)
			{
				writeToLog($"ToolGetLookupList: No data found for list type '{list}'");
				return ToolErrorResult(id, $"No data found for list type '{list}'. Verify the list name is correct.");
			}
			
			// Success result with list data
			var listData = new ASObject();
			// The response echoes the name as the caller sent it, not the resolved spListName.
			listData.Add("list", list);
			listData.Add("items", McpGetRows(dataTable));
			
			writeToLog($"ToolGetLookupList: Returning {rowCount} items for list '{list}'");
			
			return ToolSuccessResult(id, listData, $"Lookup list '{list}' retrieved successfully.");
			}
			catch (Exception ex)
			{
				writeToLog($"ToolGetLookupList: Exception - {ex.GetType().Name}: {ex.Message}");
				writeToLog($"ToolGetLookupList: StackTrace - {ex.StackTrace}");
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		/// <summary>
		/// Retrieves the User lookup list using the spApiAIUserLookupGet stored procedure.
		/// The first result set carries either errors or the caller's field-group flags; the second holds the users.
		/// Any column group the caller may not see is dropped before the rows are returned, so a
		/// negative flag does NOT reject the call; the users are still returned.
		/// </summary>
		private string ToolGetUserLookupList(object id, string list)
		{
			writeToLog("ToolGetUserLookupList: Method started");

			dal.RemoveParameters(false);
			dal.AddParameter("@CompanyKey", companyKey);
			dal.AddParameter("@UserKey", userKey);

			DataSet dataSet = dal.ExecuteDataset("spApiAIUserLookupGet");
			if (dataSet == null || dataSet.Tables.Count == 0)
			{
				writeToLog("ToolGetUserLookupList: spApiAIUserLookupGet returned no result sets");
				return ToolErrorResult(id, "No data found for list type 'User'.");
			}

			// Result set 1: status. An 'errorType' column means the proc rejected the request.
			DataTable statusTable = dataSet.Tables[0];
			// An errorType column in the first table marks a rejection. Each row becomes "code:
			// message", and the rows are joined with spaces.
			if (statusTable.Columns.Contains("errorType"))
			{
				StringBuilder sb = new StringBuilder();
				foreach (DataRow err in statusTable.Rows)
					sb.Append((sb.Length > 0 ? " " : "") + utl.OverrideBlank(err["errorCode"]) + ": " + utl.OverrideBlank(err["errorMessage"]));
				writeToLog("ToolGetUserLookupList: SP returned errors - " + sb.ToString());
				return ToolErrorResult(id, sb.Length > 0 ? sb.ToString() : "Access denied retrieving the User list.");
			}

			// The flags row is read only after two things are confirmed: the status table has no
			// errorType column, and a second table holds users. If the status table has columns
			// but no rows, Rows[0] below throws, and the outer catch in ToolGetLookupList turns
			// that into an internal error.
			if (dataSet.Tables.Count < 2 || dataSet.Tables[1].Rows.Count == 0)
			{
				writeToLog("ToolGetUserLookupList: No user rows returned");
				return ToolErrorResult(id, "No data found for list type 'User'.");
			}

			// Result set 1 otherwise carries the caller's field-group flags.
			DataRow flags = dataSet.Tables[0].Rows[0];
			bool hasLoginFields       = McpGetUserLookupFlag(flags, "hasLoginFields");
			bool hasBillingFields     = McpGetUserLookupFlag(flags, "hasBillingFields");
			bool hasProjectTimeFields = McpGetUserLookupFlag(flags, "hasProjectTimeFields");
			bool hasServiceFields     = McpGetUserLookupFlag(flags, "hasServiceFields");

			// Result set 2: the user rows. Strip out any column group the caller may not see.
			DataTable data = dataSet.Tables[1];
			ArrayList omitted = new ArrayList();
			if (!hasLoginFields)
			{
				// Columns are removed from the DataTable before serialisation, so hidden values
				// never reach McpGetRows.
				McpRemoveColumns(data, _userLookupLoginFields);
				omitted.Add("login/security (requires admineditlogin)");
			}
			if (!hasBillingFields)
			{
				McpRemoveColumns(data, _userLookupBillingFields);
				omitted.Add("accounting/billing (requires user_billing)");
			}
			if (!hasProjectTimeFields)
			{
				McpRemoveColumns(data, _userLookupProjectTimeFields);
				omitted.Add("projects & time defaults (requires employee_project_time)");
			}
			// Service fields are dropped without being listed in omittedFieldGroups, so the caller
			// is not told they were removed.
			if (!hasServiceFields)
				McpRemoveColumns(data, _userLookupServiceFields);

			var listData = new ASObject();
			listData.Add("list", list);
			listData.Add("items", McpGetRows(data));
			if (omitted.Count > 0)
				listData.Add("omittedFieldGroups", omitted);

			writeToLog($"ToolGetUserLookupList: Returning {data.Rows.Count} users (login={hasLoginFields}, billing={hasBillingFields}, projectTime={hasProjectTimeFields})");
			return ToolSuccessResult(id, listData, $"Lookup list '{list}' retrieved successfully.");
		}

		/// <summary>Reads a 0/1 flag column from a DataRow, defaulting to false when missing or null.</summary>
		private static bool McpGetUserLookupFlag(DataRow row, string column)
		{
			// A missing column or a NULL reads as false, so a flag the procedure does not return
			// hides that column group rather than exposing it. Any non-null value other than 1,
			// such as 2, also reads as false.
			if (!row.Table.Columns.Contains(column) || row[column] == DBNull.Value)
				return false;
			return Convert.ToInt32(row[column]) == 1;
		}

		/// <summary>Removes the named columns from a DataTable. Unknown column names are ignored.</summary>
		private static void McpRemoveColumns(DataTable dt, string[] columns)
		{
			foreach (string c in columns)
			{
				// Contains guards the Remove, since Remove throws for a column that is not in the
				// table.
				if (dt.Columns.Contains(c))
					dt.Columns.Remove(c);
			}
		}

		#endregion

		#region Approve Item Tool

		/// <summary>
		/// Approves an item via the spApiAIApproveItem stored procedure.
		/// entityKey is decrypted before the procedure call.
		/// </summary>
		private string ToolApproveItem(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolApproveItem: Method started");

				string entityType       = utl.OverrideBlank(args["entityType"]);
				string entityKey        = utl.OverrideBlank(args["entityKey"]);
				string approvalComments = utl.OverrideBlank(args["approvalComments"]);
				// A missing withChanges defaults to 0. The long is narrowed to int here and
				// widened back to long for the parameter, so values outside the int range wrap.
				int    withChanges      = (int)utl.OverrideBlank(args["withChanges"], 0L, "");

				writeToLog($"ToolApproveItem: entityType='{entityType}', entityKey='{entityKey}'");

				if (entityType.Length == 0) return ToolErrorResult(id, "entityType is required.");
				if (entityKey.Length == 0)  return ToolErrorResult(id, "entityKey is required.");

				long decryptedKey;
				try
				{
					// Decrypt failures and non-numeric plaintext both land in the catch, and both
					// are reported as one invalid-key message.
					decryptedKey = Convert.ToInt64(Decrypt(entityKey));
				}
				catch
				{
					return ToolErrorResult(id, "entityKey is invalid — the value could not be decrypted.");
				}

				writeToLog($"ToolApproveItem: Decrypted entityKey={decryptedKey}");

				dal.RemoveParameters(false);
				dal.AddParameter("@CompanyKey",       companyKey);
				dal.AddParameter("@UserKey",          userKey);
				dal.AddParameter("@EntityType",       entityType);
				dal.AddParameter("@EntityKey",        decryptedKey);
				d.AddParameter("@ApprovalComments", u.DBValue(approvalComments));
				dal.AddParameter("@WithChanges",      (long)withChanges);

				writeToLog("ToolApproveItem: Executing spApiAIApproveItem");

				DataSet resultSet = dal.ExecuteDataset("spApiAIApproveItem");

				if (resultSet == null || resultSet.Tables.Count == 0)
					return ToolErrorResult(id, "No response from database.");

				// Result table 1: error branch — errorType populated when proc rejects the request
				DataTable errTable = resultSet.Tables[0];

				// Only rows whose errorType is "error" (case-insensitive) stop the approval. Any
				// other rows in this table are kept and returned below as warnings. The loop
				// indexes errorType directly, so a first table without that column throws and
				// reaches the catch.
				foreach (DataRow row in errTable.Rows)
				{
					string errorType = utl.OverrideBlank(row["errorType"]);

					if (string.Equals(errorType, "error", StringComparison.OrdinalIgnoreCase))
					{
						string errorMessage = utl.OverrideBlank(row["errorMessage"]);
						string errorCode    = utl.OverrideBlank(row["errorCode"]);
						writeToLog($"ToolApproveItem: Error returned - [{errorCode}] {errorMessage}");
						return ToolErrorResult(id, errorMessage);
					}
				}

				// If the first table has no error rows but no second table follows, the approval
				// itself may have run. The message says so instead of reporting a failure.
				if (resultSet.Tables.Count < 2 || resultSet.Tables[1].Rows.Count == 0)
					return ToolErrorResult(id, "Approval succeeded but no confirmation data was returned.");

				// Result table 2: success — single confirmation row
				DataRow successRow = resultSet.Tables[1].Rows[0];

				string reference   = utl.OverrideBlank(successRow["reference"]);
				string statusLabel = utl.OverrideBlank(successRow["statusLabel"]);

				writeToLog($"ToolApproveItem: Successfully approved {entityType} '{reference}' - status: {statusLabel}");

				var respData = new ASObject();
				respData.Add("entityType",   entityType);
				respData.Add("entityKey",    entityKey);
				respData.Add("reference",    reference);
				respData.Add("statusLabel",  statusLabel);
				// statusLabel is lowercased for the sentence, for example "Approved" gives "has
				// been approved."
				respData.Add("message", $"{entityType} '{reference}' has been {statusLabel.ToLower()}.");

				if (errTable.Rows.Count > 0)
					respData.Add("warnings", McpGetRows(errTable));

				var dispAppr = new ASObject();
				dispAppr.Add("layout", "detail");
				dispAppr.Add("instructions", "Show a success confirmation. Display the reference number (e.g. expense envelope number, timesheet period, PO number), the entity type, and the new status label. If warnings are present, list them below the confirmation. Keep the message concise — one or two sentences.");

				return ToolSuccessResult(id, respData, "Item approved successfully.", dispAppr);
			}
			catch (Exception ex)
			{
				writeToLog($"ToolApproveItem: Exception - {ex.GetType().Name}: {ex.Message}");
				writeToLog($"ToolApproveItem: StackTrace - {ex.StackTrace}");
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		#endregion

		#region Attachment Tools (prepare_attachment)

		// Phase 1 of the agent-based upload flow. Validates the parent record, mints a presigned S3
		// PUT URL, and returns a signed finalize token. The AI then PUTs raw bytes to the URL and
		// calls the finalize endpoint with the token.

		/// <summary>
		/// MCP tool handler for prepare_attachment. Validates input, mints a presigned S3 PUT URL,
		/// and returns it together with a signed finalize token the agent must echo back.
		/// </summary>
		private string ToolPrepareAttachment(object id, ASObject args)
		{
			try
			{
				writeToLog("ToolPrepareAttachment: Method started");

				string entityName = utl.OverrideBlank(args["entity"]);
				string entityKeyStr = utl.OverrideBlank(args["entityKey"]);
				string fileName = utl.OverrideBlank(args["fileName"]);
				string contentType = utl.OverrideBlank(args["contentType"]);
				long size = utl.OverrideBlank(args["size"], 0L, "");

				long entityKeyNumeric = 0;
				if (entityKeyStr.Length > 0)
				{
					// Accept encrypted keys returned by list tools as well as raw numeric IDs.
					if (!long.TryParse(entityKeyStr, out entityKeyNumeric))
					{
						string decrypted = Decrypt(entityKeyStr);
						long.TryParse(decrypted, out entityKeyNumeric);
					}
				}

				if (entityName.Length == 0)
					return ToolErrorResult(id, "entity is required.");
				if (entityKeyNumeric <= 0)
					return ToolErrorResult(id, "entityKey is required.");
				if (fileName.Length == 0)
					return ToolErrorResult(id, "fileName is required.");
				// The limit is 25 MiB (26214400 = 25 × 1024 × 1024). A size of 0 or a negative
				// size, meaning unknown, skips the check, and the same figure is sent back as
				// maxBytes.
				if (size > 0 && size > 26214400L)
					return ToolErrorResult(id, $"File size {size} exceeds limit of {26214400L} bytes.");

				entityName = AttachmentManager.NormalizeEntity(entityName);
				if (entityName == null)
					return ToolErrorResult(id, "Unsupported entity type. Allowed: " + string.Join(", ", new List<string>(AttachmentManager.EntityAllowList)));

				string guessedType = AttachmentManager.GuessContentTypeFromFilename(fileName);
				// A caller-supplied contentType wins only if it is on the allow list. Otherwise
				// the type guessed from the file extension is used, and if neither is allowed the
				// request is rejected.
				if (contentType.Length > 0 && AttachmentManager.AllowedMime.ContainsKey(contentType))
					guessedType = contentType;
				if (string.IsNullOrEmpty(guessedType) || !AttachmentManager.AllowedMime.ContainsKey(guessedType))
					return ToolErrorResult(id, "Unsupported file type. Allowed: " + string.Join(", ", new List<string>(AttachmentManager.AllowedMime.Keys)));
				contentType = guessedType;

				// Parent-record validation runs before any S3 URL or token is minted, so a
				// rejected record never receives upload credentials.
				string validateErr = AttachmentManager.ValidateAttachable(d, u, companyKey, userKey, entityName, entityKeyNumeric);
				if (validateErr != null)
					return ToolErrorResult(id, validateErr);

				var buildInfo = AttachmentManager.BuildAttachmentPath(dwu, companyKey, entityName, entityKeyNumeric, fileName, contentType);
				// The file name comes from BuildAttachmentPath and may differ from the input, so
				// that version is the one returned as fileName.
				string s3Key = utl.OverrideBlank(buildInfo["s3Key"]);
				string folderName = utl.OverrideBlank(buildInfo["folderName"]);
				string safeFileName = utl.OverrideBlank(buildInfo["fileName"]);

				GALTEVIO.Framework.WebDAVServerOptions local_webDAVServerOpts = dwu.GetWebDAVServerOptions(companyKey, 0L);
				HttpServerUtility local_server = HttpContext.Current.Server;
				ASObject local_comps = null;
				GALTEVIO.Framework.AmazonWebDAV local_AmazonWD = GALTEVIO.Framework.AmazonWebDAV.getAmazonWD(userKey, companyKey, ref local_server, local_webDAVServerOpts, ref local_comps);
				// Without an S3 client no URL can be issued, so the request stops here before a
				// token is minted.
				if (local_AmazonWD == null)
					return ToolErrorResult(id, "Could not initialize AWS S3 client.");

				// The 10 here is meant to match expiresAt below, which is also set to 10 minutes
				// from now. The finalize token is minted with a 15-minute lifetime, which leaves a
				// window to call finalize after the PUT URL has expired. Change these three values
				// together.
				string uploadUrl = local_AmazonWD.generatePresignedPutUrl(s3Key, contentType, 10, true);
				string finalizeToken = AttachmentFinalizeToken.Mint(companyKey, userKey, entityName, entityKeyNumeric, s3Key, 15);
				string finalizeUrl = BuildFinalizeUrl();
				// expiresAt is taken after the URL is generated, so it can be a little later than
				// the URL's real expiry. It is written in round-trip "o" UTC format.
				string expiresAt = DateTime.UtcNow.AddMinutes(10).ToString("o");

				var respData = new ASObject();
				respData.Add("entity", entityName);
				respData.Add("entityKey", entityKeyNumeric);
				respData.Add("uploadUrl", uploadUrl);
				respData.Add("contentType", contentType);
				respData.Add("s3Key", s3Key);
				respData.Add("folderName", folderName);
				respData.Add("fileName", safeFileName);
				respData.Add("finalizeUrl", finalizeUrl);
				respData.Add("finalizeToken", finalizeToken);
				respData.Add("maxBytes", 26214400L);
				respData.Add("expiresAt", expiresAt);

				writeToLog($"ToolPrepareAttachment: issued package for entity={entityName}, key={entityKeyNumeric}, s3Key={s3Key}");

				// Phase-1 result. Returned to the AI that called prepare_attachment, NOT directly
				// to the user. The display surfaces the AI's next step (local attach_file tool)
				// without ever showing the URL / token / s3Key — those are credentials.
				var disp = makeDetailDisplay(
					new object[] {
						makeSection("Upload Prepared", new object[] {
							makeField("entity",    "Entity",            null),
							makeField("entityKey", "Record Key",        null),
							makeField("fileName",  "File Name",         null),
							makeField("expiresAt", "Upload URL Expires",null)
						})
					},
					"This is an intermediate result. Do NOT show the uploadUrl, finalizeUrl, finalizeToken, or s3Key to the user — those are credentials. Immediately pass them to the local `attach_file` tool to complete the upload, then summarize the result of that call.");

				return ToolSuccessResult(id, respData, "Upload package prepared", disp);
			}
			catch (Exception ex)
			{
				// The message and stack trace go to the log only. The caller receives just the
				// exception message.
				writeToLog($"ToolPrepareAttachment: Exception - {ex.GetType().Name}: {ex.Message}\n{ex.StackTrace}");
				return ToolErrorResult(id, "Error preparing attachment: " + ex.Message);
			}
		}

		/// <summary>Builds the absolute URL of the finalize endpoint from the current request.</summary>
		private string BuildFinalizeUrl()
		{
			HttpRequest req = HttpContext.Current.Request;
			// The forwarded headers are checked first so that behind a proxy the URL points at the
			// public host and scheme. The fallbacks are the Host header and then the request
			// authority.
			string host = utl.OverrideBlank(req.Headers["X-Forwarded-Host"]);
			if (host.Length == 0)
				host = utl.OverrideBlank(req.ServerVariables["HTTP_HOST"]);
			if (host.Length == 0)
				host = req.Url.Authority;
			string scheme = utl.OverrideBlank(req.Headers["X-Forwarded-Proto"]);
			if (scheme.Length == 0)
				scheme = req.IsSecureConnection ? "https" : "http";
			return scheme + "://" + host + "/api/beta1/aiattachment/finalize";
		}

		#endregion
	}
}
