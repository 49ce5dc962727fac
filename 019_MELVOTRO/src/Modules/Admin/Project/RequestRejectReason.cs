/*
 * Loads and saves the company's request reject reasons for remote clients, and validates imported
 * reason rows. Loading requires access to the global options lists and fetches the rows through
 * sptRequestRejectReasonGetList with a null Active filter. Saving requires the same right and
 * passes the client's lines to updateDM, which calls back into the per-line update and delete
 * methods. Those methods report negative procedure results through appendError against the row's
 * key.
 */
using System;
using MELVOTRO;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;
namespace MELVOTRO.Modules.Admin.Project
{
    public class RequestRejectReason : RemoteObjectHandler, IValidation
    {
        /// <summary>
        /// get request reject reasons as part of load global options.
        /// </summary>
        public ASObject loadRequestRejectReasons(ASObject request)
        {
            if (!this.initRequest(request, true))
            {
                return response;
            }
            if (!this.checkAccess("", 0, "adminsetup_globaloptionslists", true, false, false, ""))
            {
                return setResponseAccessDenied();
            }
            this.packageSetup(data, "", "", "ProjectNumStyle", "", "");
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            // The Active filter is sent as a database null rather than a flag value.
            this.d.AddParameter("@Active", DBNull.Value);
            addTable(d.ExecuteDataTable("sptRequestRejectReasonGetList"), "list");
            return setResponse();
        }

        public ASObject updateRequestRejectReasons(ASObject request)
        {
            if (!this.initRequest(request, true))
            {
                return response;
            }
            if (!this.hasRight("adminsetup_globaloptionslists", true))
            {
                return setResponseAccessDenied();
            }
            GALTEVIO.Framework.DataManager dataManager = new GALTEVIO.Framework.DataManager((ASObject)this.parms["lines"]);
            GALTEVIO.Framework.DataManager.UpdateMethodCall fOpenNew = this.updateRequestRejectReasonLine;
            response["keyMap"] = updateDM(dataManager, "lines", "RequestRejectReasonKey", ref fOpenNew, this.updateRequestRejectReasonLine, this.deleteRequestRejectReasonLine, true);
            return setResponse();
        }

        private long updateRequestRejectReasonLine(ASObject item)
        {
            d.RemoveParameters();
            // DBValue with 0 followed by OverrideBlank turns a missing or blank key into 0.
            d.AddParameter("@RequestRejectReasonKey", u.OverrideBlank(u.DBValue(item["RequestRejectReasonKey"], 0), 0, ""));
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@ReasonName", u.DBValue(item["ReasonName"]));
            d.AddParameter("@Description", u.DBValue(item["Description"]));
            d.AddParameter("@Active", u.OverrideBlank(item["Active"], 0, ""));
            d.ExecNonQuery("sptRequestRejectReasonUpdate");
            // The raw return value is stored in response and data before it is checked, so a
            // failed save leaves the negative code in both.
            response["RequestRejectReasonKey"] = d.ReturnValue;
            data["RequestRejectReasonKey"] = d.ReturnValue;
			// A non-negative result is returned as the key. A result of -1 records error code "-2"
			// (ReturnValue - 1), other negative results record nothing, and every failure returns
			// 0 to updateDM.
			if (d.ReturnValue < 0)
			{
				if (d.ReturnValue == -1)
				{
					this.appendError((d.ReturnValue - 1).ToString(), "row", item["RequestRejectReasonKey"].ToString(), "requestRejectReason");
				}
			}
			else
			{
				return d.ReturnValue;
			}
			return 0;
        }

        public void deleteRequestRejectReasonLine(ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@RequestRejectReasonKey", item["RequestRejectReasonKey"]);
            d.ExecNonQuery("sptRequestRejectReasonDelete");
            // Any negative return is recorded as an error whose code is the return value itself.
            if (d.ReturnValue < 0){
                this.appendError(d.ReturnValue.ToString(), "row", item["RequestRejectReasonKey"].ToString(), "requestRejectReason");
            }
        }

        public bool prepImport(ref GALTEVIO.Framework.Validation validation)
        {
            validation.validBoolean("Active", true);
            validation.validLength("ReasonName", 200);
            validation.validLength("Description", 400);
            return !validation.rowErrorsExist;
        }


        public bool validateData(ref GALTEVIO.Framework.Validation validation)
        {
            // ReasonName is the only required field. prepImport checks Active as a boolean and
            // caps ReasonName at 200 and Description at 400 characters.
            validation.required("ReasonName");
            return !validation.rowErrorsExist;
        }
    }
}
