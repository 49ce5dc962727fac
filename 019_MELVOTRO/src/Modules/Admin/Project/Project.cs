/*
 * Serves admin setup requests from a remoting client that sends and receives ASObject maps. The
 * requests cover servers, deliverable statuses and types, to-do statuses and types,
 * resource-manager settings, timeline segments and grid column sets. Each public handler first
 * calls initRequest and returns the prepared response if that fails, and some also check a right.
 * The handlers then run stored procedures or SQL text through the shared helper d and put the
 * results into data or response with addTable before returning setResponse. Batch editors hand a
 * DataManager and their row-level update and delete methods to updateDM, and store its result as
 * keyMap. Every database call starts with RemoveParameters and reads d.ReturnValue right after
 * executing, because d's parameters and return value are shared between calls.
 */
using System;
using System.Collections;
using com.TheSilentGroup.Fluorine;
using System.Data;
using System.Web;
using System.Web.Configuration;
using System.Security.Cryptography;
using System.Web.Security;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.Project
{
	/// <summary>
	/// Request handlers for the project admin screens; each relies on the base class for request
	/// parsing (parms), the database helper (d), the utilities (u), company and user context, and
	/// error collection through appendError.
	/// </summary>
	public class Project: TransactionEntryBase
	{
		/// <summary>
		/// Saves a batch of edited server rows; unlike the other batch editors here, it also
		/// requires the sys_admin right.
		/// </summary>
		public override ASObject updateData(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			if (!hasRight("sys_admin", true))
				return setResponseAccessDenied();
			DataManager dm = new DataManager((ASObject)parms["lines"]);
			// updateDM takes the update delegate by reference, so a local variable is needed; the
			// same method is also passed by value next to the delete method.
			DataManager.UpdateMethodCall updateMethod = updateLine;
			response["keyMap"] = updateDM(dm, "lines", "ServerKey", ref updateMethod, updateLine, deleteLine, true);
			return setResponse();

		}

		/// <summary>
		/// Writes one server row through sptServerUpdate; a blank or missing ServerKey becomes 0,
		/// and the empty-value placeholder is passed to the database through DBValue.
		/// </summary>
		private long updateLine(ASObject item)
		{
			d.RemoveParameters();
			d.AddParameter("@ServerKey", SqlDbType.Int, 16, u.OverrideBlank(item["ServerKey"], 0L, ""));
			d.AddParameter("@ServerName", SqlDbType.VarChar, 200, u.DBValue(item["ServerName"]));
			d.AddParameter("@Address", SqlDbType.VarChar, 500, u.DBValue(item["Address"]));
			d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(item["Active"]));
			d.AddParameter("@IncludeInBilling", SqlDbType.TinyInt, 16, u.DBValue(item["IncludeInBilling"]));
			// Port and the SSL flags are passed as received, without DBValue or a blank default.
			d.AddParameter("@Port", SqlDbType.Int, 16, item["Port"]);
			d.AddParameter("@UseSSL", SqlDbType.TinyInt, 16, item["UseSSL"]);
			d.AddParameter("@SecondaryAddress", SqlDbType.VarChar, 500, u.DBValue(item["SecondaryAddress"]));
			d.AddParameter("@SecondaryPort", SqlDbType.Int, 16, item["SecondaryPort"]);
			d.AddParameter("@SecondaryUseSSL", SqlDbType.TinyInt, 16, item["SecondaryUseSSL"]);
			// Records the acting user and a fixed component name alongside the row.
			d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey);
			d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "wjapp");
			d.ExecNonQuery("sptServerUpdate");
			// Any negative return from the procedure is reported as a duplicate server name for
			// this row.
			if (d.ReturnValue < 0)
			{
				appendError("This server name already exists", item, "row");
			}
			// Always returns 0 whatever the procedure returned, so the key map gets no new server
			// key from this method.
			return 0;
		}

		/// <summary>
		/// Only builds the response; no rows are deleted here, and row deletes go through
		/// deleteLine within updateData.
		/// </summary>
		public override ASObject deleteData(ASObject request)
		{
			return setResponse();
		}

		// Helper methods

		public void deleteLine(ASObject item)
		{
			d.RemoveParameters();
			d.AddParameter("@ServerKey", item["ServerKey"]);
			d.ExecNonQuery("sptServerDelete");
			if (d.ReturnValue < 0)
			{
				appendError("This server can not be deleted", item, "row");
			}
		}

		/// <summary>
		/// Lists deliverable statuses for the current company under "list".
		/// </summary>
		public ASObject loadDeliverableStatus(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey);
			addTable(d.ExecuteDataTable("sptDeliverableStatusGetList"), "list");
			return setResponse();
		}

		/// <summary>
		/// Saves a batch of deliverable status rows keyed by DeliverableStatusKey.
		/// </summary>
		public ASObject updateDeliverableStatus(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			DataManager dm = new DataManager((ASObject)parms["lines"]);
			DataManager.UpdateMethodCall updateMethod = updateDeliverableStatusLine;
			response["keyMap"] = updateDM(dm, "lines", "DeliverableStatusKey", ref updateMethod, updateDeliverableStatusLine, deleteDeliverableStatusLine, true);
			return setResponse();

		}
		
		private long updateDeliverableStatusLine(ASObject item)
		{
			// id starts as the client key (0 when blank) and is replaced by the procedure's return
			// value only on success; on failure the original key is returned with an error.
			long id = u.OverrideBlank(item["DeliverableStatusKey"], 0, "");
			d.RemoveParameters();
			d.AddParameter("@DeliverableStatusKey", id);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@StatusName", u.DBValue(item["StatusName"]));
			d.AddParameter("@IsCompleted", u.OverrideBlank(item["IsCompleted"], 0L, ""));
			d.AddParameter("@DisplayOrder", u.OverrideBlank(item["DisplayOrder"], 0L, ""));
			d.AddParameter("@IsDefault", u.OverrideBlank(item["IsDefault"], 0L, ""));
			// A blank color falls back to a fixed default color string.
			d.AddParameter("@StatusColor", u.OverrideBlank(item["StatusColor"], "#E1E1E1"));
			d.ExecNonQuery("sptDeliverableStatusUpdate");
			if (d.ReturnValue < 0)
			{
				// The error text is the code "-1" and is tied to the row's key, so the client can
				// mark that row.
				appendError("-1", "row", u.OverrideBlank(item["DeliverableStatusKey"], 0L, "").ToString(), "");
			}
			else
			{
				id = d.ReturnValue;
			}
			return id;
		}
		
		public void deleteDeliverableStatusLine(ASObject item)
		{
			d.RemoveParameters();
			// Passes the key without an @ prefix, unlike most other calls here, and reports code
			// "-2" on a negative return.
			d.AddParameter("DeliverableStatusKey", item["DeliverableStatusKey"]);
			d.ExecNonQuery("sptDeliverableStatusDelete");
			if (d.ReturnValue < 0)
			{
				appendError("-2", "row", u.OverrideBlank(item["DeliverableStatusKey"]).ToString(), "");
			}
		}

		/// <summary>
		/// Moves the dragged status (dragKey) to displayOrder, and the procedure's result set is
		/// sent back as the refreshed "list".
		/// </summary>
		public ASObject updateDeliverableStatusOrder(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@CompanyKey",companyKey);
			d.AddParameter("@InsertedDeliverableStatusKey", parms["dragKey"]);
			d.AddParameter("@InsertedDisplayOrder", parms["displayOrder"]);
			addTable(d.ExecuteDataTable("sptDeliverableStatusUpdateDisplayOrder"), "list");
			return setResponse();
		}
		 
		/// <summary>
		/// Loads deliverable types and adds two text columns that hold each type's approval users
		/// and notify users.
		/// </summary>
		public ASObject loadDeliverableType(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey);
			DataTable dtDeliverableTypes = d.ExecuteDataTable("sptDeliverableTypeGetList");
			// The extra columns are added only when rows exist, so an empty result goes back
			// without them.
			if(dtDeliverableTypes.Rows.Count > 0)
			{
				dtDeliverableTypes.Columns.Add("ApproversFromAllSteps", typeof(string));
				dtDeliverableTypes.Columns.Add("NotifyFromAllSteps", typeof(string));
				// Runs one approval lookup per type row, so the number of queries grows with the
				// number of types.
				foreach (DataRow dr in dtDeliverableTypes.Rows) {
					d.RemoveParameters();
					d.AddParameter("@Entity", "DeliverableType");
					d.AddParameter("@EntityKey", dr["DeliverableTypeKey"]);
					DataSet ds = d.ExecuteDataset("sptApprovalGetGenericList");
					string approvers = "";
					// Table 1 of the approval result supplies the approver names and table 2 the
					// notify names; each name is followed by ", ".
					foreach (DataRow drUser in ds.Tables[1].Rows) {
						approvers += Convert.ToString(drUser["UserName"]) + ", ";
					}
					// Cuts off the trailing separator, for example "Ann, Bob, " becomes "Ann,
					// Bob"; when there are no rows the empty string is kept.
					if (approvers.Length > 0) {
						approvers = approvers.Substring(0, approvers.Length - 2);
					}
					dr["ApproversFromAllSteps"] = approvers;
					string notify = "";
					foreach (DataRow drUser in ds.Tables[2].Rows) {
						notify += Convert.ToString(drUser["UserName"]) + ", ";
					}
					if (notify.Length > 0) {
						notify = notify.Substring(0, notify.Length - 2);
					}
					dr["NotifyFromAllSteps"] = notify;
				}
			}
            addTable(dtDeliverableTypes, "list");
            return setResponse();
		}
		
		/// <summary>
		/// Saves a batch of deliverable type rows keyed by DeliverableTypeKey.
		/// </summary>
		public ASObject updateDeliverableType(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			DataManager dm = new DataManager((ASObject)parms["lines"]);
			DataManager.UpdateMethodCall updateMethod = updateDeliverableTypeLine;
			response["keyMap"] = updateDM(dm, "lines", "DeliverableTypeKey", ref updateMethod, updateDeliverableTypeLine, deleteDeliverableTypeLine, true);
			return setResponse();

		}
		
		/// <summary>
		/// Same key handling as the status line: 0 for new rows, replaced by the return value on
		/// success.
		/// </summary>
		private long updateDeliverableTypeLine(ASObject item)
		{
			long id = u.OverrideBlank(item["DeliverableTypeKey"], 0, "");
			d.RemoveParameters();
			d.AddParameter("@DeliverableTypeKey", id);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@TypeName", u.DBValue(item["TypeName"]));
			d.AddParameter("@DisplayOrder", u.OverrideBlank(item["DisplayOrder"],0L,""));
			d.AddParameter("@TypeColor", u.OverrideBlank(item["TypeColor"], "#ffffff"));
			d.AddParameter("@Description", u.DBValue(item["Description"]));
			// A blank Active flag defaults to 1 here.
			d.AddParameter("@Active", u.OverrideBlank(item["Active"],1L,""));
			d.ExecNonQuery("sptDeliverableTypeUpdate");
			if (d.ReturnValue < 0)
			{
				appendError("-1", "row", u.OverrideBlank(item["DeliverableTypeKey"], 0L, "").ToString(), "");
			}
			else
			{
				id = d.ReturnValue;
			}
			return id;
		}
		
		/// <summary>
		/// Deletes a type within the company; return -5 gets a readable in-use message, and any
		/// other negative gets code "-2".
		/// </summary>
		public void deleteDeliverableTypeLine(ASObject item)
		{
			d.RemoveParameters();
			d.AddParameter("DeliverableTypeKey", item["DeliverableTypeKey"]);
			d.AddParameter("CompanyKey", companyKey);
			d.ExecNonQuery("sptDeliverableTypeDelete");
			if (d.ReturnValue < 0)
			{
				if (d.ReturnValue == -5){
					appendError("This Type is currently on Deliverable(s) and can not be deleted", "row", u.OverrideBlank(item["DeliverableTypeKey"]).ToString(), "");
				}
				else
				{
					appendError("-2", "row", u.OverrideBlank(item["DeliverableTypeKey"]).ToString(), "");
				}
			}
		}

		/// <summary>
		/// Reorders deliverable types the same way as statuses and returns the refreshed list.
		/// </summary>
		public ASObject updateDeliverableTypeOrder(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@CompanyKey",companyKey);
			d.AddParameter("@InsertedDeliverableTypeKey", parms["dragKey"]);
			d.AddParameter("@InsertedDisplayOrder", parms["displayOrder"]);
			addTable(d.ExecuteDataTable("sptDeliverableTypeUpdateDisplayOrder"), "list");
			return setResponse();
		}

		/// <summary>
		/// Returns the approval step list for one deliverable type as "approvalSteps", using the
		/// same procedure as loadDeliverableType but as a single table.
		/// </summary>
		public ASObject getApprovalSteps(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@Entity", "DeliverableType");
			d.AddParameter("@EntityKey", parms["DeliverableTypeKey"]);
			DataTable dt = d.ExecuteDataTable("sptApprovalGetGenericList");
			data.Add("approvalSteps", dt);

			return setResponse();
		}
		
		/// <summary>
		/// Copies a deliverable type: it inserts the new type, then its approval steps with their
		/// users and notify users, then the fields of its custom field set.
		/// </summary>
		public ASObject copyDeliverableType(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			int copyDeliverableTypeKey = Convert.ToInt32(parms["copyDeliverableTypeKey"]);
			string typeName = u.OverrideBlank(parms["typeName"],"");
			string copyTypeName = u.OverrideBlank(parms["copyTypeName"],"");
			// The new type goes one place after currentDisplayNumber, for example 4 becomes 5; a
			// value outside the short range makes Convert.ToInt16 throw.
			short currentDisplayNumber = Convert.ToInt16(u.OverrideBlank(parms["currentDisplayNumber"],0L,""));
			currentDisplayNumber = (short)(currentDisplayNumber + 1);

			//get copy
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@TypeName", copyTypeName);
			d.AddParameter("@DeliverableTypeKey", copyDeliverableTypeKey);
			// Reads the source type by both name and key; its FieldSetKey is kept for the field
			// copy at the end.
			ASObject copyOriginal = getASObjectFromDataRow(d.ExecuteDataRow("sptDeliverableTypeGetByTypeName"), false);
			long copyOriginalFieldSetKey = Convert.ToInt64(copyOriginal["FieldSetKey"]);
			CFManager cf = new CFManager();

			//insert new DeliverableType
			int newKey = 0;
			string newTypeName = "Copy Of " + copyTypeName;
			// An exception from the insert is recorded, but execution falls through to the
			// return-value check below.
			try
			{
				d.RemoveParameters();
				d.AddParameter("@DeliverableTypeKey", 0);
				d.AddParameter("@CompanyKey", companyKey);
				// Uses the typeName supplied by the client when it is not blank, otherwise "Copy
				// Of " plus the source name.
				d.AddParameter("@TypeName", u.DBValue(u.OverrideBlank(typeName,newTypeName)));
				d.AddParameter("@DisplayOrder", currentDisplayNumber);
				d.AddParameter("@TypeColor", u.OverrideBlank(copyOriginal["TypeColor"], "#ffffff"));
				d.AddParameter("@Description", u.DBValue(copyOriginal["Description"]));
				d.AddParameter("@Active", u.OverrideBlank(copyOriginal["Active"],1L,""));
				d.ExecNonQuery("sptDeliverableTypeUpdate");
			}
			catch(Exception e)
			{
				appendError(e.Message, "row", "");
			}
			// On a negative return, codes -1 and -2 are reported and the copy stops before any
			// steps or fields are copied.
			if (d.ReturnValue < 0)
			{
				if (d.ReturnValue == -1)
				{
					appendError("-1", "row", "");
				}
				if (d.ReturnValue == -2)
				{
					appendError("-2", "row", "");
				}
				return setResponse();
			}
			else
			{
				newKey = Convert.ToInt32(d.ReturnValue);
				// The new key is returned to the client in data and is used as the EntityKey of
				// every copied step.
				data["DeliverableTypeKey"] = newKey;
			}

			//copy field set
			long fieldSetKey = cf.GetNewFieldSetKey("DeliverableType", newKey, "DeliverableType", (long)userKey);
			d.RemoveParameters();
			// Selects the source type's approval step definitions in display order, with a text
			// label for Action and a comma-joined list of assigned user names.
			string sql = " SELECT * ";
			sql += " ,(Case Action When 1 then 'Edit' when 2 then 'Approve' when 3 then 'Notify' end) as ActionText ";
			sql += " , Substring((Select ', '+u.FirstName + ' ' + u.LastName AS [text()] From tApprovalStepUserDef asud (nolock) inner join tUser u (nolock) on asud.AssignedUserKey = u.UserKey ";
			sql += " Where asud.ApprovalStepDefKey = asd.ApprovalStepDefKey ORDER BY asud.DisplayOrder For XML PATH ('') ), 3, 4000) as Users ";
			// Each loop below inserts one step and then copies that step's user and notify lists.
			sql += " from tApprovalStepDef asd (nolock) WHERE Entity = 'DeliverableType' and EntityKey = " + copyDeliverableTypeKey.ToString() + " ";
            sql += " Order By asd.DisplayOrder";
            Array approvalSteps = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, sql));

            foreach (ASObject asdd in approvalSteps)
            {
                // The source step key is kept so this step's user and notify lists can still be
                // read after d's parameters are cleared.
                object approvalStepDefKey = asdd["ApprovalStepDefKey"];
				long newApprovalStepDefKey = 0;

				d.RemoveParameters();
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(companyKey));
                d.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(asdd["Entity"]));
                d.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(newKey));
                d.AddParameter("@Subject", u.DBValue(asdd["Subject"]));
                d.AddParameter("@Action", SqlDbType.SmallInt, 16, u.DBValue(asdd["Action"]));
                d.AddParameter("@Instructions", u.DBValue(asdd["Instructions"]));
                d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, u.DBValue(asdd["EnableRouting"]));
                d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, u.DBValue(asdd["AllApprove"]));
                // The new step's key comes back through this output parameter, not through the
                // return value.
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, u.DBValue(asdd["DaysToApprove"]));
                d.AddParameter("@ApprovalUsers", u.DBValue(asdd["ApprovalUsers"]));
                d.AddParameter("@NotifyUsers", u.DBValue(asdd["NotifyUsers"]));
                d.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, u.OverrideBlank(asdd["AlwaysContinueToNext"], 0L, ""));
                d.ExecNonQuery("sptApprovalStepDefInsert");

                // When a step insert fails, its users are not copied; only return -1 adds an
                // error, and the loop goes on to the next step.
                if (d.ReturnValue < 0)
                {
                    if (d.ReturnValue == -1)
                    {
                        appendError("-4", "row");
                    }
                }
                else
                {
                    // Read before the RemoveParameters below, which clears the output parameter
                    // that holds the new key.
                    newApprovalStepDefKey = Convert.ToInt64(d.GetParameterValue("@oIdentity"));

					//Copy the users
					d.RemoveParameters();
					d.AddParameter("@CompanyKey", companyKey);
					d.AddParameter("@ApprovalStepDefKey", approvalStepDefKey);
            		Array asd = u.getArrayFromDataTable(d.ExecuteDataTable("sptApprovalStepUserDefGetList"));
					// Display orders are renumbered from 1 in the order the list procedure returns
					// them, so gaps in the source order are not kept.
					int disp = 1;
					foreach (ASObject asu in asd) {
						d.RemoveParameters();
						d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, u.DBValue(newApprovalStepDefKey));
						d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(asu["AssignedUserKey"]));
						d.AddParameter("@DisplayOrder", disp);
						// A blank Entity on a source user row defaults to "User".
						d.AddParameter("@Entity", u.OverrideBlank(asu["Entity"],"User"));
						d.ExecNonQuery("sptApprovalStepUserDefInsert");
				
						disp++;
						// ReturnValue still belongs to the insert just run, because the increment
						// above does not touch d.
						if (d.ReturnValue < 0){
							if (d.ReturnValue == -1)
							{
								appendError("-5", "row");
							}
						}
					}

					//Copy the notify users
					d.RemoveParameters();
					d.AddParameter("@CompanyKey", companyKey);
					d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, approvalStepDefKey);
					DataView asndView = d.ExecuteDataView("sptApprovalStepNotifyDefGetList");
					// The notify list is copied the same way, with its own numbering restarted at
					// 1.
					disp = 1;
					foreach (DataRowView asnd in asndView) {
						d.RemoveParameters();
						d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, newApprovalStepDefKey);
						d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, u.DBValue(asnd["AssignedUserKey"]));
						d.AddParameter("@DisplayOrder", disp);
						d.AddParameter("@Entity", u.OverrideBlank(asnd["Entity"],"User"));
						d.ExecNonQuery("[sptApprovalStepNotifyDefInsert]");
				
						disp++;
						if (d.ReturnValue < 0)
						{
							if (d.ReturnValue == -1)
							{
								appendError("-1015", "row");
							}
						}
					}
                }
			}
            
			//Copy Field Set
			d.RemoveParameters();
			// Reads the fields of the source type's original field set.
			d.AddParameter("@FieldSetKey", copyOriginalFieldSetKey);
            Array fields = u.getArrayFromDataTable(d.ExecuteDataTable("spCF_GetFieldSetFields"));
			sql = "";
			foreach (ASObject field in fields) {
				// Builds one INSERT per field into the new field set, all joined into a single
				// batch.
				sql += "INSERT INTO tFieldSetField (FieldSetKey, FieldDefKey, DisplayOrder) VALUES (" + fieldSetKey.ToString() + "," + u.SQLKey(field["FieldDefKey"]) + "," + u.SQLNumber(field["DisplayOrder"]) + ");";
			}
			// An empty field list sends no command.
			if (sql != "")
			{
				d.ExecNonQuery(CommandType.Text, sql, true);
			}

			return setResponse();
		}
		
		/// <summary>
		/// Lists to-do statuses for the company; Mode defaults to 1 when blank.
		/// </summary>
		public ASObject loadToDoStatus(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@Entity", "ToDo");
			d.AddParameter("@Mode", u.OverrideBlank(parms["Mode"],1L,""));
			addTable(d.ExecuteDataTable("sptActivityStatusGetList"), "list");
			return setResponse();
		}

		public ASObject updateToDoStatus(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			DataManager dm = new DataManager((ASObject)parms["lines"]);
			DataManager.UpdateMethodCall updateMethod = updateIssueStatusLine;
			response["keyMap"] = updateDM(dm, "lines", "ActivityStatusKey", ref updateMethod, updateIssueStatusLine, deleteIssueStatusLine, true);
			return setResponse();

		}
		
		/// <summary>
		/// Same key handling as the other line updaters: 0 for new rows, then replaced by the
		/// return value on success.
		/// </summary>
		private long updateIssueStatusLine(ASObject item)
		{
			long id = u.OverrideBlank(item["ActivityStatusKey"], 0, "");
			d.RemoveParameters();
			d.AddParameter("@ActivityStatusKey", id);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@StatusName", u.DBValue(item["StatusName"]));
			d.AddParameter("@ActivityTypeKey", u.DBValue(item["ActivityTypeKey"],0));
			d.AddParameter("@AssignToKey", u.DBValue(item["AssignToKey"],0));
			d.AddParameter("@IsCompleted", u.OverrideBlank(item["IsCompleted"], 0L, ""));
			d.AddParameter("@DisplayOrder", u.OverrideBlank(item["DisplayOrder"], 0L, ""));
			d.AddParameter("@IsDefault", u.OverrideBlank(item["IsDefault"], 0L, ""));
			// A blank status color is sent as an empty string, not as a default color.
			d.AddParameter("@StatusColor", u.OverrideBlank(item["StatusColor"],""));
			d.AddParameter("@Entity", "ToDo");
			d.ExecNonQuery("sptActivityStatusUpdate");
			if (d.ReturnValue < 0)
			{
				appendError("-1", "row", u.OverrideBlank(item["ActivityStatusKey"], 0L, "").ToString(), "");
			}
			else
			{
				id = d.ReturnValue;
			}
			return id;
		}
		
		/// <summary>
		/// Deletes a to-do status; every negative return is reported as the default status that
		/// cannot be deleted.
		/// </summary>
		public void deleteIssueStatusLine(ASObject item)
		{
			d.RemoveParameters();
			d.AddParameter("@ActivityStatusKey", item["ActivityStatusKey"]);
			d.AddParameter("@Entity", "ToDo");
			d.ExecNonQuery("sptActivityStatusDelete");
			if (d.ReturnValue < 0)
			{
				appendError("This status can not be deleted because it is the default status", "row", u.OverrideBlank(item["ActivityStatusKey"], 0L, "").ToString(), "");
			}
		}

		/// <summary>
		/// Reorders to-do statuses from dragKey and displayOrder and returns the refreshed list.
		/// </summary>
		public ASObject updateToDoStatusOrder(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@CompanyKey",companyKey);
			d.AddParameter("@InsertedActivityStatusKey", parms["dragKey"]);
			d.AddParameter("@InsertedDisplayOrder", parms["displayOrder"]);
			d.AddParameter("@Entity", "ToDo");
			addTable(d.ExecuteDataTable("sptActivityStatusUpdateDisplayOrder"), "list");
			return setResponse();
		}
		
		/// <summary>
		/// Lists to-do activity types for the company.
		/// </summary>
		public ASObject loadToDoType(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@Entity", "ToDo");
			addTable(d.ExecuteDataTable("sptActivityTypeGetList"), "list");
			return setResponse();
		}
		
		/// <summary>
		/// Saves a batch of to-do type rows keyed by ActivityTypeKey.
		/// </summary>
		public ASObject updateToDoType(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			DataManager dm = new DataManager((ASObject)parms["lines"]);
			DataManager.UpdateMethodCall updateMethod = updateToDoTypeLine;
			response["keyMap"] = updateDM(dm, "lines", "ActivityTypeKey", ref updateMethod, updateToDoTypeLine, deleteToDoTypeLine, true);
			return setResponse();

		}
		
		private long updateToDoTypeLine(ASObject item)
		{
			long id = u.OverrideBlank(item["ActivityTypeKey"], 0, "");
			d.RemoveParameters();
			d.AddParameter("@ActivityTypeKey", id);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@TypeName", u.DBValue(item["TypeName"]));
			// A blank Active flag defaults to 0 here, unlike deliverable types, where it defaults
			// to 1.
			d.AddParameter("@Active", u.OverrideBlank(item["Active"],0L,""));
			d.AddParameter("@AutoRollDate", u.OverrideBlank(item["AutoRollDate"], 0L, ""));
			d.AddParameter("@TypeColor", u.DBValue(item["TypeColor"]));
			d.AddParameter("@DefaultStatusKey", u.DBValue(item["DefaultStatusKey"]));
			d.AddParameter("@Entity", "ToDo");
			d.ExecNonQuery("sptActivityTypeUpdate");
			if (d.ReturnValue < 0)
			{
				appendError("-1", "row", u.OverrideBlank(item["ActivityTypeKey"], 0L, "").ToString(), "");
			}
			else
			{
				id = d.ReturnValue;
			}
			return id;
		}
		
		/// <summary>
		/// Deletes a to-do type and reports code "-2" on a negative return.
		/// </summary>
		public void deleteToDoTypeLine(ASObject item)
		{
			d.RemoveParameters();
			d.AddParameter("@ActivityTypeKey", item["ActivityTypeKey"]);
			d.ExecNonQuery("sptActivityTypeDelete");
			if (d.ReturnValue < 0)
			{
				appendError("-2", "row", u.OverrideBlank(item["ActivityTypeKey"], 0L, "").ToString(), "");
			}
		}

		/// <summary>
		/// Loads task user status defaults for the company and builds a group list for the client.
		/// </summary>
		public ASObject loadRMSettings(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;

			d.RemoveParameters();
			d.AddParameter("@EntityKey", companyKey);
			d.AddParameter("@ReturnAll", 1);
			DataSet ds = d.ExecuteDataset("sptTaskUserStatusLoadDefaults");
			// The first table holds every status row, both company level and group level, because
			// ReturnAll is 1.
			data["statuses"] = ds.Tables[0];
			DataTable dtgroups = ds.Tables[1];
			DataView dvStatus = ds.Tables[0].DefaultView;

			ArrayList arrGroups = new ArrayList();

			// The first entry stands for the company itself, with GroupKey set to the company key
			// and no override.
			ASObject companyOverrides = new ASObject();
			companyOverrides["GroupKey"] = companyKey;
			companyOverrides["Label"] = "Company Defaults";
			companyOverrides["OverrideCompany"] = 0;
			arrGroups.Add(companyOverrides);
			foreach (DataRow dr in dtgroups.Rows)
			{
				ASObject asdr = new ASObject();
				// Each group entry starts as a copy of the company entry and then gets its own key
				// and label.
				u.mergeASObjects(companyOverrides, ref asdr);
				// Filters the status view to this group's rows; only the view is filtered, so the
				// table in data["statuses"] keeps all rows.
				dvStatus.RowFilter = "EntityKey = " + Convert.ToString(dr["SecurityGroupKey"]);
				// A group with at least one status row of its own is marked as overriding the
				// company; for example, group 12 with two rows gets OverrideCompany 1.
				if (dvStatus.Count > 0)
				{
					asdr["OverrideCompany"] = 1;
				}
				asdr["GroupKey"] = dr["SecurityGroupKey"];
				asdr["Label"] = dr["GroupName"];
				arrGroups.Add(asdr);
			}
			data["groups"] = arrGroups.ToArray();

			return setResponse();
		}

		//TIMELINE APP SEGMENT SETUP

		public ASObject loadTimelineSegments(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			if (!checkAccess("", 0, "adminsetup_globaloptionslists", true, false, false, ""))
				return setResponseAccessDenied();

			packageSetup(data, "", "adminsetup_billing", "", "timelineSegmentsSetup", "");

			d.RemoveParameters();
			d.AddParameter("@List", "tTimelineSegment");
			// Passes a null CheckTime to spInitLoad.
			d.AddParameter("@CheckTime", DBNull.Value);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@UserKey", userKey);

			addTable(d.ExecuteDataTable("spInitLoad"), "list");

			return setResponse();
		}

		/// <summary>
		/// Saves a batch of timeline segment rows; this updateDM call passes false as the final
		/// argument, where the other batch editors pass true.
		/// </summary>
		public ASObject updateTimelineSegment(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			if (!hasRight("adminsetup_globaloptionslists", true))
				return setResponseAccessDenied();
			DataManager dm = new DataManager((ASObject)parms["lines"]);
			DataManager.UpdateMethodCall updateMethod = updateTimelineSegmentLine;
			response["keyMap"] = updateDM(dm, "lines", "TimelineSegmentKey", ref updateMethod, updateTimelineSegmentLine, deleteTimelineSegmentLine, false);
			return setResponse();

		}

		/// <summary>
		/// Validates and writes one segment; it returns the procedure's return value, or -1 on a
		/// validation failure or an exception.
		/// </summary>
		private long updateTimelineSegmentLine(ASObject dataItem)
		{
			try
			{
				// A name with special characters is rejected before any database call; a negative
				// key gives the error an "insert" context, any other key an "update" context.
				if (u.SpecialCharacters(u.OverrideBlank(dataItem["SegmentName"], ""), ""))
				{
					if (u.OverrideBlank(dataItem["TimelineSegmentKey"], 0, "") < 0)
					{
						appendError("The Segment Name cannot contain any special characters '@#$%^&*(){}[];?", "insert", Convert.ToString(dataItem["TimelineSegmentKey"]));
						return -1;
					}
					else
					{
						appendError("The Segment Name cannot contain any special characters '@#$%^&*(){}[];?", "update", Convert.ToString(dataItem["TimelineSegmentKey"]));
						return -1;
					}
				}

				d.RemoveParameters();
				d.AddParameter("@TimelineSegmentKey", u.OverrideBlank(dataItem["TimelineSegmentKey"], 0, ""));
				d.AddParameter("@CompanyKey", companyKey);
				// The name is passed through FileSystemSafe with "_" as the replacement before it
				// is stored.
				d.AddParameter("@SegmentName", u.DBValue(u.OverrideBlank(u.FileSystemSafe(Convert.ToString(dataItem["SegmentName"]), "_"))));
				d.AddParameter("@SegmentColor", u.DBValue(u.OverrideBlank(dataItem["SegmentColor"], 0, "")));
				d.AddParameter("@DisplayName", u.DBValue(u.OverrideBlank(dataItem["DisplayName"])));
				d.AddParameter("@Description", u.DBValue(u.OverrideBlank(dataItem["Description"])));

				d.ExecNonQuery("sptTimelineSegmentUpdate");
				long result = d.ReturnValue;
				if (result < 0)
				{
					long lErr = result;
					// Only -1 gets an error message; other negative results are returned without
					// one.
					switch (lErr)
					{
						case -1: appendError(Convert.ToString(d.ReturnValue), "row", Convert.ToString(dataItem["TimelineSegmentKey"]), "adminTimelineSectionUpdate"); break;
					}
				}
				return result;
			}
			catch (Exception e)
			{
				appendError(e.Message, "row", "");
				return -1;
			}
		}

		/// <summary>
		/// Deletes one segment by key; the return value is not checked.
		/// </summary>
		private void deleteTimelineSegmentLine(ASObject dataItem)
		{

			long id = u.OverrideBlank(dataItem["TimelineSegmentKey"], 0, "");

			d.RemoveParameters();
			d.AddParameter("@TimelineSegmentKey", id);
			d.ExecNonQuery("sptTimelineSegmentDelete");

		}

		/// <summary>
		/// Sets the timeline segment on every task in the company that matches the search, and
		/// returns how many tasks matched.
		/// </summary>
		public ASObject assignTimelineSegmentLine(ASObject request)
		{
			if (!initRequest(request, true, false))
				return setResponse();
			if (!hasRight("adminsetup_globaloptionslists", true))
				return setResponseAccessDenied();
			ASObject findParams = (ASObject)parms["item"];

			// Keeps the connection open so the #TaskKeys temporary table, which SQL Server scopes
			// to the session, lasts across the following statements.
			d.AutoCloseConnection = false;
			d.RemoveParameters();
			try
			{
				// Creating the table fails if it already exists in this session; in that case its
				// rows are cleared and it is reused.
				d.ExecNonQuery(CommandType.Text, "CREATE TABLE #TaskKeys (TaskKey int null)");
			}
			catch (Exception)
			{
				try
				{
					d.ExecNonQuery(CommandType.Text, "DELETE #TaskKeys");
				}
				catch (Exception)
				{
					appendError("Error assigning timeline segments", "row");
					return setResponse();
				}
			}

			d.RemoveParameters();
			d.AddParameter("@companyKey", companyKey.ToString());
			string sql = "INSERT #TaskKeys SELECT t.TaskKey FROM tTask t (nolock) INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey WHERE p.CompanyKey = @companyKey";
			// AssignTo 1, the default, matches on TaskID; any other value matches on TaskName,
			// always in upper case.
			if ((u.OverrideBlank(findParams["AssignTo"], 1, "") == 1)) // by taskID
			{
				sql += " AND UPPER(t.TaskID)";
			}
			else // task name
			{
				sql += " AND UPPER(t.TaskName)";
			}

			// The criteria are upper-cased to match the UPPER() comparison, so the search ignores
			// case.
			string searchString = u.OverrideBlank(findParams["Criteria"]).ToUpper();

			d.AddParameter("@criteria", searchString);

			// Search type 1 is an exact match, 2 a prefix match and 3 a contains match; for
			// example, type 2 with "ab" becomes LIKE 'AB' + '%' on the chosen column.
			switch (u.OverrideBlank(findParams["SearchTypeKey"], 1, ""))
			{
				case 1:
					sql += " = @criteria";
					break;
				case 2:
					sql += " LIKE @criteria + '%'";
					break;
				case 3:
					sql += " LIKE '%' + @criteria + '%'";
					break;
				default:
					break;
			}

			// The project type filter is added only when both ProjectType and ProjectTypeKey are
			// nonzero.
			if ((u.OverrideBlank(findParams["ProjectType"], 0L, "") != 0) && (u.OverrideBlank(findParams["ProjectTypeKey"], 0L, "") != 0))
			{
				d.AddParameter("@projectTypeKey", findParams["ProjectTypeKey"]);
				sql += " AND ProjectTypeKey = @projectTypeKey";
			}
			d.ExecNonQuery(CommandType.Text, sql);

			long taskCount = 0;
			DataRow dr = d.ExecuteDataRow(CommandType.Text, "SELECT COUNT(*) AS TaskCount FROM #TaskKeys");
			// Reads the count only when the query returned a row; otherwise 0 is sent.
			if (d.Populated)
			{
				taskCount = u.OverrideNull(dr["TaskCount"], 0L);
			}
			data["count"] = taskCount;

			d.RemoveParameters();
			d.AddParameter("@timelineSegmentKey", u.OverrideBlank(findParams["TimelineSegmentKey"], 0, "").ToString());

			// Sets the chosen segment on every task collected in #TaskKeys.
			sql = "UPDATE tTask SET TimelineSegmentKey = @timelineSegmentKey from tTask t (nolock) INNER JOIN #TaskKeys ON t.TaskKey = #TaskKeys.TaskKey";
			d.ExecNonQuery(CommandType.Text, sql);


			// Restores automatic closing after the last statement that uses the temporary table.
			d.AutoCloseConnection = true;

			return setResponse();

		}

		#region GridColSet
		/// <summary>
		/// Loads the column definitions for a grid and adds custom field columns, then the saved
		/// column sets, their security and the company preference.
		/// </summary>
		public ASObject loadGridColSets(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;

			packageSetup(data, "", "", "", Convert.ToString(parms["sessionGroup"]), "");

			d.RemoveParameters();
			d.AddParameter("@SessionID", u.OverrideBlank(parms["entity"]));
			d.AddParameter("@GroupID", u.OverrideBlank(parms["sessionGroup"]));
			// ValueList holds the grid's column list as text; CFEntity1 and CFPrefix1 control
			// whether custom fields are added and how they are named.
			DataRow dr = d.ExecuteDataRow(CommandType.Text, "Select ValueList, CFEntity1, CFPrefix1 from tAppSetting Where SessionID = @SessionID AND GroupID = @GroupID");
			string cols = Convert.ToString(dr["ValueList"]);
			if (u.OverrideNull(dr["CFEntity1"]).Length > 0)
			{
				d.RemoveParameters();
				d.AddParameter("@Entity", dr["CFEntity1"]);
				d.AddParameter("@EntityKey", companyKey);
				//get the custom fields for the current entity
				DataTable dtFields = d.ExecuteDataTable("spCF_GetFieldDefs");
				ASObject groups = new ASObject(); // used to see if we've already received a field with the same id
				string customCols = "";
				foreach (DataRow drField in dtFields.Rows)
				{

					// Field definitions can repeat a FieldDefKey, and only the first row for each
					// key is used.
					if (!groups.ContainsKey(Convert.ToString(drField["FieldDefKey"])))
					{
						groups[Convert.ToString(drField["FieldDefKey"])] = 1;
						//check the displayType, if its one of the ids we don't want then we skip it
						if ((((Convert.ToInt32(drField["DisplayType"]) < 11) && (Convert.ToInt32(drField["DisplayType"]) != 8)) || (Convert.ToInt32(drField["DisplayType"]) > 12)))
						{
							// Column ids take the form CF_ plus an optional prefix and underscore
							// plus the field name; for example, prefix P and field Cost give
							// CF_P_Cost.
							string col = "CF_";
							if (u.OverrideNull(dr["CFPrefix1"]).Length > 0)
							{
								col += dr["CFPrefix1"] + "_";
							}
							col = col + Convert.ToString(drField["FieldName"]);
							customCols += "\r\n,{id:  \"" + col + "\", label:\"" + col + "\"}";
						}
					}


				}

				if (customCols.Length > 0)
				{
					// Inserts the custom entries before "]" in the column list text; every "]" in
					// the text is replaced.
					cols = cols.Replace("]",(customCols + "]"));
				}
			}
			data["columns"] = cols;

			d.RemoveParameters();
			d.AddParameter("@Entity", parms["entity"]);
			d.AddParameter("@EntityKey", companyKey);


			addTable(d.ExecuteDataTable("sptGridColSetGet"), "list");
			addTable(d.ExecuteDataTable("sptGridColSetSecurityGet"), "security");
			data["preference"] = u.getASObjectFromDataRow(f.GetPreferenceRow(companyKey), false);

			return setResponse();

		}

		/// <summary>
		/// Returns the company's active security groups that are not already in the client's
		/// existingSecurityGroups list.
		/// </summary>
		public ASObject getAvailableSecurityList(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;

			Array existingGroups = (Array)parms["existingSecurityGroups"];
			Hashtable htExisting = new Hashtable();

			foreach (ASObject asoGroup in existingGroups)
			{
				// Keys are stored as "sg" plus the group key, and a missing key becomes "sg0";
				// repeated groups are added only once.
				string key = "sg" + u.OverrideBlank(asoGroup["SecurityGroupKey"], 0, "").ToString();
				if (!htExisting.Contains(key))
				{
					htExisting.Add(key, true);
				}
			}

			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@Active", 1);
			Array groups = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"), false);
			ArrayList availGroups = new ArrayList();
			foreach (ASObject asoGroup in groups)
			{
				if (!htExisting.Contains("sg" + u.OverrideBlank(asoGroup["SecurityGroupKey"], 0, "").ToString()))
				{
					ASObject avail = new ASObject();
					avail["SecurityGroupKey"] = u.OverrideBlank(asoGroup["SecurityGroupKey"], 0, "");
					avail["GroupName"] = u.OverrideBlank(asoGroup["GroupName"]);
					availGroups.Add(avail);
				}
			}

			response["SecurityGroups"] = availGroups.ToArray();

			return setResponse();
		}

		/// <summary>
		/// Adds one security link per group in the request to the given column set.
		/// </summary>
		public ASObject addSecurityAccess(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			Array groups = (Array)parms["groups"];
			long gridColSetKey = Convert.ToInt64(parms["gridColSetKey"]);
			foreach (ASObject group in groups)
			{
				d.RemoveParameters();
				d.AddParameter("@GridColSetKey", gridColSetKey);
				d.AddParameter("@SecurityGroupKey", group["SecurityGroupKey"]);
				d.ExecNonQuery("sptGridColSetSecurityInsert");
			}
			return setResponse();
		}

		/// <summary>
		/// Removes one security group's access to one column set.
		/// </summary>
		public ASObject deleteSecurityAccess(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			d.RemoveParameters();
			d.AddParameter("@GridColSetKey", parms["gridColSetKey"]);
			d.AddParameter("@SecurityGroupKey", parms["securityGroupKey"]);
			d.ExecNonQuery("sptGridColSetSecurityDelete");
			return setResponse();
		}

		/// <summary>
		/// Creates a column set; a null GridColSetKey asks sptGridColSetUpdate for a new row, which
		/// comes back as newItem.
		/// </summary>
		public ASObject addColumnSet(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			if (!checkAccess("", 0, "adminsetup_globaloptionslists", true, false, false, ""))
				return setResponseAccessDenied();

			d.RemoveParameters();
			d.AddParameter("@GridColSetKey", DBNull.Value);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@Entity", parms["entity"]);
			d.AddParameter("@EntityKey", companyKey);
			d.AddParameter("@SetName", parms["setName"]);
			d.AddParameter("@Columns", u.DBValue(parms["fields"]));
			d.AddParameter("@LockedCols", u.OverrideBlank(parms["lockedCols"], 0L, ""));
			data["newItem"] = d.ExecuteASObject("sptGridColSetUpdate");
			// The new key is read from the returned row and used for the security links.
			long gridColSetKey = Convert.ToInt64(((ASObject)data["newItem"])["GridColSetKey"]);

			// With a groups list, each group is linked one at a time; without one, the insert runs
			// once with SecurityGroupKey 0 and the company key, and its result is returned as
			// "groups".
			if (parms.ContainsKey("groups"))
			{
				Array groups = (Array)parms["groups"];
				foreach (ASObject group in groups)
				{
					d.RemoveParameters();
					d.AddParameter("@GridColSetKey", gridColSetKey);
					d.AddParameter("@SecurityGroupKey", group["SecurityGroupKey"]);
					d.ExecNonQuery("sptGridColSetSecurityInsert");
				}
			}
			else
			{
				d.RemoveParameters();
				d.AddParameter("@GridColSetKey", gridColSetKey);
				d.AddParameter("@SecurityGroupKey", 0);
				d.AddParameter("@CompanyKey", companyKey);
				addTable(d.ExecuteDataTable("sptGridColSetSecurityInsert"), "groups");
			}
			return setResponse();

		}

		/// <summary>
		/// Updates an existing column set and returns the saved row as newItem.
		/// </summary>
		public ASObject updateColumnSet(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			if (!checkAccess("", 0, "adminsetup_globaloptionslists", true, false, false, ""))
				return setResponseAccessDenied();

			d.RemoveParameters();
			d.AddParameter("@GridColSetKey", parms["GridColSetKey"]);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@Entity", parms["entity"]);
			d.AddParameter("@EntityKey", companyKey);
			d.AddParameter("@SetName", parms["setName"]);
			d.AddParameter("@Columns", parms["fields"]);
			d.AddParameter("@LockedCols", u.OverrideBlank(parms["lockedCols"], 0L, ""));
			data["newItem"] = d.ExecuteASObject("sptGridColSetUpdate");
			return setResponse();

		}

		/// <summary>
		/// Deletes a column set by key after the same access check.
		/// </summary>
		public ASObject deleteColumnSet(ASObject request)
		{
			if (!initRequest(request, true, false))
				return response;
			if (!checkAccess("", 0, "adminsetup_globaloptionslists", true, false, false, ""))
				return setResponseAccessDenied();

			d.RemoveParameters();
			d.AddParameter("@GridColSetKey", parms["GridColSetKey"]);
			d.ExecNonQuery("sptGridColSetDelete");
			return setResponse();

		}

		#endregion GridColSet

	}

}
