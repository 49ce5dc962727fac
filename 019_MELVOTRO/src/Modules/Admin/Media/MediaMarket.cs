/*
 * Backs the admin media market setup. getData returns one market by key and loadMediaMarkets
 * returns the company's list. updateMediaMarkets passes edited lines to the inherited updateDM,
 * which calls updateMediaMarketLine or deleteMediaMarketLine for each line. The class also
 * implements IValidation for imported rows: prepImport checks the Active flag and field lengths,
 * and validateData checks required fields. Each returns true only when the shared validation
 * object holds no row errors. The request methods start with initRequest and then the
 * adminsetup_media access check, and return early if either fails.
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
    public class MediaMarket : GALTEVIO.Framework.RemoteObjectHandler, IValidation
    {
        public ASObject getData(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_media")) return setResponseAccessDenied();

            //get user list of notes (depending on user filter and/or company admin function rights)
            d.RemoveParameters();
            // The key is read as mediaMarketKey in lower camel case, with 0 given to OverrideBlank
            // for a blank value.
            d.AddParameter("@MediaMarketKey", u.OverrideBlank(parms["mediaMarketKey"], 0, ""), 0, 0);
            var t = d.ExecuteDataTable("sptMediaMarketGet");
            addTable(t, "table");

            return setResponse();
        }

        public ASObject loadMediaMarkets(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!checkAccess("", 0, "adminsetup_media")) return setResponseAccessDenied();
            packageSetup(data, "", "adminsetup_media", "", "mediaMarkets");

            //bring in each detail line
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            addTable(d.ExecuteDataTable("sptMediaMarketGetList"), "list");


            return setResponse();
        }

        public ASObject updateMediaMarkets(ASObject request)
        {
            //Set Up The Request
            if (!initRequest(request))
                return response;

            //Checking access permission
            if (!hasRight("adminsetup_media", true))
                return setResponseAccessDenied();

            // updateMediaMarketLine is both the ref delegate and the update callback, so inserts
            // and updates share one procedure.
            UpdateMethodCall uc = updateMediaMarketLine;
            response["keyMap"] = updateDM(
                (ASObject) parms["lines"],
                "lines",
                "MediaMarketKey", ref uc,
                updateMediaMarketLine,
                deleteMediaMarketLine);

            return setResponse();
        }


        private long updateMediaMarketLine(ASObject dataItem)
        {
            try
            {
                d.RemoveParameters();
                // The key passes through OverrideBlank with 0, so a new line still sends a value
                // for @MediaMarketKey.
                d.AddParameter("@MediaMarketKey", u.OverrideBlank(dataItem["MediaMarketKey"], 0, ""), 0, 0);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@POKind", u.OverrideBlank(dataItem["POKind"], 0, ""), 0, 0);
                d.AddParameter("@MarketID", u.DBValue(dataItem["MarketID"]), 0, 0);
                d.AddParameter("@MarketName", u.DBValue(dataItem["MarketName"]), 0, 0);
                d.AddParameter("@Active", u.OverrideBlank(dataItem["Active"], 0, ""), 0, 0);
                d.AddParameter("@Rank", u.DBValue(dataItem["Rank"]), 0, 0);

                d.ExecNonQuery("sptMediaMarketUpdate");

                // A non-negative return is the market key. -1 means a duplicate, and other
                // negative codes are returned without a message.
                var ret = d.ReturnValue;

                if (ret < 0)
                    switch (ret)
                    {
                        case -1:
                            appendError("A duplicate Media Market is preventing this record from being saved.", "row",
                                "", "");
                            break;
                    }

                // The key is written to both data and response, so after a multi-line save both
                // hold the last line's result.
                data["MediaMarketKey"] = ret;
                response["MediaMarketKey"] = ret;
                return ret;
            }
            catch (Exception e)
            {
                // Exceptions become a row error with the exception message, and -1 is returned.
                appendError(e.Message, "row", "", "");
                return -1;
            }
        }

        private void deleteMediaMarketLine(ASObject dataItem)
        {
            // OverrideBlank is called here without the 0 fallback that the save path passes.
            var pk = Convert.ToInt64(u.OverrideBlank(dataItem["MediaMarketKey"]));

            d.RemoveParameters();
            d.AddParameter("@MediaMarketKey", pk, 0, 0);
            d.ExecNonQuery("sptMediaMarketDelete");

            // The row's key goes with any negative delete result, with an empty final argument.
            if (d.ReturnValue < 0)
                appendError((d.ReturnValue - 1).ToString(), "row", pk.ToString(),
                    "");
        }


        public bool prepImport(ref Validation validation)
        {
            validation.validBoolean("Active", true);
            // Import rows are held to 200 characters for MarketName and 50 for MarketID.
            validation.validLength("MarketName", 200);
            validation.validLength("MarketID", 50);
            // Returns false when any check above left a row error on the validation object.
            return !validation.rowErrorsExist;
        }

        public bool validateData(ref Validation validation)
        {
            // Both fields must be present before a row counts as valid.
            validation.required("MarketName");
            validation.required("MarketID");
            return !validation.rowErrorsExist;
        }
    }
}
