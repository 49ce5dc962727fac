/*
 * Handles standard purchasing texts one record per request rather than through updateDM. getData
 * reads one text by key, loadText lists the company's texts, updateText saves one text from flat
 * request parameters, and deleteText removes one. updateEDI accepts the same fields nested in a
 * standardText object. It copies them into a new RemoteObjectRequest and runs updateText on that,
 * so initRequest, the access check and the save all come from updateText. prepImport and
 * validateData are the IValidation checks applied to imported rows.
 */
#region

using System;
using System.Collections;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using static GALTEVIO.Framework.DataManager;
using MELVOTRO;

// Import functions from framework

#endregion

namespace MELVOTRO.Modules.Admin.Purchasing
{
    public class StandardText : GALTEVIO.Framework.RemoteObjectHandler, IValidation
    {
        public ASObject getData(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_purchasing")) return setResponseAccessDenied();

            //get user list of notes (depending on user filter and/or company admin function rights)
            d.RemoveParameters();
            // The key is read as standardTextKey in lower camel case, while updateText and
            // deleteText read StandardTextKey.
            d.AddParameter("@StandardTextKey", u.OverrideBlank(parms["standardTextKey"], 0, ""), 0, 0);
            var t = d.ExecuteDataTable("sptStandardTextGet");
            addTable(t, "table");

            return setResponse();
        }

        public ASObject loadText(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_purchasing")) return setResponseAccessDenied();

            //bring in each detail line
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            addTable(d.ExecuteDataTable("sptStandardTextGetList"), "list");


            return setResponse();
        }


        /// <summary>
        /// Saving checks access with checkAccess, not the hasRight call used by the line-based
        /// update methods.
        /// </summary>
        public ASObject updateText(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_purchasing")) return setResponseAccessDenied();

            d.RemoveParameters();
            d.AddParameter("@StandardTextKey", u.OverrideBlank(parms["StandardTextKey"], 0, ""), 0, 0);
            d.AddParameter("@CompanyKey", companyKey, 0, 0);
            // OverrideBlank is given PO Header for Type, 1 for Active and 0 for BelowSignature.
            d.AddParameter("@Type", u.OverrideBlank(parms["Type"], "PO Header"), 0, 0);
            // TextName and StandardText go to the procedure without any blank handling.
            d.AddParameter("@TextName", parms["TextName"], 0, 0);
            d.AddParameter("@StandardText", parms["StandardText"], 0, 0);
            d.AddParameter("@Active", u.OverrideBlank(parms["Active"], 1, ""), 0, 0);
            d.AddParameter("@BelowSignature", u.OverrideBlank(parms["BelowSignature"], 0, ""), 0, 0);
            d.ExecNonQuery("sptStandardTextUpdate");

            // The procedure's return value is handed back twice: as key in data and as
            // StandardTextKey in the response.
            data["key"] = d.ReturnValue;
            response["StandardTextKey"] = d.ReturnValue;

            return setResponse();
        }

        public ASObject deleteText(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_purchasing")) return setResponseAccessDenied();

            d.RemoveParameters();
            d.AddParameter("@StandardTextKey", u.OverrideBlank(parms["StandardTextKey"], 0, ""), 0, 0);
            d.ExecNonQuery("sptStandardTextDelete");
            // Any negative result gives the same fixed message, and the response is still returned
            // normally.
            if (d.ReturnValue < 0)
                appendError("Can not delete this text", "row", "", "");

            return setResponse();
        }


        public ASObject updateEDI(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            // Each entry of the nested object becomes a parameter of a new request that carries
            // the current company and user keys.
            var standardText = (ASObject) parms["standardText"];
            var req = new RemoteObjectRequest(companyKey, userKey);
            foreach (DictionaryEntry eLine in standardText) req.addParam(eLine.Key.ToString(), eLine.Value);

            // updateText runs initRequest on the new request, so its own parameter setup and
            // access check apply.
            return updateText(req);
        }


        public bool prepImport(ref Validation validation)
        {
            validation.validBoolean("Active", true);
            validation.validLength("Type", 20);
            validation.validLength("TextName", 100);
            // 2147483647 is the largest Int32 value, so StandardText gets the widest length limit
            // an int can hold.
            validation.validLength("StandardText", 2147483647);
            return !validation.rowErrorsExist;
        }

        public bool validateData(ref Validation validation)
        {
            validation.required("TextName");
            validation.required("StandardText");
            // Returns true only if neither required field produced a row error.
            return !validation.rowErrorsExist;
        }
    }
}
