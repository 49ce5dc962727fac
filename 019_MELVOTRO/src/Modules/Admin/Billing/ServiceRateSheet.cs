#define COMPANY
#define QUES_01
using System;
using System.Data;

using Chilkat;

using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

using WJF = GALTEVIO.Framework;

using Fluorine = com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin.Billing
{
    public class ServiceRateSheet : WJF.RemoteObjectHandler, WJF.IValidation
    {
        private bool _forAPI = false;

        //-------------------------------------------------------------------------------
        //          Action Methods
        //-------------------------------------------------------------------------------
        public Fluorine.ASObject loadServiceRateSheets(Fluorine.ASObject request)
        {
            if (!initRequest(request, true)) { return response; };
#if ! WJAPI
            if (!checkAccess("", 0, "adminsetup_timeoptions", true)) { return setResponseAccessDenied(); }
#endif
            packageSetup(data, "", "adminsetup_timeoptions,adminsetup_glcompanyaccess", "ShowICTSetup", "adminServiceRateSheet|adminServiceRateSheetDetails|serviceSetup");
            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            addTable((DataTable)d.ExecuteDataTable("sptTimeRateSheetGetList"), "list");

            return setResponse();
        }

        public Fluorine.ASObject updateServiceRateSheet(Fluorine.ASObject request)
        {
            if (!initRequest(request, true)) { return response; };
            if (!hasRight("adminsetup_timeoptions", true)) { return setResponseAccessDenied(); }

            Fluorine.ASObject rateSheet = (Fluorine.ASObject)((Fluorine.ASObject)parms)["rateSheet"];
            Boolean isNew = false;
            System.Data.DataRow oldRateSheetRow = null;
            if (u.OverrideBlank(rateSheet[@"TimeRateSheetKey"], 0) == 0)
            {
                isNew = true;
            }
            else
            {
                d.RemoveParameters();
                d.AddParameter("@TimeRateSheetKey", u.OverrideBlank(rateSheet[@"TimeRateSheetKey"], 0));
                oldRateSheetRow = d.ExecuteDataRow("sptTimeRateSheetGet");
            }

            try
            {
                d.RemoveParameters();
                d.AddParameter("@TimeRateSheetKey", System.Data.SqlDbType.Int, 16, u.OverrideBlank(rateSheet[@"TimeRateSheetKey"], 0));
                d.AddParameter("@RateSheetName", System.Data.SqlDbType.VarChar, 100, u.DBValue(rateSheet[@"RateSheetName"]));
                d.AddParameter("@CompanyKey", System.Data.SqlDbType.Int, 16, companyKey);
                d.AddParameter("@Active", System.Data.SqlDbType.TinyInt, 16, u.DBValue(rateSheet[@"Active"]));
                d.ExecNonQuery("sptTimeRateSheetUpdate");


                if (d.ReturnValue < 0)
                {
                    appendError("This Rate Sheet could not be updated", "row");
                }
                else
                {
                    response["key"] = d.ReturnValue;
                }
                long newRateSheetKey = d.ReturnValue;
                data["TimeRateSheetKey"] = newRateSheetKey;
                data["CompanyKey"] = companyKey;
                if (isNew)
                {
                    f.LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Added", 0, "Service rate Sheet: " + u.OverrideBlank(rateSheet[@"RateSheetName"], "") + " was created", "", "", 0);
                }
                else
                {
                    string changedMessage = "";
                    if (u.OverrideBlank(oldRateSheetRow["RateSheetName"], "") != u.OverrideBlank(rateSheet[@"RateSheetName"], ""))
                    { changedMessage = " name was changed from " + u.OverrideBlank(oldRateSheetRow["RateSheetName"], ""); }
                    if (u.OverrideBlank(oldRateSheetRow["Active"], 0) != u.OverrideBlank(rateSheet[@"Active"], 0))
                    {
                        if (changedMessage.Length > 0)
                        {
                            if (u.OverrideBlank(rateSheet[@"Active"], 0) == 0)
                            { changedMessage += " and was made inactive. "; }
                            else
                            { changedMessage += " and was made active. "; }
                        }
                        else
                        {
                            if (u.OverrideBlank(rateSheet[@"Active"], 0) == 0)
                            { changedMessage = " and was made inactive. "; }
                            else
                            { changedMessage = " and was made active. "; }
                        }

                    }
                    string logMessage = "Service rate Sheet: " + u.OverrideBlank(rateSheet[@"RateSheetName"], "") + changedMessage;
                    f.LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Updated", 0, logMessage, "", "", 0);
                }

                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@TimeRateSheetKey", newRateSheetKey);

                addTable((DataTable)d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines");

            }
            catch (System.Exception e)
            {
                appendError(e.Message, "row");
            }


            return setResponse();
        }

        public Fluorine.ASObject loadServiceRateSheetDetails(Fluorine.ASObject request)
        {
            if (!initRequest(request, true)) { return response; };
#if ! WJAPI
            if (!checkAccess("", 0, "adminsetup_timeoptions", true)) { return setResponseAccessDenied(); }
#endif
            packageSetup(data, "", "adminsetup_timeoptions", "", "adminServiceRateSheetDetails");
            long recordKey = u.OverrideBlank(((Fluorine.ASObject)parms)["TimeRateSheetKey"], 0);

            d.RemoveParameters();
            d.AddParameter("@TimeRateSheetKey", recordKey);
            addTable((DataTable)d.ExecuteDataTable("sptTimeRateSheetGet"), "header");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@TimeRateSheetKey", recordKey);
            addTable((DataTable)d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines");

            return setResponse();
        }

        public Fluorine.ASObject deleteServiceRateSheetDetails(Fluorine.ASObject request)
        {
            if (!initRequest(request, true)) { return response; };
#if ! WJAPI
            if (!checkAccess("", 0, "adminsetup_timeoptions", true)) { return setResponseAccessDenied(); }
#endif
            long recordKey = u.OverrideBlank(((Fluorine.ASObject)parms)["TimeRateSheetKey"], 0);
            d.RemoveParameters();
            d.AddParameter("@TimeRateSheetKey", recordKey);
            System.Data.DataRow oldRateSheetRow = d.ExecuteDataRow("sptTimeRateSheetGet");
            d.RemoveParameters();
            d.AddParameter("@TimeRateSheetKey", u.OverrideBlank(((Fluorine.ASObject)parms)["TimeRateSheetKey"], 0));
            d.ExecNonQuery("sptTimeRateSheetDelete");

            if (d.ReturnValue < 0)
            {
                long val = d.ReturnValue;
                switch (val)
                {
                    case -1:
                        appendError((d.ReturnValue - 1).ToString(), "row", recordKey.ToString(), "adminServiceRateSheet");
                        break;
                }
                data["results"] = false;
            }
            else
            {
                f.LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Deleted", 0, "Service rate Sheet: " + u.OverrideBlank(oldRateSheetRow["RateSheetName"], "") + " was deleted", "", "", 0);
                data["results"] = true;
            }

            return setResponse();
        }

        public Fluorine.ASObject updateServiceRateSheetDetails(Fluorine.ASObject request)
        {

            if (!initRequest(request, true)) { return response; };
            string info = parmsForTest;

#if ! WJAPI
            if (!checkAccess("", 0, "adminsetup_timeoptions", true)) { return setResponseAccessDenied(); }
#endif
            WJF.DataManager dm = new WJF.DataManager((Fluorine.ASObject)((Fluorine.ASObject)parms)["lines"]);
            WJF.DataManager.UpdateMethodCall val_updateServiceRateSheet = updateServiceRateSheetDetailLine;
            response["keyMap"] = updateDM(dm, "lines", "ReasonKey", ref val_updateServiceRateSheet, new WJF.DataManager.UpdateMethodCall(updateServiceRateSheetDetailLine), new WJF.DataManager.DeleteMethodCall(deleteServiceRateSheetDetailLine), true);

            return setResponse();
        }

        public void deleteServiceRateSheetDetailLine(Fluorine.ASObject item)
        {

            d.RemoveParameters();
            d.AddParameter("@TimeRateSheetKey", ((Fluorine.ASObject)item)["ActivityTypeKey"]);
            d.ExecNonQuery("sptTimeRateSheetDelete");

            if (d.ReturnValue < 0)
            {
                appendError((d.ReturnValue - 1).ToString(), "row", ((Fluorine.ASObject)item)["ActivityTypeKey"].ToString(), "adminActivityType");
            }
        }

        private long updateServiceRateSheetDetailLine(Fluorine.ASObject item)
        {


            d.RemoveParameters();
            d.AddParameter("@TimeRateSheetKey", ((Fluorine.ASObject)item)["TimeRateSheetKey"]);
            d.AddParameter("@ServiceKey", ((Fluorine.ASObject)item)["ServiceKey"]);
            System.Data.DataRow oldRate = d.ExecuteDataRow("sptTimeRateSheetDetailServiceGet");

            try
            {
                d.RemoveParameters();
                d.AddParameter("@TimeRateSheetKey", System.Data.SqlDbType.Int, ((Fluorine.ASObject)item)["TimeRateSheetKey"]);
                d.AddParameter("@ServiceKey", System.Data.SqlDbType.Int, ((Fluorine.ASObject)item)["ServiceKey"]);
                d.AddParameter("@HourlyRate1", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)item)["Rate1"], 0.0, "", 5));
                d.AddParameter("@HourlyRate2", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)item)["Rate2"], 0.0, "", 5));
                d.AddParameter("@HourlyRate3", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)item)["Rate3"], 0.0, "", 5));
                d.AddParameter("@HourlyRate4", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)item)["Rate4"], 0.0, "", 5));
                d.AddParameter("@HourlyRate5", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)item)["Rate5"], 0.0, "", 5));
                d.AddParameter("@InvoiceLabel", System.Data.SqlDbType.VarChar, 100, u.DBValue(((Fluorine.ASObject)item)["InvoiceLabel"]));
                d.AddParameter("@HourlyCost", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)item)["HourlyCost"], 0.0, "", 5));
                d.ExecNonQuery("sptTimeRateSheetDetailInsert");
                long returnValue = d.ReturnValue;
                string logMessage = "";
                if (u.OverrideBlank(oldRate["HourlyRate1"], 0.0, "", 5) != u.OverrideBlank(((Fluorine.ASObject)item)["Rate1"], 0.0, "", 5))
                { logMessage = " Rate 1 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate1"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate1"], 0.0, "", 5).ToString(); }
                if (u.OverrideBlank(oldRate["HourlyRate2"], 0.0, "", 5) != u.OverrideBlank(((Fluorine.ASObject)item)["Rate2"], 0.0, "", 5))
                {
                    if (logMessage.Length > 0)
                    {
                        logMessage = logMessage + ", Rate 2 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate2"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate2"], 0.0, "", 5).ToString();
                    }
                    else
                    {
                        logMessage = " Rate 2 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate2"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate2"], 0.0, "", 5).ToString();
                    }
                }
                if (u.OverrideBlank(oldRate["HourlyRate3"], 0.0, "", 5) != u.OverrideBlank(((Fluorine.ASObject)item)["Rate3"], 0.0, "", 5))
                {
                    if (logMessage.Length > 0)
                    {
                        logMessage = logMessage + ", Rate 3 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate3"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate3"], 0.0, "", 5).ToString();
                    }
                    else
                    {
                        logMessage = " Rate 3 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate3"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate3"], 0.0, "", 5).ToString();
                    }
                }
                if (u.OverrideBlank(oldRate["HourlyRate4"], 0.0, "", 5) != u.OverrideBlank(((Fluorine.ASObject)item)["Rate4"], 0.0, "", 5))
                {
                    if (logMessage.Length > 0)
                    {
                        logMessage = logMessage + ", Rate 4 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate4"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate4"], 0.0, "", 5).ToString();
                    }
                    else
                    {
                        logMessage = " Rate 4 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate4"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate4"], 0.0, "", 5).ToString();
                    }
                }
                if (u.OverrideBlank(oldRate["HourlyRate5"], 0.0, "", 5) != u.OverrideBlank(((Fluorine.ASObject)item)["Rate5"], 0.0, "", 5))
                {
                    if (logMessage.Length > 0)
                    {
                        logMessage = logMessage + ", Rate 5 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate5"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate5"], 0.0, "", 5).ToString();
                    }
                    else
                    {
                        logMessage = " Rate 5 was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["Rate5"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyRate5"], 0.0, "", 5).ToString();
                    }
                }
                if (u.OverrideBlank(oldRate["HourlyCost"], 0.0, "", 5) != u.OverrideBlank(((Fluorine.ASObject)item)["HourlyCost"], 0.0, "", 5))
                {
                    if (logMessage.Length > 0)
                    {
                        logMessage = logMessage + ", Hourly Cost was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["HourlyCost"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyCost"], 0.0, "", 5).ToString();
                    }
                    else
                    {
                        logMessage = " Hourly Cost was changed to " + u.OverrideBlank(((Fluorine.ASObject)item)["HourlyCost"], 0.0, "", 5).ToString() + " from " + u.OverrideBlank(oldRate["HourlyCost"], 0.0, "", 5).ToString();
                    }
                }

                string message = "Service rate Sheet: " + u.OverrideBlank(oldRate["RateSheetName"], "") + " Service: " + u.OverrideBlank(oldRate["Description"], "") + logMessage;
                f.LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Updated", 0, message, "", "", 0);

                if (returnValue == 0)
                {
                    //New Record so the key will most likely be different
                    data["ServiceKey"] = ((Fluorine.ASObject)item)["ServiceKey"];
                    return System.Convert.ToInt64(((Fluorine.ASObject)item)["ServiceKey"]);
                }
                else
                {
                    return 0; //success
                }

            }
            catch (System.Exception e)
            {
                appendError(e.Message, "row");
                return -1;
            }


        }
        public Fluorine.ASObject saveAdjustments(Fluorine.ASObject request)
        {
            if (!initRequest(request, true)) { return response; };
#if ! WJAPI
            if (!checkAccess("", 0, "adminsetup_timeoptions", true)) { return setResponseAccessDenied(); }
#endif

            long rateSheetKey = u.OverrideBlank(((Fluorine.ASObject)parms)["rateSheetKey"], 0);
            double adjustment = u.OverrideBlank(((Fluorine.ASObject)parms)["adjustment"], 0.0, "", 2);
            long adjustByType = u.OverrideBlank(((Fluorine.ASObject)parms)["adjustBy"], 0);
            System.Array adjustData = (System.Array)((Fluorine.ASObject)parms)["lines"];
            d.RemoveParameters();
            d.AddParameter("@TimeRateSheetKey", rateSheetKey);
            System.Data.DataRow rateSheetRow = d.ExecuteDataRow("sptTimeRateSheetGet");
            foreach (Fluorine.ASObject adjustDetail in adjustData)
            {
                d.RemoveParameters();
                d.AddParameter("@TimeRateSheetKey", System.Data.SqlDbType.Int, rateSheetKey);
                d.AddParameter("@ServiceKey", System.Data.SqlDbType.Int, ((Fluorine.ASObject)adjustDetail)["ServiceKey"]);
                d.AddParameter("@HourlyRate1", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)adjustDetail)["Rate1"], 0.0, "", 5));
                d.AddParameter("@HourlyRate2", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)adjustDetail)["Rate2"], 0.0, "", 5));
                d.AddParameter("@HourlyRate3", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)adjustDetail)["Rate3"], 0.0, "", 5));
                d.AddParameter("@HourlyRate4", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)adjustDetail)["Rate4"], 0.0, "", 5));
                d.AddParameter("@HourlyRate5", System.Data.SqlDbType.Money, u.OverrideBlank(((Fluorine.ASObject)adjustDetail)["Rate5"], 0.0, "", 5));
                d.ExecNonQuery("sptTimeRateSheetDetailInsert");
            }
            string message = "";
            if (adjustByType > 0)
            { message = "Service rate Sheet: " + u.OverrideBlank(rateSheetRow["RateSheetName"], "") + " was adjusted by " + adjustment.ToString() + " dollars"; }
            else
            { message = "Service rate Sheet: " + u.OverrideBlank(rateSheetRow["RateSheetName"], "") + " was adjusted by " + adjustment.ToString() + " percent"; }
            f.LogEvent(companyKey, userKey, "Service Rate Sheet", 0, "Updated", 0, message, "", "", 0);
            d.RemoveParameters();
            d.AddParameter("@TimeRateSheetKey", rateSheetKey);
            addTable((DataTable)d.ExecuteDataTable("sptTimeRateSheetGet"), "header");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@TimeRateSheetKey", rateSheetKey);
            addTable((DataTable)d.ExecuteDataTable("sptTimeRateSheetDetailGetRates"), "lines");
            return setResponse();
        }
        public object exportServiceRateSheet(Fluorine.ASObject request)
        {

            if (!initRequest(request, true, /*bypassAuthentication*/ false)) { return response; };
#if ! WJAPI
            if (!hasRight("dataexchange", true)) { return setResponseAccessDenied(); }
#endif
            Import newImport = new Import();



            long timeRateSheetKey = u.OverrideBlank(((Fluorine.ASObject)parms)["TimeRateSheetKey"], 0);
            string excludeExportFields = u.OverrideBlank(((Fluorine.ASObject)parms)["ExcludeExportFields"], "");
            string excludeExportHeaders = u.OverrideBlank(((Fluorine.ASObject)parms)["ExcludeExportHeaders"], "");


            //So export headers can be parsed;
            System.Text.StringBuilder headers = new System.Text.StringBuilder();
            string SQL = newImport.generateExportSQL(request, ref headers);

            //remove unwanted excluded export
            foreach (string header in excludeExportHeaders.Split('|'))
            {
                if (header.Length > 0)
                {
                    headers = headers.Replace(header, "");
                }
            }

            //remove unwanted excluded fields from the select list only
            System.Text.RegularExpressions.Match fromMatch = System.Text.RegularExpressions.Regex.Match(SQL, @"\bFROM\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            int selectEnd = fromMatch.Success ? fromMatch.Index : 0;
            string selectList = SQL.Substring(0, selectEnd);
            string sqlRest = SQL.Substring(selectEnd);
            foreach (string field in excludeExportFields.Split('|'))
            {
                if (field.Length > 0)
                {
                    selectList = selectList.Replace(field, "");
                }
            }
            SQL = selectList + sqlRest;



            //Now finish the SQL.
            d.RemoveParameters();
            d.AddParameter("timeRateSheetKey", System.Data.SqlDbType.Int, timeRateSheetKey.ToString());
            if (timeRateSheetKey > 0)
            {
                SQL = SQL + " AND TimeRateSheetKey = @timeRateSheetKey";
            }
            SQL = SQL + " Order by RateSheetName, ServiceCode";


            dt = d.ExecuteDataTable(CommandType.Text, SQL);

            string stringData = newImport.generateExportCsv(dt, ref headers);

            data.Add("fileData", stringData);


            return setResponse();

        }



        public object getRateSheetByName(Fluorine.ASObject request)
        {

            if (!initRequest(request, true)) { return response; };

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            string rateSheetName = ((Fluorine.ASObject)parms)["rateSheetName"].ToString();
            if (rateSheetName.Length > 100)
            {
                rateSheetName = rateSheetName.Substring(0, 100);
            }
            d.AddParameter("@RateSheetName", u.OverrideBlank(rateSheetName, ""));

            var dt = d.ExecuteDataTable("sptTimeRateSheetGetByRateSheetName");

            if (dt.Rows.Count > 0)
            {
                data.Add("rateSheet", u.getASObjectFromDataRow(dt.Rows[0]));
            }
            else
            {
                data.Add("rateSheet", new Fluorine.ASObject());
            }

            return setResponse();


        }

        public Fluorine.ASObject updateEDI(Fluorine.ASObject request)
        {

            //The API calls
            //-------------
            //Procedure for update
            //-------------
            //1.Send ASObject edi containing header and collection of "lines".
            //2.from that the header data is sent through updateServiceRateSheet.
            //3. Retrive key from first call of updateServiceRateSheet
            //4.Place key as child of all lines to maintain relational diagram order.
            //5.Send collection of lines into updateServiceRateSheetDetails which are each updated by themselves in this section of code.







            if (!initRequest(request, true)) { return response; };
            Fluorine.ASObject rateSheetLogin = updateServiceRateSheet(request);
            object serviceRateSheetKey = response["key"];
            Fluorine.ASObject serviceRateSheetLines = (Fluorine.ASObject)((Fluorine.ASObject)parms)["lines"];
            foreach (Fluorine.ASObject serviceRateSheetLine in (System.Collections.IEnumerable)serviceRateSheetLines["insertedItems"])
            {
                serviceRateSheetLine["TimeRateSheetKey"] = serviceRateSheetKey;
            }
            updateServiceRateSheetDetails(request);
            data.Add("serviceRateSheetKey", serviceRateSheetKey);
            return setResponse();
        }

        public Boolean prepImport(ref WJF.Validation validation)
        {
            if (validation.fieldScope == WJF.Validation.ValidationFieldScope.HeaderFieldsOnly)
            {
                validation.validLength("RateSheetName", 100);
                validation.validBoolean("Active");
            }
            else
            {
                WJF.Functions f = new WJF.Functions();
                validation.setEntityKey("ServiceKey", f.validService(validation.companyKey, validation.getFieldValue("ServiceKey")));
                validation.validNumber("Rate1", 0, false);
                validation.validNumber("Rate2", 0, false);
                validation.validNumber("Rate3", 0, false);
                validation.validNumber("Rate4", 0, false);
                validation.validNumber("Rate5", 0, false);

            }

            return !validation.rowErrorsExist;
        }

        public Boolean validateData(ref WJF.Validation validation)
        {
            if (validation.fieldScope == WJF.Validation.ValidationFieldScope.HeaderFieldsOnly)
            {
                //----------Start Required Fields Here----------

                validation.required("RateSheetName");



                //----------End Required Fields Here----------
            }
            else
            {

                //----------Start Required Fields Here----------
                //Required Lines

                validation.required("ServiceKey");
                validation.required("Rate1");

                //----------End Required Fields Here----------

            }

            return !validation.rowErrorsExist;
        }
    }
}
