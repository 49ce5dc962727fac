/*
 * Serves calendar resource records to remote requests: getData returns one record,
 * loadCalendarResources returns the list, and updateCalendarResources applies a batch of edited
 * and deleted rows. Every public entry point first calls initRequest and returns its response
 * unchanged when that fails, then checks the "adminsetup_CM" right before touching d. The per-row
 * methods are handed to updateDM as delegates and share d, data and response with the entry
 * points, so each one clears d's parameters before adding its own.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.CM
{
    public class CalendarResource : GALTEVIO.Framework.RemoteObjectHandler, GALTEVIO.Framework.IValidation
    {
        #region GetData

        public com.TheSilentGroup.Fluorine.ASObject getData(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: get Data for the detail
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            // Reads check access with checkAccess, while updateCalendarResources uses hasRight;
            // both end in setResponseAccessDenied.
            if (!checkAccess("", 0, "adminsetup_CM")) { return setResponseAccessDenied(); }

            d.RemoveParameters();
            // The request field is spelled "calendarResourceKey" here, unlike the
            // "CalendarResourceKey" field read from rows in the update methods.
            d.AddParameter("@CalendarResourceKey", u.OverrideBlank(parms["calendarResourceKey"], 0));
            d.AddParameter("@CompanyKey", companyKey);

            DataTable dt = (DataTable)d.ExecuteDataTable("sptCalendarResourceGet");

            addTable(dt, "table");

            return setResponse();
        }

        public com.TheSilentGroup.Fluorine.ASObject loadCalendarResources(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: load list
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            if (!checkAccess("", 0, "adminsetup_CM")) { return setResponseAccessDenied(); }

            packageSetup(data, "", "adminsetup_CM", "", "calResourceSetup");

            d.RemoveParameters();
            // The list comes from the shared spInitLoad call, chosen by the "tCalendarResource"
            // name, with @CheckTime sent as DBNull.Value and the user key sent along with the
            // company key.
            d.AddParameter("@List", "tCalendarResource");
            d.AddParameter("@CheckTime", DBNull.Value);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@UserKey", userKey);
            addTable((DataTable)d.ExecuteDataTable("spInitLoad"), "list");

            return setResponse();
        }
        #endregion

        #region UpdateData
        public com.TheSilentGroup.Fluorine.ASObject updateCalendarResources(com.TheSilentGroup.Fluorine.ASObject request)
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

            // A "lines" value of any type other than ASObject throws InvalidCastException here,
            // before any row is written.
            DataManager dm = new DataManager((ASObject)parms["lines"]);
            DataManager.UpdateMethodCall mc = new DataManager.UpdateMethodCall(updateCalendarResourceLine);

            // mc and the second UpdateMethodCall both wrap updateCalendarResourceLine, and
            // updateDM is told the key field is "CalendarResourceKey"; whatever it returns goes
            // into response["keyMap"].
            response["keyMap"] = updateDM(dm, "lines", "CalendarResourceKey", ref mc, new DataManager.UpdateMethodCall(updateCalendarResourceLine), new DataManager.DeleteMethodCall(deleteCalendarResourceLine));

            return setResponse();
        }

        private long updateCalendarResourceLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            // Any exception from setting parameters or from the call is caught, its message is
            // recorded by appendError as a "row" error, and -1 is returned in place of a key.
            try
            {
                d.RemoveParameters();
                d.AddParameter("@CalendarResourceKey", u.OverrideBlank(item["CalendarResourceKey"], 0));
                d.AddParameter("@ResourceName", u.DBValue(item["ResourceName"]));
                d.AddParameter("@CompanyKey", companyKey);
                d.ExecNonQuery("sptCalendarResourceUpdate");

                // The key is read from d.ReturnValue and written to both data and response; when
                // several rows are sent, each call overwrites both, so they end up holding the
                // last row's key.
                long edKey = d.ReturnValue;
                data["CalendarResourceKey"] = edKey;
                response["CalendarResourceKey"] = edKey;
                return edKey;
            }
            catch (Exception ex)
            {
                appendError(ex.Message, "row", "", "");
                return -1;
            }
        }

        public void deleteCalendarResourceLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@CalendarResourceKey", item["CalendarResourceKey"]);
            d.ExecNonQuery("sptCalendarResourceDelete");

            // A negative ReturnValue adds a row error tagged with the row's key and
            // "adminCalendarResource"; zero or positive values add nothing.
            if (d.ReturnValue < 0)
            {
                appendError((d.ReturnValue - 1).ToString(), "row", item["CalendarResourceKey"].ToString(), "adminCalendarResource");
            }
        }
        #endregion

        #region Validate Data
        public bool prepImport(ref Validation validation)
        {
            // Import preparation only checks ResourceName against a length of 200, while the
            // required check is in validateData; both methods return true only when validation
            // reports no row errors.
            validation.validLength("ResourceName", 200);

            return (!validation.rowErrorsExist);
        }

        public bool validateData(ref Validation validation)
        {
            validation.required("ResourceName");

            return (!validation.rowErrorsExist);
        }
        #endregion
    }
}
