/*
 * Serves company type records to remote requests: getData reads one record, loadCompanyTypes reads
 * the list for companyKey, and updateCompanyTypes sends a batch of rows through updateDM with
 * updateCompanyTypeLine and deleteCompanyTypeLine as callbacks. Every entry point returns early
 * when initRequest fails and checks the "adminsetup_CM" right before any call on d. Both per-row
 * methods use the same d, so each one starts by clearing its parameters.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.CM
{
    public class CompanyType : GALTEVIO.Framework.RemoteObjectHandler, GALTEVIO.Framework.IValidation
    {
        #region GetData

        public com.TheSilentGroup.Fluorine.ASObject getData(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: get Data for the detail
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            if (!checkAccess("", 0, "adminsetup_CM")) { return setResponseAccessDenied(); }

            d.RemoveParameters();
            // Only the type key is sent here; unlike the list load and the update, no company key
            // goes with it.
            d.AddParameter("@CompanyTypeKey", u.OverrideBlank(parms["companyTypeKey"], 0));

            DataTable dt = (DataTable)d.ExecuteDataTable("sptCompanyTypeGet");

            addTable(dt, "table");

            return setResponse();
        }

        public com.TheSilentGroup.Fluorine.ASObject loadCompanyTypes(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: load list
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            if (!checkAccess("", 0, "adminsetup_CM")) { return setResponseAccessDenied(); }

            packageSetup(data, "", "adminsetup_CM", "", "companyTypeSetup");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            // The list call receives nothing but companyKey.
            addTable((DataTable)d.ExecuteDataTable("sptCompanyTypeGetList"), "list");

            return setResponse();
        }
        #endregion

        #region UpdateData
        public com.TheSilentGroup.Fluorine.ASObject updateCompanyTypes(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: update the lines of the data table
            Parameters: 
               request - must contain action.  each element in table will have own action
            Returns: 
               response - RemoteObject set by initResponse method
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            if (!hasRight("adminsetup_CM")) { return setResponseAccessDenied(); }

            DataManager dm = new DataManager((ASObject)parms["lines"]);
            DataManager.UpdateMethodCall mc = new DataManager.UpdateMethodCall(updateCompanyTypeLine);

            // updateDM is told the key field is "CompanyTypeKey", and both update delegates wrap
            // updateCompanyTypeLine.
            response["keyMap"] = updateDM(dm, "lines", "CompanyTypeKey", ref mc, new DataManager.UpdateMethodCall(updateCompanyTypeLine), new DataManager.DeleteMethodCall(deleteCompanyTypeLine));

            return setResponse();
        }

        private long updateCompanyTypeLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            // An exception from the parameters or the call is caught and recorded as a "row" error
            // with its message, and -1 is returned instead of a key.
            try
            {
                d.RemoveParameters();
                d.AddParameter("@CompanyTypeKey", u.OverrideBlank(item["CompanyTypeKey"], 0));
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@CompanyTypeName", u.DBValue(item["CompanyTypeName"]));
                // The fallback given for Active is 1, whereas the outcome, charge code and
                // department updates pass 0.
                d.AddParameter("@Active", u.OverrideBlank(item["Active"], 1));
                d.ExecNonQuery("sptCompanyTypeUpdate");

                // Unlike CalendarResource, the returned key is written only to response and not to
                // data; each row overwrites the previous one.
                long edKey = d.ReturnValue;
                response["CompanyTypeKey"] = edKey;

                return edKey;
            }
            catch (Exception ex)
            {
                appendError(ex.Message, "row", "", "");
                return -1;
            }
        }

        public void deleteCompanyTypeLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@CompanyTypeKey", item["CompanyTypeKey"]);
            d.ExecNonQuery("sptCompanyTypeDelete");

            // Only a ReturnValue of exactly -1 adds a row error tagged "adminCompanyType"; other
            // negative values add none.
            if (d.ReturnValue < 0)
            {
                if (d.ReturnValue == -1)
                {
                    appendError((d.ReturnValue - 1).ToString(), "row", item["CompanyTypeKey"].ToString(), "adminCompanyType");
                }
            }
        }
        #endregion

        #region Validate Data
        public bool prepImport(ref Validation validation)
        {
            // CompanyTypeName is checked against a length of 50, a quarter of the 200 used for the
            // other name fields in these handlers.
            validation.validLength("CompanyTypeName", 50);

            return (!validation.rowErrorsExist);
        }

        public bool validateData(ref Validation validation)
        {
            // Both validation methods return true only when no row errors exist after their
            // checks.
            validation.required("CompanyTypeName");

            return (!validation.rowErrorsExist);
        }
        #endregion
    }
}
