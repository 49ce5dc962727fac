/*
 * Maintains the company's media revision reasons. loadRevisionReasons returns the full list.
 * updateRevisionReason hands the client's changed lines to the inherited updateDM, which calls
 * back into updateRevisionReasonLine to save a row and deleteRevisionReasonLine to remove one.
 * Every public method first runs initRequest and returns the existing response if that fails, then
 * checks the adminsetup_media right before any database call. Both line methods reuse d across
 * calls, so each starts by calling RemoveParameters before adding its own parameters.
 */
#region

using System;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using static GALTEVIO.Framework.DataManager;

// Import functions from framework

#endregion

// MELVOTRO Functions
// database connection pulled from the inherited parent

namespace MELVOTRO.Modules.Admin.Media
{
    public class Media : GALTEVIO.Framework.RemoteObjectHandler
    {
        public ASObject loadRevisionReasons(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_media")) return setResponseAccessDenied();
            packageSetup(data, "", "adminsetup_media", "", "revisionReasons");

            //bring in each detail line
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            // @Active is sent as DBNull rather than a flag, so filtering by active state is left
            // to sptMediaRevisionReasonGetList.
            d.AddParameter("@Active", DBNull.Value);
            addTable(d.ExecuteDataTable("sptMediaRevisionReasonGetList"), "list");


            return setResponse();
        }

        public ASObject updateRevisionReason(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!hasRight("adminsetup_media", true))
                return setResponseAccessDenied();

            // The lines object is wrapped in a DataManager before it reaches updateDM, and the
            // trailing true argument is passed only here.
            var dm = new DataManager((ASObject) parms["lines"]);
            // updateRevisionReasonLine is both the ref delegate and the update callback, so new
            // and existing rows go through the same save procedure.
            UpdateMethodCall uc = updateRevisionReasonLine;

            response["keyMap"] = updateDM(
                dm,
                "lines",
                "MediaRevisionReasonKey", ref uc,
                updateRevisionReasonLine,
                deleteRevisionReasonLine, true);

            return setResponse();
        }


        private long updateRevisionReasonLine(ASObject dataItem)
        {
            try
            {
                d.RemoveParameters();
                d.AddParameter("@MediaRevisionReasonKey", u.OverrideBlank(dataItem["MediaRevisionReasonKey"], 0, ""),
                    0, 0);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@ReasonID", u.DBValue(dataItem["ReasonID"]), 0, 0);
                d.AddParameter("@Description", u.DBValue(dataItem["Description"]), 0, 0);
                d.AddParameter("@Active", u.OverrideBlank(dataItem["Active"], 0, ""), 0, 0);

                d.ExecNonQuery("sptMediaRevisionReasonUpdate");

                // A non-negative return is the saved key. A negative one is an error code, and
                // only -1 gets a message.
                var ret = d.ReturnValue;

                if (ret < 0)
                    switch (ret)
                    {
                        case -1:
                            appendError("A duplicate Media Revision Reason is preventing this record from being saved.",
                                "row", "", "");
                            break;
                    }

                // Even a negative code is written to data, and each saved line overwrites the
                // value left by the one before.
                data["MediaRevisionReasonKey"] = ret;
                return ret;
            }
            catch (Exception e)
            {
                // The exception message becomes a row error, and -1 is returned so the caller
                // still sees a negative result.
                appendError(e.Message, "row", "", "");
                return -1;
            }
        }

        public void deleteRevisionReasonLine(ASObject dataItem)
        {
            var pk = Convert.ToInt64(u.OverrideBlank(dataItem["MediaRevisionReasonKey"]));

            d.RemoveParameters();
            d.AddParameter("@MediaRevisionReasonKey", pk, 0, 0);
            d.ExecNonQuery("sptMediaRevisionReasonDelete");

            // A negative result is reported against this row's key with adminRevisionReason as the
            // last argument.
            if (d.ReturnValue < 0)
                appendError((d.ReturnValue - 1).ToString(), "row", pk.ToString(),
                    "adminRevisionReason");
        }
    }
}
