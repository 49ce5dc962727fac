/*
 * Serves remote requests for title rate sheets, each made of a header with a name and an active
 * flag plus lines that set an hourly rate for one title. Headers are saved by
 * updateTitleRateSheet. Lines are saved through updateDM, with updateTitleRateSheetDetailLine as
 * the per-row callback, while saveAdjustments writes a batch of rates directly and reloads the
 * sheet. updateEDI chains the two saves: it reads the header key that updateTitleRateSheet leaves
 * in response["key"] and stamps it onto new lines before they are saved. exportTitleRateSheet
 * narrows generated export SQL to one sheet and returns CSV, and the EDI region validates imported
 * header rows and line rows separately.
 */
using System;
using System.Collections;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using System.Data;
using System.Text;
using System.Web;

namespace MELVOTRO.Modules.Admin.Billing
{
    public class TitleRateSheet : RemoteObjectHandler, IValidation
    {

        /// <summary>
        /// Lists the company's rate sheets; adminsetup_timeoptions and adminsetup_billing are
        /// passed to checkAccess as one comma-separated rights list.
        /// </summary>
        public ASObject loadTitleRateSheets(ASObject request)
        {
            if (!initRequest(request))
            {
                return response;
            }

            //check for admin access
            if (!checkAccess("", 0, "adminsetup_timeoptions,adminsetup_billing"))
                return setResponseAccessDenied();

            // The ShowICTSetup setting is requested for the adminTitleRateSheet page along with
            // the list.
            packageSetup(data, "", "adminsetup_timeoptions,adminsetup_glcompanyaccess", "ShowICTSetup", "adminTitleRateSheet");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", this.companyKey);
            addTable(d.ExecuteDataTable("sptTitleRateSheetGetList"), "list");

            return setResponse();
        }

        /// <summary>
        /// Returns one sheet as two tables: header from sptTitleRateSheetGet, which takes only the
        /// sheet key, and lines from sptTitleRateSheetDetailGetRates, which also takes the company
        /// key.
        /// </summary>
        public ASObject loadTitleRateSheetDetails(ASObject request)
        {
            if (!initRequest(request))
            {
                return response;
            }

            //check for admin access
            if (!checkAccess("", 0, "adminsetup_timeoptions"))
                return setResponseAccessDenied();

            packageSetup(data, "", "adminsetup_timeoptions", "", "adminTitleRateSheetDetails");
            //Bind the attributes to send the request with.
            long key = u.OverrideBlank(parms["TitleRateSheetKey"], 0L);

            d.RemoveParameters();
            d.AddParameter("@TitleRateSheetKey", key);
            addTable(d.ExecuteDataTable("sptTitleRateSheetGet"), "header");
            
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@TitleRateSheetKey", key);
            addTable(d.ExecuteDataTable("sptTitleRateSheetDetailGetRates"), "lines");

            return setResponse();
        }

        /// <summary>
        /// Saves the sheet header and, on success, reloads its rate lines; the key returned by the
        /// save is placed in response["key"], which updateEDI reads right after calling this
        /// method.
        /// </summary>
        public ASObject updateTitleRateSheet(ASObject request)
        {
            //when calling the super function, passing no parameters to the call will mitigate the check
            //for authentication.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            //check for admin access
            //Check access rights. If false is sent in as the last parameter, view access is ok.
            if (!hasRight("adminsetup_timeoptions"))
                return setResponseAccessDenied();

            ASObject theData = (ASObject)parms["rateSheet"];

            try
            {
                d.RemoveParameters();
                d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, 16, u.OverrideBlank(theData["TitleRateSheetKey"], 0L));
                d.AddParameter("@RateSheetName", SqlDbType.VarChar, 100, u.DBValue(theData["RateSheetName"]));
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
                d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(theData["Active"]));
                d.ExecNonQuery("sptTitleRateSheetUpdate");
                // On a negative return the method stops before it sets response["key"] or loads
                // lines, so this call leaves no new key for the caller.
                if (d.ReturnValue < 0)
                {
                    appendError("This Rate Sheet could not be updated", "row");
                    return setResponse();
                }
                else
                {
                    response["key"] = d.ReturnValue;
                }

                // The same return value becomes the key for the lines query, so a newly created
                // sheet comes back with its lines in the same response.
                long rateSheetKey = d.ReturnValue;

                // The sheet key and company key are also copied into data for the client.
                data["TitleRateSheetKey"] = rateSheetKey;
                data["CompanyKey"] = this.companyKey;

                d.RemoveParameters();
                d.AddParameter("@CompanyKey", this.companyKey);
                d.AddParameter("@TitleRateSheetKey", rateSheetKey);
                addTable(d.ExecuteDataTable("sptTitleRateSheetDetailGetRates"), "lines");
            }
            catch (Exception e)
            {
                // A thrown error is recorded as a row error, and the method still returns normally
                // through setResponse.
                appendError(e.Message, "row");
            }

            return setResponse();
        }

        /// <summary>
        /// Saves edited rate lines via updateDM, using TitleRateSheetKey as the key column and this
        /// class's line callbacks; the resulting key map goes back as keyMap.
        /// </summary>
        public ASObject updateTitleRateSheetDetails(ASObject request)
        {
            //when calling the super function, passing no parameters to the call will mitigate the check
            //for authentication.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            //check for admin access
            //Check access rights. If false is sent in as the last parameter, view access is ok.
            if (!checkAccess("", 0, "adminsetup_timeoptions"))
            {
                return this.setResponseAccessDenied();
            }

            DataManager dmLine = new DataManager((ASObject)parms["lines"]);
            DataManager.UpdateMethodCall updateLineMeth = new DataManager.UpdateMethodCall(updateTitleRateSheetDetailLine);
            this.response["keyMap"] = this.updateDM(dmLine, "lines", "TitleRateSheetKey", ref updateLineMeth,
                new DataManager.UpdateMethodCall(updateTitleRateSheetDetailLine), new DataManager.DeleteMethodCall(deleteTitleRateSheetDetailLine));

            return this.setResponse();
        }

        /// <summary>
        /// Writes one title's rate into a sheet through sptTitleRateSheetDetailInsert. A procedure
        /// return of 0 makes the method record the line's TitleKey in data and return it; for
        /// example, TitleKey 42 gives 42. A negative return appends an error and yields -1, as does
        /// an exception, and any positive return falls through to 0.
        /// </summary>
        private long updateTitleRateSheetDetailLine(ASObject item)
        {
            try
            {
                d.RemoveParameters();
                d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, item["TitleRateSheetKey"]);
                d.AddParameter("@TitleKey", SqlDbType.Int, item["TitleKey"]);
                d.AddParameter("@HourlyRate", SqlDbType.Money, u.OverrideBlank(item["HourlyRate"], 0.0, "", 5));
                d.ExecNonQuery("sptTitleRateSheetDetailInsert");
                long result = d.ReturnValue;

                if (result == 0)
                {
                    data["TitleKey"] = item["TitleKey"];

                    return Convert.ToInt64(item["TitleKey"]);
                    
                }

                if (result < 0)
                {
                    appendError("This Rate Sheet line could not be updated", "row");
                    return -1;
                }
            }
            catch (Exception e)
            {
                appendError(e.Message, "row");
                return -1;
            }

            return 0;
        }

        /// <summary>
        /// Applies a batch of rates to one sheet: rateSheetKey comes from the request rather than
        /// from each line, and every line's TitleKey and HourlyRate go through the insert procedure
        /// that updateTitleRateSheetDetailLine also uses.
        /// </summary>
        public ASObject saveAdjustments(ASObject request)
        {
            if (!initRequest(request))
                return response;

            //check for admin access
            if (!checkAccess("", 0, "adminsetup_timeoptions"))
                return setResponseAccessDenied();

            long rateSheetKey;
            Array attrList;

            rateSheetKey = u.OverrideBlank(parms["rateSheetKey"], 0L);
            attrList = (Array)parms["lines"];

            // This loop does not read the insert's return value; the reload below sends back the
            // sheet as it is stored.
            foreach (ASObject attr in attrList)
            {
                d.RemoveParameters();
                d.AddParameter("@TitleRateSheetKey", SqlDbType.Int, rateSheetKey);
                d.AddParameter("@TitleKey", SqlDbType.Int, attr["TitleKey"]);
                d.AddParameter("@HourlyRate", SqlDbType.Money, u.OverrideBlank(attr["HourlyRate"], 0.0, "", 5));
                d.ExecNonQuery("sptTitleRateSheetDetailInsert");
            }

            //return the data about the update group
            d.RemoveParameters();
            d.AddParameter("@TitleRateSheetKey", rateSheetKey);
            addTable(d.ExecuteDataTable("sptTitleRateSheetGet"), "header");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@TitleRateSheetKey", rateSheetKey);
            addTable(d.ExecuteDataTable("sptTitleRateSheetDetailGetRates"), "lines");

            return setResponse();
        }

        /// <summary>
        /// Deletes a whole rate sheet by TitleRateSheetKey and reports the outcome in
        /// data["results"]: false for any negative return, true otherwise.
        /// </summary>
        public ASObject deleteTitleRateSheetDetails(ASObject request)
        {
            //when calling the super function, passing no parameters to the call will mitigate the check
            //for authentication.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            //check for admin access
            //Check access rights. If false is sent in as the last parameter, view access is ok.
            if (!checkAccess("", 0, "adminsetup_timeoptions"))
                return this.setResponseAccessDenied();

            long key = u.OverrideBlank(parms["TitleRateSheetKey"], 0L);

            d.RemoveParameters();
            d.AddParameter("@TitleRateSheetKey", u.OverrideBlank(parms["TitleRateSheetKey"], 0L));
            d.ExecNonQuery("sptTitleRateSheetDelete");

            if (d.ReturnValue < 0)
            {
                switch (d.ReturnValue)
                {
                    // Only -1 appends a row error; other negative codes just set results to false.
                    case -1:                        
                        this.appendError((d.ReturnValue - 1).ToString(), "row", key.ToString(), "adminTitleRateSheet");
                        break;                    
                    default:
                        break;
                }
                data["results"] = false;
            }
            else
            {
                data["results"] = true;
            }

            return setResponse();
        }

        /// <summary>
        /// Runs sptTitleRateSheetDelete, the procedure deleteTitleRateSheetDetails uses for a whole
        /// sheet, and reports a negative return as a row error tagged with the item's TitleKey.
        /// </summary>
        public void deleteTitleRateSheetDetailLine(ASObject item)
        {
            d.RemoveParameters();
            d.AddParameter("@TitleRateSheetKey", item["TitleypeKey"]);
            d.ExecNonQuery("sptTitleRateSheetDelete");
            if (d.ReturnValue < 0)
            {
                appendError((d.ReturnValue - 1).ToString(), "row", item["TitleKey"].ToString(), "adminActivityType");
            }
        }

        /// <summary>
        /// Exports one sheet's lines as CSV; this needs the dataexchange right rather than the
        /// time-options right used elsewhere in this class.
        /// </summary>
        public Object exportTitleRateSheet(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("dataexchange"))
                return setResponseAccessDenied();

            System.Text.StringBuilder writer = new System.Text.StringBuilder();
            long key = u.OverrideBlank(parms["TitleRateSheetKey"], 0L);
            Import import = new Import();
            // The same writer is passed by reference to generateExportSQL here and to
            // generateExportCsv below.
            string sql = import.generateExportSQL(request, ref writer);

            d.RemoveParameters();
            d.AddParameter("titleRateSheetKey", SqlDbType.Int, key.ToString());
            // The sheet filter is appended with AND, so the generated SQL must already contain a
            // WHERE clause; the key is bound as a parameter rather than written into the text.
            sql += " AND TitleRateSheetKey = @titleRateSheetKey";

            // dt is an inherited member, not a local, so this assignment replaces whatever table
            // it held.
            dt = d.ExecuteDataTable(CommandType.Text, sql);

            string csvText = import.generateExportCsv(dt, ref writer);
            data.Add("fileData", csvText);

            return setResponse();
        }

        /// <summary>
        /// Saves a sheet and its lines in one request, header first, because
        /// updateTitleRateSheetDetails saves new lines with whatever TitleRateSheetKey they carry.
        /// </summary>
        public ASObject updateEDI(ASObject request)
        {
            if (!initRequest(request))
                return response;

            updateTitleRateSheet(request);
            // Both calls share response, so the key that updateTitleRateSheet left there is read
            // before updateTitleRateSheetDetails runs.
            object rateSheetKey = response["key"];

            ASObject attrLines = (ASObject)parms["lines"];

            //because the key of the header is unknown when sending the lines, I have to update it here.
            foreach (ASObject i in (IEnumerable)attrLines["insertedItems"])
                i["TitleRateSheetKey"] = rateSheetKey;

            // Only insertedItems are stamped with the new key; other line sets keep the keys they
            // were sent with.
            updateTitleRateSheetDetails(request);

            data.Add("TitleRateSheetKey", rateSheetKey);

            return setResponse();
        }

        #region EDI

        /// <summary>
        /// Import checks are split by scope. Header rows get a RateSheetName limit of 100
        /// characters, matching the VarChar(100) parameter in updateTitleRateSheet, plus an Active
        /// check. Line rows resolve TitleKey through validTitle and check HourlyRate as a number.
        /// </summary>
        public Boolean prepImport(ref Validation validation)
        {
            if (validation.fieldScope == Validation.ValidationFieldScope.HeaderFieldsOnly)
            {
                validation.validLength("RateSheetName", 100);
                validation.validBoolean("Active", true);
            }
            else //line
            {
                Functions functions = new Functions();
                string titleKeyString = validation.getFieldValue("TitleKey");
                long titleKey = functions.validTitle(validation.companyKey, titleKeyString, -1);
                validation.setEntityKey("TitleKey", titleKey);
                validation.validNumber("HourlyRate", 0.0, false);
            }
            return !validation.rowErrorsExist;
        }

        /// <summary>
        /// Header rows need RateSheetName; line rows need both TitleKey and HourlyRate.
        /// </summary>
        public Boolean validateData(ref Validation validation)
        {
            if (validation.fieldScope == Validation.ValidationFieldScope.HeaderFieldsOnly)
            {
                validation.required("RateSheetName");
            }
            else //line
            {
                validation.required("TitleKey");
                validation.required("HourlyRate");
            }
            return !validation.rowErrorsExist;
        }

        #endregion
    }
}
