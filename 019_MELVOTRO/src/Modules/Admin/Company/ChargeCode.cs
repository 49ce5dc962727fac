/*
 * Serves charge code records, keyed by CBCodeKey, to remote requests: getData reads one record,
 * loadCBCodes reads the company's list, and updateCBCode sends a batch of rows through updateDM
 * with updateCBCodeLine and deleteCBCodeLine as callbacks. The list load and the batch update
 * check the "adminsetup_globaloptionslists" right. Row failures are reported as readable messages
 * rather than bare codes, chosen from ReturnValue after each call on d. prepImport and
 * validateData hold the rules for ProjectNumber, TaskNumber and Active.
 */
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.Company
{
    public class ChargeCode : GALTEVIO.Framework.RemoteObjectHandler, GALTEVIO.Framework.IValidation
    {
        #region GetData

        public com.TheSilentGroup.Fluorine.ASObject getData(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: get Data for the detail
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }

            d.RemoveParameters();
            // The request field uses the same "CBCodeKey" spelling as the row field.
            d.AddParameter("@CBCodeKey", u.OverrideBlank(parms["CBCodeKey"], 0));

            DataTable dt = (DataTable)d.ExecuteDataTable("sptCBCodeGet");

            addTable(dt, "table");

            return setResponse();
        }

        public com.TheSilentGroup.Fluorine.ASObject loadCBCodes(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: load list
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            if (!checkAccess("", 0, "adminsetup_globaloptionslists")) { return setResponseAccessDenied(); }

            // packageSetup gets "ProjectNumStyle" as its fourth argument, the same arguments
            // Department's list load uses.
            packageSetup(data, "", "", "ProjectNumStyle", "");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            // @Active is sent as -1 on the list call, as in Department's list load.
            d.AddParameter("@Active", -1);

            addTable((DataTable)d.ExecuteDataTable("sptCBCodeGetList"), "list");

            return setResponse();
        }
        #endregion

        #region UpdateData
        public com.TheSilentGroup.Fluorine.ASObject updateCBCode(com.TheSilentGroup.Fluorine.ASObject request)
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
            DataManager.UpdateMethodCall mc = new DataManager.UpdateMethodCall(updateCBCodeLine);

            // updateDM is told the key field is "CBCodeKey", and both update delegates wrap
            // updateCBCodeLine.
            response["keyMap"] = updateDM(dm, "lines", "CBCodeKey", ref mc, new DataManager.UpdateMethodCall(updateCBCodeLine), new DataManager.DeleteMethodCall(deleteCBCodeLine));

            return setResponse();
        }

        private long insertCBCodeLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, item["ProjectNumber"], 0, 0);
            d.AddParameter("@TaskNumber", SqlDbType.VarChar, 100, item["TaskNumber"], 0, 0);
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item["Active"], 0), 0, 0);
            d.AddIdentity("@oIdentity");

            d.ExecNonQuery("sptCBCodeInsert");

            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == -1)
                {
                    appendError("This record could not be added", "row", item["CBCodeKey"].ToString() , "adminCBCode");
                }
            }

            response["CBCodeKey"] = d.ReturnValue;

            return d.ReturnValue;
        }

        private long updateCBCodeLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            // The key goes through u.DBValue with 0 and then u.OverrideNull with 0, the same
            // nesting Department uses, instead of the single OverrideBlank call in the other
            // handlers.
            d.AddParameter("@CBCodeKey", u.OverrideNull(u.DBValue(item["CBCodeKey"], 0), 0));
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
            // These parameters are typed, and the VarChar size of 100 for ProjectNumber and
            // TaskNumber matches the 100-character limits in prepImport.
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, item["ProjectNumber"], 0, 0);
            d.AddParameter("@TaskNumber", SqlDbType.VarChar, 100, item["TaskNumber"], 0, 0);
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.OverrideBlank(item["Active"], 0), 0, 0);
            d.ExecNonQuery("sptCBCodeUpdate");

            // Only -1 adds the "could not be updated" error; the ReturnValue is still written to
            // response and returned whatever its value.
            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == -1)
                {
                    appendError("This record could not be updated", "row", item["CBCodeKey"].ToString(), "adminCBCode");
                }
            }

            response["CBCodeKey"] = d.ReturnValue;

            return d.ReturnValue;
        }

        public void deleteCBCodeLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@CBCodeKey", item["CBCodeKey"]);
            d.ExecNonQuery("sptCBCodeDelete");

            if (d.ReturnValue < 0)
            {
                // -2 means the code was used on an export file and -1 that it was used on a
                // project, each with its own message; any other negative value adds no error.
                switch (d.ReturnValue)
                {
                    case -2:
                        appendError("The code could not be deleted because it has already been used on export file", "row", item["CBCodeKey"].ToString(), "adminCBCode");
                        break;
                    case -1:
                        appendError("The code could not be deleted because it has already been used on a project", "row", item["CBCodeKey"].ToString(), "adminCBCode");
                        break;
                }
            }
        }
        #endregion

        #region Validate Data
        public bool prepImport(ref Validation validation)
        {
            // Both lengths agree with the VarChar size of 100 set in updateCBCodeLine, and Active
            // must pass the boolean check.
            validation.validLength("ProjectNumber", 100);
            validation.validLength("TaskNumber", 100);
            validation.validBoolean("Active", true);

            return (!validation.rowErrorsExist);
        }

        public bool validateData(ref Validation validation)
        {
            // Both ProjectNumber and TaskNumber are required, and the method returns true only
            // when no row errors exist.
            validation.required("ProjectNumber");
            validation.required("TaskNumber");

            return (!validation.rowErrorsExist);
        }
        #endregion
    }
}
