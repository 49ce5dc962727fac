/*
 * Serves remote requests for the current company's billing titles: it fetches one title, loads the
 * title list with its setup options, and saves or deletes edited rows through stored procedures.
 * Every public request method first calls initRequest and returns its response if that fails.
 * updateTitle passes the edited lines to updateDM, with updateTitleLine and deleteTitleLine as the
 * per-row callbacks. Those callbacks report failures through appendError instead of throwing. The
 * EDI region supplies the import hooks: prepImport checks lengths, numbers and lookups and turns a
 * semicolon-separated ServiceKey column into service rows, and validateData enforces the required
 * fields.
 */
using System;
using System.Collections;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using System.Data;
using System.Web;

namespace MELVOTRO.Modules.Admin.Billing
{
    public class Title : RemoteObjectHandler, IValidation
    {
        /// <summary>
        /// Looks up a title by TitleKey and TitleID, scoped to the caller's company key, and
        /// returns the sptTitleGet result as the table named table.
        /// </summary>
        public ASObject getData(ASObject request)
        {
            if (!initRequest(request))
            {
                return response;
            }

            d.RemoveParameters();
            d.AddParameter("@TitleKey", u.OverrideBlank(parms["TitleKey"], 0L));
            d.AddParameter("@TitleID", u.OverrideBlank(parms["TitleID"]));
            d.AddParameter("@CompanyKey", this.companyKey);
            DataTable dt = d.ExecuteDataTable("sptTitleGet");
            addTable(dt, "table");

            return setResponse();
        }

        public ASObject loadTitles(ASObject request)
        {
            if (!initRequest(request))
            {
                return response;
            }

            // Loading the list needs the adminsetup_globaloptionslists right, the same right
            // updateTitle checks before saving.
            if (!checkAccess("", 0, "adminsetup_globaloptionslists"))
                return setResponseAccessDenied();

            // Requests the UseDepartment, RequireDepartment and AvalaraEnabled settings for the
            // titlesSetup page along with the list.
            packageSetup(data, "", "adminUserSettings", "UseDepartment,RequireDepartment,AvalaraEnabled", "titlesSetup");

            d.RemoveParameters();
            d.AddParameter("@CompanyKey", this.companyKey);
            DataSet ds = d.ExecuteDataset("sptTitleGetAllDetails");

            // Only the first table of the dataset is sent back, under the name list; any further
            // tables from sptTitleGetAllDetails are not sent.
            addTable(ds.Tables[0], "list");

            return response;
        }

        public ASObject updateTitle(ASObject request)
        {
            //when calling the super function, passing no parameters to the call will mitigate the check for authentication.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            if (!this.hasRight("adminsetup_globaloptionslists"))
                return this.setResponseAccessDenied();

            // The lines object holds the client's edited rows; updateDM gets TitleKey as the key
            // column, updateTitleLine for saves and deleteTitleLine for deletes, and its result
            // goes back as keyMap.
            DataManager dmLine = new DataManager((ASObject)parms["lines"]);
            DataManager.UpdateMethodCall updateLineMeth = new DataManager.UpdateMethodCall(updateTitleLine);

            this.response["keyMap"] = this.updateDM(dmLine, "lines", "TitleKey", ref updateLineMeth,
                new DataManager.UpdateMethodCall(updateTitleLine), new DataManager.DeleteMethodCall(deleteTitleLine));

            return this.setResponse();
        }

        /// <summary>
        /// Saves one title row through sptTitleUpdate and returns the procedure's return value as
        /// the row's key, or -1 when an exception is caught.
        /// </summary>
        private long updateTitleLine(ASObject dataItem)
        {
            try
            {
                d.RemoveParameters();
                d.AddParameter("@TitleKey", u.OverrideBlank(dataItem["TitleKey"], 0L));
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@TitleID", u.DBValue(dataItem["TitleID"]));
                d.AddParameter("@TitleName", u.DBValue(dataItem["TitleName"]));
                d.AddParameter("@HourlyRate", u.OverrideBlank(dataItem["HourlyRate"], 0.0, "", 2));
                d.AddParameter("@HourlyCost", u.OverrideBlank(dataItem["HourlyCost"], 0.0, "", 2));
                d.AddParameter("@Active", u.OverrideBlank(dataItem["Active"], 0L));
                d.AddParameter("@DepartmentKey", u.OverrideBlank(dataItem["DepartmentKey"], 0L));
                d.AddParameter("@WorkTypeKey", u.OverrideBlank(dataItem["WorkTypeKey"], 0L));
                d.AddParameter("@GLAccountKey", u.OverrideBlank(dataItem["GLAccountKey"], 0L));
                d.AddParameter("@Taxable", u.OverrideBlank(dataItem["Taxable"], 0L));
                d.AddParameter("@Taxable2", u.OverrideBlank(dataItem["Taxable2"], 0L));
                d.AddParameter("@AvalaraTaxCodeKey", u.DBValue(dataItem["AvalaraTaxCodeKey"]));
                d.ExecNonQuery("sptTitleUpdate");
                long result = d.ReturnValue;
                if (result < 0)
                {
                    // Only -1 is turned into a row error, tagged with the item's ItemKey and the
                    // adminTitleUpdate context; other negative codes are returned without an error
                    // being appended.
                    switch (result)
                    {
                        case -1:
                            this.appendError(d.ReturnValue.ToString(), "row", dataItem["ItemKey"].ToString(), "adminTitleUpdate");
                            break;
                    }

                }
                // Service links are written after the title so they can use the key the procedure
                // returned in result; this step is skipped when the row has no TitleServiceKeys.
                if (dataItem["TitleServiceKeys"] != null)
                    updateChildTable("tTitleService", "TitleKey", result, "ServiceKey", dataItem["TitleServiceKeys"].ToString());

                // Each saved row overwrites response["TitleKey"], so after a multi-row save it
                // holds the key of the last row processed.
                this.response["TitleKey"] = result;
                return result;

            }
            catch (Exception e)
            {
                appendError(e.Message, "row");
                return -1;
            }

        }

        /// <summary>
        /// Deletes a title by TitleKey within the current company; a null TitleKey converts to 0,
        /// and a non-numeric one throws, since no try block wraps this method.
        /// </summary>
        private void deleteTitleLine(ASObject dataItem)
        {
            long key = Convert.ToInt64(dataItem["TitleKey"]);
            d.RemoveParameters();
            d.AddParameter("@TitleKey", key);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.ExecNonQuery("sptTitleDelete");

            // Any negative return is reported with its numeric code, the key and the
            // adminTitleDelete context.
            if (d.ReturnValue < 0)
            {
                this.appendError(d.ReturnValue.ToString(), "row", key.ToString(), "adminTitleDelete");
            }
        }

        #region EDI

        /// <summary>
        /// Checks one imported title row: ID up to 50 and TitleName up to 500 characters, both
        /// hourly amounts as numbers, and DepartmentKey and WorkTypeKey resolved to entity keys
        /// through lookups, but only when those columns are present.
        /// </summary>
        public Boolean prepImport(ref Validation validation)
        {
            Functions functions = new Functions();

            validation.validLength("ID", 50);
            validation.validLength("TitleName", 500);
            validation.validNumber("HourlyRate", 0.0, false);
            validation.validNumber("HourlyCost", 0.0, false);

            if (validation.columnExists("DepartmentKey"))
                validation.setEntityKey("DepartmentKey", functions.ValidDepartment(validation.s.CompanyKey, validation.getFieldValue("DepartmentKey")));

            if (validation.columnExists("WorkTypeKey"))
                validation.setEntityKey("WorkTypeKey", functions.ValidBillingItem(validation.getFieldValue("WorkTypeKey"), validation.s.CompanyKey));

            validation.validBoolean("Active", 1);
            validation.validBoolean("Taxable", false);
            validation.validBoolean("Taxable2", false);

            //Titles only have one service, so this allows for the import being backwards compatible, but sets it up to support multiple service for the future
            //(if anyone looking at this code gets lost, the import will set them up in an arraylist and the validation object set's this arraylist in to the field
            //value responsible for writing the data joins values; "service" (with the esoteric lowercase "s" is the value this file uses)
            ArrayList titleServices = new ArrayList();
            // A ServiceKey value such as "A;B" becomes two entries, each with TitleKey 0 and the
            // key validService resolves for its part; when the column is absent, services is set
            // to an empty array.
            if (validation.columnExists("ServiceKey"))
            {
                foreach (string key in validation.getFieldValue("ServiceKey").Split(';'))
                {
                    ASObject obj = new ASObject();
                    obj.Add("TitleKey", 0);
                    obj.Add("ServiceKey", functions.validService(validation.companyKey, key));
                    titleServices.Add(obj);
                }
            }
            validation.setFieldValue("services", titleServices.ToArray());
            
            // Every check above adds its failures to the same validation object instead of
            // returning early, so rowErrorsExist reflects all of them.
            return !validation.rowErrorsExist;
        }

        public Boolean validateData(ref Validation validation)
        {
            // TitleID and TitleName are required on every imported title row.
            validation.required("TitleID");
            validation.required("TitleName");

            //If "RequireDepartments" is enabled, a title must carry a DepartmentKey.
            if (validation.s.RequireDepartments)
            {
                validation.required("DepartmentKey");
            }

            return !validation.rowErrorsExist;
        }

        #endregion
    }
}
