/*
 * Serves the project status code list to a remote client and saves changes to it through stored
 * procedures, scoped by the caller's company key. Each public entry point first calls initRequest
 * and returns the prepared response if it fails. It then clears the shared parameter list on d,
 * adds parameters and runs a procedure, putting result tables on the response and finishing with
 * setResponse. Batch saves go through updateDM, which calls back into the per-line update and
 * delete methods; those report failures through appendError and write the saved key into response
 * and data. prepImport and validateData check imported rows field by field.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.Project
{
	public class ProjectStatusCodes : RemoteObjectHandler, IValidation
	{
		/// <summary>
		/// Returns the company's status rows as the "list" table; stops early with the prepared
		/// response when initRequest rejects the call.
		/// </summary>
		public ASObject loadProjectStatus (ASObject request)
		{
			if (!this.initRequest(request, true)) {
				return response;
			}
			// Clears parameters left from an earlier call on the shared d before new ones are
			// added; the same clear comes before every procedure call in this class.
			this.d.RemoveParameters(false);
			this.d.AddParameter("@CompanyKey", companyKey);
			addTable(this.d.ExecuteDataTable("sptProjectStatusGetList"), "list");
			return setResponse();
		}
        public ASObject updateProjectStatus(ASObject request)
        {
			if (!this.initRequest(request, true)) {
				return response;
			}
			// The client sends changed rows under "lines". updateDM gets them keyed by
			// ProjectStatusKey, along with the update method (also passed by ref) and the delete
			// method, and its result goes back to the client as keyMap.
			GALTEVIO.Framework.DataManager dataManager = new GALTEVIO.Framework.DataManager((ASObject)this.parms["lines"]);
			GALTEVIO.Framework.DataManager.UpdateMethodCall updateMethodPointer = this.updateProjectStatusLine;
            response["keyMap"] = updateDM(dataManager, "lines", "ProjectStatusKey", ref updateMethodPointer, this.updateProjectStatusLine, this.deleteProjectStatusLine, true);
			return setResponse();
		}
        private long updateProjectStatusLine(ASObject item)
        {
            // A blank or missing key becomes 0, and that value is sent to sptProjectStatusUpdate
            // as the row's key.
            long projectStatusKey = this.u.OverrideBlank(item["ProjectStatusKey"], 0, "");
            this.d.RemoveParameters(false);
            this.d.AddParameter("@ProjectStatusKey", projectStatusKey);
            this.d.AddParameter("@CompanyKey", companyKey);
            this.d.AddParameter("@ProjectStatusID", this.u.DBValue(item["ProjectStatusID"]));
            this.d.AddParameter("@ProjectStatus", this.u.DBValue(item["ProjectStatus"]));
            this.d.AddParameter("@DisplayOrder", this.u.OverrideBlank(item["DisplayOrder"], 0, ""));
            // StatusCategory falls back to 1 when blank, while the flag fields around it fall back
            // to 0.
            this.d.AddParameter("@StatusCategory", this.u.OverrideBlank(item["StatusCategory"], 1, ""));
            this.d.AddParameter("@IsActive", this.u.OverrideBlank(item["IsActive"], 0, ""));
            this.d.AddParameter("@Active", this.u.OverrideBlank(item["Active"], 0, ""));
            this.d.AddParameter("@TimeActive", this.u.OverrideBlank(item["TimeActive"], 0, ""));
            this.d.AddParameter("@ExpenseActive", this.u.OverrideBlank(item["ExpenseActive"], 0, ""));
            this.d.AddParameter("@Locked", this.u.OverrideBlank(item["Locked"], 0, ""));
            this.d.AddParameter("@OnHold", this.u.OverrideBlank(item["OnHold"], 0, ""));
            this.d.AddParameter("@IncludeInForecast", this.u.OverrideBlank(item["IncludeInForecast"], 0, ""));
            this.d.AddParameter("@IsDefault", this.u.OverrideBlank(item["IsDefault"], 0, ""));
			this.d.AddParameter("@UpdateBaseline", this.u.OverrideBlank(item["UpdateBaseline"], 0, ""));
			this.d.AddParameter("@ProjectStatusColor", SqlDbType.VarChar, 50, this.u.DBValue(item["ProjectStatusColor"]));
            this.d.ExecNonQuery("sptProjectStatusUpdate");
            // A negative return records error code "-1" against the row key and keeps the incoming
            // key. Otherwise the returned value replaces the key, so a row sent with key 0 comes
            // back with whatever key the procedure returns, e.g. 0 becomes 17 if it returns 17.
            if (this.d.ReturnValue < 0) {
                this.appendError("-1", "row", this.u.OverrideBlank(item["ProjectStatusKey"], 0, "").ToString(), "adminProjectStatusCodes");
            }
            else {
                projectStatusKey = this.d.ReturnValue;
            }
            // The key is written into both response and data, and it is also returned to updateDM.
            response["ProjectStatusKey"] = projectStatusKey;
            data["ProjectStatusKey"] = projectStatusKey;
            return projectStatusKey;
        }
        public void deleteProjectStatusLine(ASObject item)
        {
            this.d.RemoveParameters(false);
            this.d.AddParameter("@ProjectStatusKey", item["ProjectStatusKey"]);
            // A negative return from the delete procedure records error code "-2" against the
            // row's key.
            this.d.ExecNonQuery("sptProjectStatusDelete");
            if (this.d.ReturnValue < 0) {
				this.appendError("-2", "row", this.u.OverrideBlank(item["ProjectStatusKey"], 0, "").ToString(), "adminProjectStatusCodes");
			}
        }

        public ASObject updateProjectStatusOrder (ASObject request)
        {
			if (!this.initRequest(request, true)) {
				return response;
			}
			this.d.RemoveParameters(false);
			this.d.AddParameter("@CompanyKey", companyKey);
			// dragKey and displayOrder are passed as the inserted key and its display order. The
			// procedure's result set is sent back as the refreshed "list".
			this.d.AddParameter("@InsertedKey",parms["dragKey"]);
			this.d.AddParameter("@InsertedDisplayOrder", parms["displayOrder"]);
			DataTable dataTable_list = this.d.ExecuteDataTable("sptProjectStatusUpdateDisplayOrder");
			addTable (dataTable_list, "list");
			return setResponse();
		}

		public ASObject getProjectStatusCodesData (ASObject request)
		{
			if (!this.initRequest(request, true)) {
				return response;
			}
			this.d.RemoveParameters(false);
			// Sends both the key (blank becomes 0) and ProjectStatusID with the company key; the
			// matching rows come back as "table".
			this.d.AddParameter("@ProjectStatusKey", this.u.OverrideBlank(this.parms["ProjectStatusKey"], 0, ""));
			this.d.AddParameter("@ProjectStatusID", (this.u.OverrideBlank(this.parms["ProjectStatusID"])));
			this.d.AddParameter("@CompanyKey", companyKey);
			DataTable table_table = this.d.ExecuteDataTable("sptProjectStatusGet");
			addTable(table_table, "table");
			return setResponse();
		}

		public bool prepImport(ref GALTEVIO.Framework.Validation validation)
		{
			Functions f = new Functions();
			try {
				validation.validLength("ProjectStatusID", 30);
				validation.validLength("ProjectStatus", 200);
				validation.validNumber("DisplayOrder", 0, false);
				// Optional boolean columns are checked only when the import contains them, while
				// IncludeInForecast is checked unconditionally.
				if (validation.columnExists("TimeActive")) {
					validation.validBoolean("TimeActive", false);
				}
				if (validation.columnExists("ExpenseActive")) {
					validation.validBoolean("ExpenseActive", false);
				}
				if (validation.columnExists("IsActive")) {
					validation.validBoolean("IsActive", false);
				}
				if (validation.columnExists("Active")) {
					validation.validBoolean("Active", false);
				}
				if (validation.columnExists("Locked")) {
					validation.validBoolean("Locked", false);
				}
				if (validation.columnExists("OnHold")) {
					validation.validBoolean("OnHold", false);
				}
				validation.validBoolean("IncludeInForecast", false);
				// Returns false once any row error is recorded. An exception is also turned into a
				// row error plus an appendError message, and the method returns false.
				return !validation.rowErrorsExist;
			} catch (Exception e) {
				appendError("Validate Project Status: " + e.Message, "row", "", "");
				validation.addRowError(e.Message);
				return false;
			}
		}

		public bool validateData(ref GALTEVIO.Framework.Validation validation)
		{
			Functions f = new Functions();
			try
			{
				GALTEVIO.Framework.DBSession db = validation.s;
				// ProjectStatusID, ProjectStatus and DisplayOrder must all be filled for the row
				// to pass.
				validation.required("ProjectStatusID");
				validation.required("ProjectStatus");
				validation.required("DisplayOrder");
				return !validation.rowErrorsExist;	
			}
			catch (Exception e)
			{
				appendError("Validate Project Status: " + e.Message, "row", "", "");
				validation.addRowError(e.Message);
				return false;				
			}
		}
	}
} // End namespace
