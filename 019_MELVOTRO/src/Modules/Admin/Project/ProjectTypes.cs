/*
 * Maintains a company's project types: it loads them with their linked services and users, looks
 * one up, saves and deletes batches, and validates imported rows. Saves pass through updateDM,
 * which calls updateProjectTypeLine and deleteProjectTypeLine for each line. updateEDI builds a
 * one-line batch of this kind and routes it through updateProjectType. Each line save reads the
 * stored row first, runs sptProjectTypeUpdate and logs Avalara tax code changes by comparing the
 * old and new keys. It then rebuilds the service and user link rows. All database work shares the
 * parameter list on d, which is cleared before most calls.
 */
using System;
using System.Data;
using System.Collections.Generic;

using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
namespace MELVOTRO.Modules.Admin.Project
{
	public class ProjectTypes: RemoteObjectHandler, IValidation
	{
		/// <summary>
		/// Looks up project types by key (blank becomes 0) and name within the company; the rows
		/// are returned as the "table" table.
		/// </summary>
		public ASObject getData (ASObject request)
		{
			if (!this.initRequest(request, true)) {
				return response;
			}
			this.d.RemoveParameters(false);
			this.d.AddParameter("@ProjectTypeKey", this.u.OverrideBlank(this.parms["ProjectTypeKey"], 0, ""));
			this.d.AddParameter("@ProjectTypeName", this.u.OverrideBlank((this.parms["ProjectTypeName"])));
			this.d.AddParameter("@CompanyKey", companyKey);
			DataTable table_table = this.d.ExecuteDataTable("sptProjectTypeGet");
			addTable(table_table, "table");			
			return setResponse();
		}
	
		public ASObject loadProjectTypes(ASObject request)
		{
			if (!this.initRequest(request, true)) {
				return response;
			}
			// The global options lists right is required before anything is loaded. packageSetup
			// adds its settings to data only when loaded("loaded") is false.
			if (!checkAccess("", 0, "adminsetup_globaloptionslists", true, false, false, "")) {
				return setResponseAccessDenied();
			}
			if (!this.loaded("loaded")) {
				this.packageSetup(data, "", "adminUserSettings", "AvalaraEnabled", "projectTypeSetup", "");
			}
			// The contact lookup request is built here with searchMode projectTeam and activeOnly
			// true, but it only runs after the project type tables have been added.
			GALTEVIO.Framework.CommonFunctions.Lookup cfLookup = new GALTEVIO.Framework.CommonFunctions.Lookup();
			GALTEVIO.Framework.RemoteObjectRequest requestObj = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
			requestObj.addParam("searchMode", "projectTeam");
			requestObj.addParam("activeOnly", true);
			this.d.RemoveParameters(false);
			this.d.AddParameter("@CompanyKey", companyKey);
			// The procedure returns several result sets. The first becomes "list", the second
			// "selectedServices" and the fourth "selectedUsers".
			DataSet dataSet_list = this.d.ExecuteDataset("sptProjectTypeGetAllDetails");
			addTable (dataSet_list.Tables[0], "list");
			addTable (dataSet_list.Tables[1], "selectedServices");
			addTable (dataSet_list.Tables[3], "selectedUsers");

			// Runs without clearing parameters, so the @CompanyKey added above is still attached.
			DataTable dataTable_services = this.d.ExecuteDataTable("sptServiceGetList");
			addTable(dataTable_services, "services");
			
			// The lookup's response nests its rows under data and then table, and those rows
			// become the "users" table.
			ASObject result = (ASObject)cfLookup.contact(requestObj);
			ASObject resultData = (ASObject)result["data"];
			DataTable dataTable_users = (DataTable)resultData["table"];
			addTable(dataTable_users, "users");
			return setResponse();
		}

		private void deleteProjectTypeLine(ASObject dataItem)
		{
			// A negative return from the delete procedure adds a "delete" error naming the key; no
			// exception is raised.
			long projectTypeKey = this.u.OverrideBlank(dataItem["ProjectTypeKey"], 0, "");
			this.d.RemoveParameters(false);
			this.d.AddParameter("@ProjectTypeKey", projectTypeKey);
			this.d.ExecNonQuery("sptProjectTypeDelete");
			if (this.d.ReturnValue < 0) {
				this.appendError("This Project Type could not be deleted.", "delete", projectTypeKey.ToString(), "");
			}
		}

		public ASObject updateProjectType (ASObject request)
		{
			if (!this.initRequest(request, true)) {
				return response;
			}
			if (!this.hasRight("adminsetup_globaloptionslists", true)) {
				return setResponseAccessDenied();
			}
			// The client's "lines" go to updateDM keyed by ProjectTypeKey, and its result is sent
			// back as keyMap.
			GALTEVIO.Framework.DataManager dataManager = new GALTEVIO.Framework.DataManager((ASObject)this.parms["lines"]);
			GALTEVIO.Framework.DataManager.UpdateMethodCall fOpenNew = this.updateProjectTypeLine;
            response["keyMap"] = updateDM(dataManager, "lines", "ProjectTypeKey", ref fOpenNew, this.updateProjectTypeLine, this.deleteProjectTypeLine, true);
			return setResponse();
		}

		public long updateProjectTypeLine(ASObject item)
		{
			long projectTypeKey = this.u.OverrideBlank(item["ProjectTypeKey"], 0, "");
			this.d.RemoveParameters(false);
			this.d.AddParameter("@ProjectTypeKey", projectTypeKey);
			// The stored row is read before the update so that its old AvalaraTaxCodeKey can be
			// compared afterwards. When no row comes back (originalRec is null), the change log is
			// skipped.
			DataRow originalRec = this.d.ExecuteDataRow("sptProjectTypeGet");
			string changeText = "";
			
			this.d.RemoveParameters(false);
			this.d.AddParameter("@ProjectTypeKey", SqlDbType.Int, 16, this.u.OverrideBlank(item["ProjectTypeKey"], 0, ""));
			this.d.AddParameter("@CompanyKey", companyKey);
			this.d.AddParameter("@ProjectTypeColor", SqlDbType.VarChar, 50, this.u.DBValue(item["ProjectTypeColor"]));
			this.d.AddParameter("@ProjectTypeName", this.u.DBValue(item["ProjectTypeName"]));
			this.d.AddParameter("@Description", this.u.DBValue(item["Description"]));
			this.d.AddParameter("@Subject1", this.u.DBValue(item["Subject1"]));
			this.d.AddParameter("@Subject2", this.u.DBValue(item["Subject2"]));
			this.d.AddParameter("@Subject3", this.u.DBValue(item["Subject3"]));
			this.d.AddParameter("@Subject4", this.u.DBValue(item["Subject4"]));
			this.d.AddParameter("@Subject5", this.u.DBValue(item["Subject5"]));
			this.d.AddParameter("@Subject6", this.u.DBValue(item["Subject6"]));
			this.d.AddParameter("@Subject7", this.u.DBValue(item["Subject7"]));
			this.d.AddParameter("@Subject8", this.u.DBValue(item["Subject8"]));
			this.d.AddParameter("@Subject9", this.u.DBValue(item["Subject9"]));
			this.d.AddParameter("@Subject10", this.u.DBValue(item["Subject10"]));
			this.d.AddParameter("@Subject11", this.u.DBValue(item["Subject11"]));
			this.d.AddParameter("@Subject12", this.u.DBValue(item["Subject12"]));
			this.d.AddParameter("@ProjectNumPrefix", SqlDbType.VarChar, 20, this.u.DBValue(item["ProjectNumPrefix"]));
			this.d.AddParameter("@NextProjectNum", SqlDbType.Int, 16, this.u.OverrideBlank(item["NextProjectNum"], 0, ""));
			this.d.AddParameter("@Active", SqlDbType.TinyInt, 16, this.u.DBValue(item["Active"]));
			this.d.AddParameter("@AvalaraTaxCodeKey", this.u.DBValue(item["AvalaraTaxCodeKey"]));
			this.d.ExecNonQuery("sptProjectTypeUpdate");
			// The procedure's return value becomes the key. A value of -1 adds the duplicate
			// message and other negative values add no error. Any negative key skips the logging
			// and the link rebuild, but it is still put into data and returned.
			projectTypeKey = this.d.ReturnValue;
			if (projectTypeKey < 0) {
				if (projectTypeKey == -1) {
					this.appendError("A duplicate Project Type is preventing this record from being saved.", "row", "", "");
				}
			}
			else if (originalRec != null) {
				// Keys are compared with blanks treated as 0, and codes are looked up with
				// GetAvalaraTaxCode. Old 5 and new 0 logs "'X' was removed"; old 0 and new 7 logs
				// "was updated to 'Y'"; old 3 and new 7 logs "was changed from 'X' to 'Y'". Equal
				// keys log nothing.
				if (this.u.OverrideBlank(originalRec["AvalaraTaxCodeKey"], 0, "") != this.u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, "")) {
					if ((this.u.OverrideNull(item["AvalaraTaxCodeKey"], 0) != this.u.OverrideNull(originalRec["AvalaraTaxCodeKey"], 0)) && this.u.OverrideBlank(originalRec["AvalaraTaxCodeKey"], 0, "") > 0) {

						if (this.u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, "") > 0) {
							changeText = "Avalara Tax Code was changed from '" + f.GetAvalaraTaxCode(this.u.OverrideBlank(originalRec["AvalaraTaxCodeKey"], 0, "")) + "' to '" + f.GetAvalaraTaxCode(this.u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, "")) + "'";
						}
						else {
							changeText = "Avalara Tax Code '" + f.GetAvalaraTaxCode(this.u.OverrideBlank(originalRec["AvalaraTaxCodeKey"], 0, "")) + "' was removed";
						}
						f.LogEvent(this.companyKey, this.userKey, "Project Type", projectTypeKey, "Avalara Tax Code Changed", 0, changeText, this.u.OverrideBlank(item["ProjectTypeName"]).ToString(), "", 0);
					}
					if ((this.u.OverrideNull(item["AvalaraTaxCodeKey"], 0) != this.u.OverrideNull(originalRec["AvalaraTaxCodeKey"], 0)) && this.u.OverrideBlank(originalRec["AvalaraTaxCodeKey"], 0, "") == 0) {
						changeText = "Avalara Tax Code was updated to '" + f.GetAvalaraTaxCode(this.u.OverrideBlank(item["AvalaraTaxCodeKey"], 0, "")) + "'";
						f.LogEvent(this.companyKey, this.userKey, "Project Type", projectTypeKey, "Avalara Tax Code Changed", 0, changeText, this.u.OverrideBlank(item["ProjectTypeName"]).ToString(), "", 0);
					}
				}
			}
			this.data.Add("ProjectTypeKey", projectTypeKey);
			// Links are rebuilt only for a saved type. All existing tProjectTypeService and
			// tProjectTypeUser rows for it are deleted, then one row is inserted for each
			// comma-separated key in ServiceKeys and UserKeys.
			if (projectTypeKey > 0) {
				this.d.RemoveParameters(false);
				this.d.AddParameter("@projectTypeKey", projectTypeKey.ToString());
				string dml = "DELETE FROM tProjectTypeService WHERE ProjectTypeKey = @projectTypeKey";
				this.d.ExecNonQuery(CommandType.Text, dml, true);
				object[] serviceKeyArr = this.u.OverrideBlank(item["ServiceKeys"], string.Empty).Split(",".ToCharArray());
				foreach (object serviceKey in serviceKeyArr) {
					this.d.RemoveParameters(false);
					this.d.AddParameter("@ProjectTypeKey", projectTypeKey);
					this.d.AddParameter("@ServiceKey", serviceKey);
					this.d.ExecNonQuery("sptProjectTypeServiceInsert");
				}

				this.d.RemoveParameters(false);
				this.d.AddParameter("@ProjectTypeKey", projectTypeKey);
				dml = "DELETE FROM tProjectTypeUser WHERE ProjectTypeKey = @projectTypeKey";
				this.d.ExecNonQuery(CommandType.Text, dml, true);
				object[] userKeyArr = this.u.OverrideBlank(item["UserKeys"], string.Empty).Split(",".ToCharArray());
				// This loop variable hides the handler's userKey, so inside the loop userKey is
				// the split item and not the caller.
				foreach (object userKey in userKeyArr) {
					this.d.RemoveParameters(false);
					this.d.AddParameter("@ProjectTypeKey", projectTypeKey);
					this.d.AddParameter("@UserKey", userKey);
					this.d.ExecNonQuery("sptProjectTypeUserInsert");
				}
			}
			return projectTypeKey;
		}

		

		/// <summary>
		/// Saves one project type sent as parameters.ProjectType by wrapping it in a one-item
		/// DataManager batch and calling updateProjectType. The response is replaced by the result
		/// of that call.
		/// </summary>
		public ASObject updateEDI (ASObject request)
		{
			if (!this.initRequest(request, true)) {
				return response;
			}
			GALTEVIO.Framework.DataManager dataManager = new GALTEVIO.Framework.DataManager();
			System.Collections.Generic.List<ASObject> projectTypeList = new System.Collections.Generic.List<ASObject>();
			ASObject parameters = new ASObject();
			parameters = (ASObject)request["parameters"];
			projectTypeList.Add((ASObject)parameters["ProjectType"]);
			dataManager.loadFromListOfObject(projectTypeList, "ProjectTypeKey");
			GALTEVIO.Framework.RemoteObjectRequest ediRequest = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
			ediRequest.clearParams();
			ediRequest.addParam("lines", dataManager.toASObject());
			response = this.updateProjectType(ediRequest);
			// A non-empty keyMap adds the first entry's NewKey as projectTypeKey. An empty keyMap
			// falls back to the incoming ProjectTypeKey, and a null keyMap returns the response
			// without adding it.
			object[] keyMapArr = (object[])response["keyMap"];
			if (keyMapArr == null) {
				return response;
			}
			if (keyMapArr.Length > 0) {
				object[] keyMap = (object[])response["keyMap"];
				response.Add("projectTypeKey", ((GALTEVIO.Framework.KeyMap.TableItem)keyMap[0]).NewKey);
			}
			else {
				if (projectTypeList.Count > 0) {
					response.Add("projectTypeKey", projectTypeList[0]["ProjectTypeKey"]);
				}
			}
			return response;
		}

		/// <summary>
		/// Import checks cap field lengths, e.g. 100 for ProjectTypeName, 500 for Description and
		/// 200 for each of the twelve subjects. They also check NextProjectNum as a number and
		/// Active as a boolean.
		/// </summary>
		public bool prepImport(ref GALTEVIO.Framework.Validation validation)
		{
			validation.validLength("ProjectTypeName", 100);
			validation.validLength("Description", 500);
			validation.validLength("ProjectNumPrefix", 20);
			validation.validLength("Subject1", 200);
			validation.validLength("Subject2", 200);
			validation.validLength("Subject3", 200);
			validation.validLength("Subject4", 200);
			validation.validLength("Subject5", 200);
			validation.validLength("Subject6", 200);
			validation.validLength("Subject7", 200);
			validation.validLength("Subject8", 200);
			validation.validLength("Subject9", 200);
			validation.validLength("Subject10", 200);
			validation.validLength("Subject11", 200);
			validation.validLength("Subject12", 200);
			validation.validNumber("NextProjectNum", 0, false);
			validation.validBoolean("Active", false);
			return !validation.rowErrorsExist;
		}

		public bool validateData(ref GALTEVIO.Framework.Validation validation)
		{
			// ProjectTypeName is the only required field.
			validation.required("ProjectTypeName");			
			return !validation.rowErrorsExist;
		}
	}
}
