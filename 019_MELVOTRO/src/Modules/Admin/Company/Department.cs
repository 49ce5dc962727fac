/*
 * Serves department records to remote requests: getData reads one record, loadDepartments reads
 * the company's list, and updateDepartment sends a batch of rows through updateDM with
 * updateDepartmentLine and deleteDepartmentLine as callbacks. The list load and the batch update
 * check the "adminsetup_globaloptionslists" right, and every entry point returns early when
 * initRequest fails. Each per-row method clears the parameters on the shared d, runs its call, and
 * turns a negative ReturnValue into a row error whose text is that code.
 */
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.Company
{
    public class Department : GALTEVIO.Framework.RemoteObjectHandler, GALTEVIO.Framework.IValidation
    {
        #region Data

        public com.TheSilentGroup.Fluorine.ASObject getData(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: get Data for the detail
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }

            d.RemoveParameters();
            // The request field uses the same "DepartmentKey" spelling as the row field.
            d.AddParameter("@DepartmentKey", u.OverrideBlank(parms["DepartmentKey"], 0));

            DataTable dt = (DataTable)d.ExecuteDataTable("sptDepartmentGet");

            addTable(dt, "table");

            return setResponse();
        }

        public com.TheSilentGroup.Fluorine.ASObject loadDepartments(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: load list
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            if (!checkAccess("", 0, "adminsetup_globaloptionslists")) { return setResponseAccessDenied(); }

            // The packageSetup arguments are the same as in ChargeCode's list load, including
            // "ProjectNumStyle".
            packageSetup(data, "", "", "ProjectNumStyle", "");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Active", -1);

            addTable((DataTable)d.ExecuteDataTable("sptDepartmentGetList"), "list");

            return setResponse();
        }
        #endregion

        #region UpdateData
        public com.TheSilentGroup.Fluorine.ASObject updateDepartment(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: update the lines of the data table
            Parameters: 
               request - must contain action.  each element in table will have own action
            Returns: 
               response - RemoteObject set by initResponse method
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            if (!hasRight("adminsetup_globaloptionslists")) { return setResponseAccessDenied(); }

            DataManager dm = new DataManager((ASObject)parms["lines"]);
            DataManager.UpdateMethodCall mc = new DataManager.UpdateMethodCall(updateDepartmentLine);

            // updateDM is told the key field is "DepartmentKey", and both update delegates wrap
            // updateDepartmentLine.
            response["keyMap"] = updateDM(dm, "lines", "DepartmentKey", ref mc, new DataManager.UpdateMethodCall(updateDepartmentLine), new DataManager.DeleteMethodCall(deleteDepartmentLine));

            return setResponse();
        }

        private long updateDepartmentLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            // The key is wrapped as in ChargeCode, with u.DBValue and then u.OverrideNull, both
            // given 0.
            d.AddParameter("@DepartmentKey", u.OverrideNull(u.DBValue(item["DepartmentKey"], 0), 0));
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@DepartmentName", u.DBValue(item["DepartmentName"]));
            d.AddParameter("@Active", u.OverrideBlank(item["Active"], 0));
            // DepartmentColor is the one field sent here that neither prepImport nor validateData
            // checks.
            d.AddParameter("@DepartmentColor", u.OverrideBlank(item["DepartmentColor"], ""));
            d.ExecNonQuery("sptDepartmentUpdate");

            // Every negative code becomes a row error whose text is the number, so a ReturnValue
            // of -3 gives "-3"; the value is then still written to response and returned.
            if (d.ReturnValue < 0)
            {
                appendError(d.ReturnValue.ToString(), "row", item["DepartmentKey"].ToString(), "adminDepartment");
            }

            response["DepartmentKey"] = d.ReturnValue;

            return d.ReturnValue;
        }

        public void deleteDepartmentLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@DepartmentKey", item["DepartmentKey"]);
            d.ExecNonQuery("sptDepartmentDelete");

            // Deletes report any negative code in the same way, tagged "adminDepartment" and the
            // row's key.
            if (d.ReturnValue < 0)
            {
                appendError(d.ReturnValue.ToString(), "row", item["DepartmentKey"].ToString(), "adminDepartment");
            }
        }
        #endregion

        #region Validate Data
        public bool prepImport(ref Validation validation)
        {
            // DepartmentName is checked against a length of 200 and Active must pass the boolean
            // check.
            validation.validLength("DepartmentName", 200);
            validation.validBoolean("Active", true);

            return (!validation.rowErrorsExist);
        }

        public bool validateData(ref Validation validation)
        {
            // DepartmentName is the only required field, and the method returns true only when no
            // row errors exist.
            validation.required("DepartmentName");

            return (!validation.rowErrorsExist);
        }
        #endregion
    }
}
