/*
 * Serves opportunity outcome records, which are stored and keyed as lead outcomes, to remote
 * requests. getData and loadOppOutcomes read one record or the company's list, and
 * updateOppOutcomes passes a batch of rows to updateDM with updateOppOutcomeLine and
 * deleteOppOutcomeLine as callbacks. Every entry point returns early when initRequest fails and
 * checks the "adminsetup_CM" right first. The per-row methods share d and response, and each reads
 * d.ReturnValue after its call to decide whether to record a row error.
 */
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.CM
{
   public class OppOutcome : GALTEVIO.Framework.RemoteObjectHandler, GALTEVIO.Framework.IValidation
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
            // The request field is "opportunityOutcomeKey", but the parameter and the row field
            // used everywhere else in this handler is LeadOutcomeKey.
            d.AddParameter("@LeadOutcomeKey", u.OverrideBlank(parms["opportunityOutcomeKey"], 0));

            DataTable dt = (DataTable)d.ExecuteDataTable("sptLeadOutcomeGet");

            addTable(dt, "table");

            return setResponse();
        }

        public com.TheSilentGroup.Fluorine.ASObject loadOppOutcomes(com.TheSilentGroup.Fluorine.ASObject request)
        {
            /*---------------------------------------------------------------------
            Function: load list
            Parameters: 
            -----------------------------------------------------------------------*/
            if (!initRequest(request)) { return response; }
            if (!checkAccess("", 0, "adminsetup_CM")) { return setResponseAccessDenied(); }

            // packageSetup is called with "oppOutcomeSetup" before the list query, in the same
            // order as the other list loads.
            packageSetup(data, "", "adminsetup_CM", "", "oppOutcomeSetup");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            addTable((DataTable)d.ExecuteDataTable("sptLeadOutcomeGetList"), "list");

            return setResponse();
        }
       #endregion

        #region UpdateData

        public void deleteOppOutcomeLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@LeadOutcomeKey", item["LeadOutcomeKey"]);
            d.ExecNonQuery("sptLeadOutcomeDelete");

            // Any negative ReturnValue becomes a row error tagged "adminOppOutcome" and the row's
            // key; non-negative values add nothing.
            if (d.ReturnValue < 0)
            {
                appendError((d.ReturnValue - 1).ToString(), "row", item["LeadOutcomeKey"].ToString(), "adminOppOutcome");
            }
        }

        public com.TheSilentGroup.Fluorine.ASObject updateOppOutcomes(com.TheSilentGroup.Fluorine.ASObject request)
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
            DataManager.UpdateMethodCall mc = new DataManager.UpdateMethodCall(updateOppOutcomeLine);

            // updateDM is told the key field is "LeadOutcomeKey"; what it returns goes into
            // response["keyMap"].
            response["keyMap"] = updateDM(dm, "lines", "LeadOutcomeKey", ref mc, new DataManager.UpdateMethodCall(updateOppOutcomeLine), new DataManager.DeleteMethodCall(deleteOppOutcomeLine));

            return setResponse();
        }

        /// <summary>
        /// There is no try/catch here, so an exception from d passes up to updateDM and the caller
        /// instead of becoming a row error as it does in CalendarResource and CompanyType.
        /// </summary>
        private long updateOppOutcomeLine(com.TheSilentGroup.Fluorine.ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@LeadOutcomeKey", u.OverrideBlank(item["LeadOutcomeKey"], 0));
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@Outcome", u.DBValue(item["Outcome"]));
            d.AddParameter("@PositiveOutcome", u.OverrideBlank(item["PositiveOutcome"], 0));
            d.AddParameter("@Active", u.OverrideBlank(item["Active"], 0));
            d.ExecNonQuery("sptLeadOutcomeUpdate");
            // ReturnValue is written to response before it is checked, so a failed row also leaves
            // its negative code there.
            response["LeadOutcomeKey"] = d.ReturnValue;

            if (d.ReturnValue < 0)
            {
                // Only -1 has a case, and the error text is the code itself, "-1"; other negative
                // codes are returned with no error added.
                switch (d.ReturnValue)
                {
                    case -1:
                        appendError(d.ReturnValue.ToString(), "row", item["LeadOutcomeKey"].ToString(), "adminOppOutcome");
                        break;
                }
            }

            return d.ReturnValue;
        }

        public bool prepImport(ref Validation validation)
        {
            validation.validLength("Outcome", 200);
            // Import checks PositiveOutcome as a boolean along with the 200-character Outcome
            // length; Active gets no import check here.
            validation.validBoolean("PositiveOutcome", false);

            return (!validation.rowErrorsExist);
        }

        public bool validateData(ref Validation validation)
        {
            // Outcome is the only required field.
            validation.required("Outcome");
            
            return (!validation.rowErrorsExist);
        }

        #endregion
    }
}
