/*
 * Serves department records through the API: GET returns one department chosen by an encrypted key
 * or the full list, while POST and PUT pass batches of departments through an EDI department
 * import. The handlers return nothing and instead write results into state inherited from APIBase,
 * such as data, errors and the success and error entries added by appendSuccess and appendError.
 * Department keys go out through Encrypt and come in through Decrypt. Each batch handler checks
 * the array size first and processes no item when it is too large or empty.
 */
using System;
using System.Collections;
using System.Data;
using System.Collections.Generic;

using GALTEVIO.Framework;


using MELVOTRO;
using MELVOTRO.Framework;
using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules;
using MELVOTRO.Modules.Admin;
using MELVOTRO.Modules.Admin.Company;

using com.TheSilentGroup.Fluorine;


using WJAPI;
using WJAPI.API;

namespace WJAPI.API {
	public class Departments : APIBase {

		public Departments(string path) {
			this.path = path;
		}

		public override void getHandler() {

			RemoteObjectRequest request = new RemoteObjectRequest(companyKey, userKey);
			Department department = new Department();
			DataTable dt = new DataTable();
			
			try {
				// With a departmentKey query value, one department is fetched; without it, every
				// department is listed. A blank key adds -504 and leaves dt as a new empty table,
				// so an empty department list is still added below.
				if (this.request.QueryString.HasKeys() && this.request.QueryString["departmentKey"] != null) {

          if (this.request.QueryString["departmentKey"] != null) {
            if (this.request.QueryString["departmentKey"].Length > 0) {

              // If the decrypted text is not a whole number, Convert.ToInt64 throws and the catch
              // below reports it as an unknown error.
              long departmentKey = Convert.ToInt64(Decrypt(this.request.QueryString["departmentKey"]));

              request.clearParams();
              request.addParam("DepartmentKey", departmentKey);
              ASObject response = department.getData(request);
              // A single lookup reads its rows from data.table, while the list call below reads
              // them from data.list.
              dt = (DataTable)((Hashtable)((Hashtable)response)["data"])["table"];

            } else errors.Add("-504"); /* 504 Departmentkey cannot be blank */
          }
        } else {

          request.clearParams();
          ASObject response = department.loadDepartments(request);
          dt = (DataTable)((Hashtable)((Hashtable)response)["data"])["list"];
        }

        // When isZap resolves to 1, the row list is nested inside a one-element outer list, so the
        // client gets [[rows]] instead of [rows].
        if (u.OverrideBlank(this.request.QueryString["isZap"], 0, "") == 1) {
          ArrayList isZapArray = new ArrayList();
          isZapArray.Add(getArrayListFromDataTable(dt));
          ((Hashtable)this.data).Add("department", isZapArray);
        } else {
          ((Hashtable)this.data).Add("department", getArrayListFromDataTable(dt));
        }

			} catch (Exception ex) {
				// Any failure here, including a bad cast on the response shape, is reported with
				// error code 500 while the HTTP status stays OK.
				this.appendError("Unknown error: " + ex.Message, "", 500, StatusCodes.OK);
			}
      
		}

		public override void postHandler() {
      
      MELVOTRO.Framework.CommonObjects.EDI edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.Departments, companyKey, userKey);
			ASObject error = new ASObject();
			ASObject response = new ASObject();
			ASObject request = new ASObject();

			// Example: an array of 101 items adds -500 and sets TOO_MANY_REQUESTS; 0 items add
			// -501 with BAD_REQUEST; 1 to 100 items are processed one by one.
			if (Convert.ToBoolean(((dynamic)this.parms["array"]).Length > 100)) {
				error.Clear();
				error.Add("error", responseErrors(Convert.ToInt32("-500"), "departments"));
				this.appendError(error);
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0);
			} else {
				if (Convert.ToBoolean(((dynamic)this.parms["array"]).Length == 0)) {
					error.Clear();
					error.Add("error", responseErrors(Convert.ToInt32("-501"), "departments"));
					this.appendError(error);
					setupResponse(context, StatusCodes.BAD_REQUEST, 0);
				} else {
					foreach (ASObject data in (IEnumerable)this.parms["array"]) {

						// Fresh objects for each item keep one item's fields and results from
						// leaking into the next.
						error = new ASObject();
						response = new ASObject();
						request = new ASObject();

						addDepartmentFields(request, data);

						response = edi.ProcessData(request);

						if (Convert.ToBoolean(response.Contains("errors"))) {
							ASObject source = new ASObject();
							// gridKey is set from the failing item before its error entry is
							// built.
							if (u.OverrideBlank(data["gridKey"]).Length > 0) {
								gridKey = Convert.ToString(data["gridKey"]);
							}
							source.Add("error", responseErrors(response, "departments", StatusCodes.BAD_REQUEST));
							this.appendError(source);
						} else {
							if (Convert.ToBoolean(response.ContainsKey("DepartmentKey"))) {
								// A successful item is reported with its new or matched key in
								// encrypted form, plus the submitted data echoed back.
								error.Add("departmentKey", Encrypt(Convert.ToString(response["DepartmentKey"])));
							}
							error.Add("data", data);
							this.appendSuccess(error);
						}
					}
				}
			}

		}

		public override void putHandler() {

      MELVOTRO.Framework.CommonObjects.EDI edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.Departments, companyKey, userKey);
			ASObject error = new ASObject();
			ASObject response = new ASObject();
			ASObject request = new ASObject();

			if (Convert.ToBoolean(((dynamic)this.parms["array"]).Length > 100)) {
				error.Clear();
				error.Add("error", responseErrors(Convert.ToInt32("-500"), "departments"));
				this.appendError(error);
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0);
			} else {
				if (Convert.ToBoolean(((dynamic)this.parms["array"]).Length == 0)) {
					error.Clear();
					error.Add("error", responseErrors(Convert.ToInt32("-501"), "departments"));
					this.appendError(error);
					setupResponse(context, StatusCodes.BAD_REQUEST, 0);
				} else {
					foreach (ASObject data in (IEnumerable)this.parms["array"]) {

						error = new ASObject();
						response = new ASObject();
						request = new ASObject();

						addDepartmentFields(request, data);

						// Matches postHandler step for step, except that ProcessData receives true
						// here.
						response = edi.ProcessData(request, true);

						if (Convert.ToBoolean(response.Contains("errors"))) {
							ASObject source = new ASObject();
							if (u.OverrideBlank(data["gridKey"]).Length > 0) {
								gridKey = Convert.ToString(data["gridKey"]);
							}
							source.Add("error", responseErrors(response, "departments", StatusCodes.BAD_REQUEST));
							this.appendError(source);
						} else {
							if (Convert.ToBoolean(response.ContainsKey("DepartmentKey"))) {
								error.Add("departmentKey", Encrypt(Convert.ToString(response["DepartmentKey"])));
							}
							error.Add("data", data);
							this.appendSuccess(error);
						}
					}
				}
			}

		}

		public override void deleteHandler() {
		}

		/// <summary>
		/// Copies the camelCase input fields onto the PascalCase names the EDI import reads, and
		/// adds the inherited isImport flag.
		/// </summary>
		private void addDepartmentFields(ASObject dest, object src) {
			dest["isImport"] = isImport;
			addField(dest, (ASObject)src, "DepartmentName", "departmentName");
			addField(dest, (ASObject)src, "DepartmentKey", "departmentKey", true);
			addField(dest, (ASObject)src, "Active", "active");
		}

	}
}
