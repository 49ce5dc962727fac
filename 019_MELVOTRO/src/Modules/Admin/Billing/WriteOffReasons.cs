/*
 * Serves remote requests for the current company's write-off reasons: it reads one reason, loads
 * the list, and saves or deletes edited rows through stored procedures. Each request method checks
 * the adminsetup_billing right after initRequest. updateData routes edited lines through updateDM,
 * with updateWriteOffReason and deleteWriteOffReason as the row callbacks. The import hooks at the
 * end apply length limits that match the parameter sizes used when saving.
 */
using System;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using System.Data;
using System.Web;

namespace MELVOTRO.Modules.Admin.Billing
{
    public class WriteOffReasons : RemoteObjectHandler, IValidation
    {
        public ASObject getData(ASObject request)
        {
            if (!initRequest(request))
            {
                return response;
            }

            //check for admin access
            if (!checkAccess("", 0, "adminsetup_billing"))
                return setResponseAccessDenied();

            d.RemoveParameters();
            // The request key is read as writeOffReasonKey with a lowercase w, unlike the
            // WriteOffReasonKey field that updates and deletes use.
            d.AddParameter("@WriteOffReasonKey", u.OverrideBlank(parms["writeOffReasonKey"], 0L));
            DataTable dt = d.ExecuteDataTable("sptWriteOffReasonGet");
            addTable(dt, "table");

            //return the private data
            return setResponse();
        }

        public ASObject loadWriteOffReasons(ASObject request)
        {
            if (!initRequest(request))
            {
                return response;
            }

            //check for admin access
            if (!checkAccess("", 0, "adminsetup_billing"))
                return setResponseAccessDenied();

            string setupPage = "writeOffReasonSetup";

            // Setup data for writeOffReasonSetup is packaged only when loaded("loaded") returns
            // false, so later loads can skip it.
            if (!loaded("loaded"))
            {
                //get user data
                packageSetup(data, "", "", "", setupPage);

            }

            // The list comes from the general spInitLoad procedure, selected by the table name
            // tWriteOffReason; CheckTime is sent as DBNull, and the user key is passed along with
            // the company key.
            d.RemoveParameters();
            d.AddParameter("@List", "tWriteOffReason");
            d.AddParameter("@CheckTime", System.DBNull.Value);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@UserKey", userKey);
            addTable(d.ExecuteDataTable("spInitLoad"), "list");
                        
            return setResponse();
        }

        public ASObject updateData(ASObject request)
        {
            //when calling the super function, passing no parameters to the call will mitigate the check
            //for authentication.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            //Check access rights. If false is sent in as the last parameter, view access is ok.
            if (!hasRight("adminsetup_billing"))
                return setResponseAccessDenied();

            DataManager dmLine = new DataManager((ASObject)parms["lines"]);
            DataManager.UpdateMethodCall updateLineMeth = new DataManager.UpdateMethodCall(updateWriteOffReason);
            this.response["keyMap"] = this.updateDM(dmLine, "lines", "WriteOffReasonKey", ref updateLineMeth,
                new DataManager.UpdateMethodCall(updateWriteOffReason), new DataManager.DeleteMethodCall(deleteWriteOffReason));

            return this.setResponse();

        }

        /// <summary>
        /// Saves one reason via sptWriteOffReasonUpdate; the VarChar sizes of 200 and 4000 match
        /// the limits prepImport applies to ReasonName and Description.
        /// </summary>
        private long updateWriteOffReason(ASObject dataItem)
        {
            try
            {
                d.RemoveParameters();
                d.AddParameter("@WriteOffReasonKey", SqlDbType.Int, 16, u.OverrideBlank(dataItem["WriteOffReasonKey"], 0L));
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
                d.AddParameter("@ReasonName", SqlDbType.VarChar, 200, dataItem["ReasonName"]);
                d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(dataItem["Description"]));
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(dataItem["Active"]));
                d.ExecNonQuery("sptWriteOffReasonUpdate");
                long result = d.ReturnValue;
                // A negative result appends an error tagged with the incoming key, but the result
                // is still written to data and response and returned, so the caller sees the
                // negative value.
                if (result < 0)
                {
                    this.appendError("Error saving this record.", "row", u.OverrideBlank(dataItem["WriteOffReasonKey"], 0L).ToString(), "adminWriteOffReasons");
                }

                // Each saved row overwrites these keys, so after a multi-row save they hold the
                // key of the last row processed.
                this.data["WriteOffReasonKey"] = result;
                this.response["WriteOffReasonKey"] = result;
                return result;
            }
            catch (Exception e)
            {
                appendError(e.Message, "row");
                // Returning -1 on an exception keeps the result negative, the same as a failed
                // save.
                return -1;
            }
        }

        /// <summary>
        /// Deletes one reason by key; each of the return codes -1 to -4 is passed on as its code
        /// with a delete context, and any other negative value gets a general message.
        /// </summary>
        private void deleteWriteOffReason(ASObject dataItem)
        {
            long key = Convert.ToInt64(u.OverrideBlank(dataItem["WriteOffReasonKey"]));
            d.RemoveParameters();
            d.AddParameter("@WriteOffReasonKey", key);
            d.ExecNonQuery("sptWriteOffReasonDelete");

            if (d.ReturnValue < 0)
            {
                switch (d.ReturnValue)
                {
                    case -1:
                        appendError("-1", "row", key.ToString(), "adminWriteOffReasonDelete");
                        break;
                    case -2:
                        appendError("-2", "row", key.ToString(), "adminWriteOffReasonDelete");
                        break;
                    case -3:
                        appendError("-3", "row", key.ToString(), "adminWriteOffReasonsDelete");
                        break;
                    case -4:
                        appendError("-4", "row", key.ToString(), "adminWriteOffReasonsDelete");
                        break;
                    default:
                        appendError("Error deleting this record.", "row", key.ToString(), "adminBillingGroupDelete");
                        break;
                }
            }
        }

        #region EDI

        public Boolean prepImport(ref Validation validation)
        {
            // Active is checked as a boolean, and Description and ReasonName are limited to 4000
            // and 200 characters, the same sizes used by the save parameters.
            validation.validBoolean("Active", true);
            validation.validLength("Description", 4000);
            validation.validLength("ReasonName", 200);

            return !validation.rowErrorsExist;
        }

        public Boolean validateData(ref Validation validation)
        {
            // ReasonName is the only field required at this stage.
            validation.required("ReasonName");

            return !validation.rowErrorsExist;
        }

        #endregion
    }
}
