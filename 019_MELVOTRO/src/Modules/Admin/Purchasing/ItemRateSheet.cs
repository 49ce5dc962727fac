/*
 * Serves remote requests that list, load, save, delete and export item rate sheets, each with a
 * header and per-item lines, and checks their rows for import. Each public handler first calls
 * initRequest and stops with the prepared response if that fails. It then checks a right, fills
 * parameters on the shared data object d and runs a stored procedure, and places tables or values
 * in data before setResponse builds the reply. updateEDI chains the header save and the line save:
 * the header's new key is copied into inserted lines before the lines are written. prepImport and
 * validateData validate header fields and line fields separately, according to the field scope of
 * the Validation they receive.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin.Purchasing
{
    /// <summary>
    /// Item Rate Sheet
    /// </summary>
    public class ItemRateSheet : RemoteObjectHandler, IValidation
    {
        /// <summary>
        /// Delete Rate Sheet
        /// </summary>
        /// <param name="request">Flourine request:  parms.itemRateSheetKey</param>
        /// <returns>Flourine Response:  data.results = true/false</returns>
        public ASObject deleteItemRateSheet(ASObject request)
        {
            if (!this.initRequest(request))
                return this.response;

            if (!this.checkAccess("", 0, "adminsetup_timeoptions", true))
                return setResponseAccessDenied();

            // A blank or absent key becomes 0, so the delete procedure still runs and reports the
            // outcome through its return value.
            long itemRateSheetKey = u.OverrideBlank(this.parms["itemRateSheetKey"], (long)0);

            // Delete the object.
            this.d.RemoveParameters();
            // Parameters from any earlier call on the shared d are cleared first so they do not
            // leak into this procedure call.
            this.d.AddParameter("@ItemRateSheetKey", itemRateSheetKey);
            this.d.ExecNonQuery("sptItemRateSheetDelete");

            // A negative return value from the procedure means the delete did not happen and
            // results is set to false.
            if (this.d.ReturnValue < 0)
            {
                switch (d.ReturnValue)
                {
                    case -2:
                        // The error code sent is one less than the return value, so a return of -2
                        // is reported as "-3".
                        appendError(((int)(d.ReturnValue - 1)).ToString(), "row", itemRateSheetKey.ToString(), "adminActivityType");
                        break;

                    case -1:
                        // A return of -1 is reported as "-2"; other negative values add no error
                        // but still set results to false.
                        appendError(((int)(d.ReturnValue - 1)).ToString(), "row", itemRateSheetKey.ToString(), "adminActivityType");
                        break;

                    default:
                        break;
                }

                this.data["results"] = false;
            }
            else
                this.data["results"] = true;

            return this.setResponse();
        }

        /// <summary>
        /// returns a list of item rate sheets
        /// </summary>
        /// <param name="request">Flourine request: none</param>
        /// <returns>Flourine response:  data.list</returns>
        public ASObject loadItemRateSheets(ASObject request)
        {
            if (!this.initRequest(request))
                return this.response;

            if (!this.checkAccess("", 0, "adminsetup_timeoptions", true))
                return setResponseAccessDenied();

            //-- setup link options and package
            this.packageSetup(this.data, "", "adminsetup_timeoptions,adminsetup_glcompanyaccess", "ShowICTSetup", "adminItemRateSheet");

            this.d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            // Active is passed as a database null rather than true or false, so the procedure is
            // not asked to filter on it.
            d.AddParameter("@Active", DBNull.Value);
            this.addTable(this.d.ExecuteDataTable("sptItemRateSheetGetList"), "list");

            //-- return setup information
            return this.setResponse();
        }

        /// <summary>
        /// create or update rate sheet.
        /// </summary>
        /// <param name="request">Flourine request:  parms.rateSheet</param>
        /// <returns>Flourine response:  newDP</returns>
        public ASObject updateItemRateSheet(ASObject request)
        {
            if (!this.initRequest(request))
                return this.response;

            if (!this.hasRight("adminsetup_purchasing"))
                return this.setResponseAccessDenied();

            // The whole header arrives as a single object under parms.rateSheet, and its fields
            // are read by name below.
            ASObject rs = (ASObject)this.parms["rateSheet"];

            try
            {
                this.d.RemoveParameters();
                // A missing ItemRateSheetKey becomes 0, which the update procedure receives in
                // place of an existing key.
                this.d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, 16, u.OverrideBlank(rs["ItemRateSheetKey"], (long)0));
                this.d.AddParameter("@CompanyKey", SqlDbType.Int, 16, this.companyKey);
                this.d.AddParameter("@RateSheetName", SqlDbType.VarChar, 50, u.DBValue(rs["RateSheetName"]));
                this.d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(rs["Active"]));

                this.d.ExecNonQuery("sptItemRateSheetUpdate");

                // A negative return value means the save failed; otherwise the return value is
                // placed in response.key.
                if (this.d.ReturnValue < 0)
                    this.appendError("This Rate Sheet could not be updated");
                else
                {
                    // updateEDI reads this key after calling this method, so it depends on the key
                    // being set here.
                    this.response["key"] = this.d.ReturnValue;
                }

                long rateSheetKey = this.d.ReturnValue;

                this.data["ItemRateSheetKey"] = rateSheetKey;

                d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@ItemRateSheetKey", rateSheetKey);
                // Lines for the saved sheet are reloaded and returned, so the client gets the
                // current detail rows together with the header key.
                this.addTable(this.d.ExecuteDataTable("sptItemRateSheetDetailGetList"), "lines");

            }
            catch (Exception ex)
            {
                // Any exception in the save or the reload is turned into an error on the response
                // instead of being thrown to the caller.
                this.appendError(ex.Message);
            }

            return this.setResponse();
        }

        /// <summary>
        /// Get the item rate sheet header and lines
        /// </summary>
        /// <param name="request">Flourine request:  parms.ItemRateSheetKey</param>
        /// <returns>Flourine response:  data.header (item rate sheet header)
        /// data.lines (item rate sheet lines)</returns>
        public ASObject loadItemRateSheetDetails(ASObject request)
        {
            if (!this.initRequest(request))
                return this.response;

            if (!this.checkAccess("", 0, "adminsetup_timeoptions", true))
                return setResponseAccessDenied();

            //-- setup link options and package
            this.packageSetup(this.data, "", "adminsetup_timeoptions", "", "adminItemRateSheetDetails");

            long itemRateSheetKey = u.OverrideBlank(this.parms["ItemRateSheetKey"], (long)0);

            // The new-items procedure runs only for an existing sheet (key above 0). It runs
            // before the detail list is read, so anything it writes shows up in lines.
            if (itemRateSheetKey > 0)
            {
                this.d.RemoveParameters();
                d.AddParameter("@CompanyKey", companyKey);
                d.AddParameter("@ItemRateSheetKey", itemRateSheetKey);
                this.d.ExecNonQuery("sptItemRateSheetNewItems");
            }

            // Header and lines are still queried when the key is 0, so a new sheet gets the same
            // response shape.
            this.d.RemoveParameters();
            this.d.AddParameter("@ItemRateSheetKey", itemRateSheetKey);
            this.addTable(this.d.ExecuteDataTable("sptItemRateSheetGet"), "header");

            this.d.RemoveParameters();
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@ItemRateSheetKey", itemRateSheetKey);
            this.addTable(this.d.ExecuteDataTable("sptItemRateSheetDetailGetList"), "lines");

            //-- return setup information
            return this.setResponse();
        }

        /// <summary>
        /// Update item rate sheet lines
        /// </summary>
        /// <param name="request">Flourine request:
        /// parms.lines = list of lines
        /// </param>
        /// <returns>
        /// response.keyMap = updated translated lines since it's possible to insert and delete new rows before calling
        /// this function so the UID may have changed</returns>
        public ASObject updateItemRateSheetDetails(ASObject request)
        {
            if (!this.initRequest(request))
                return this.response;

            if (!this.hasRight("adminsetup_purchasing"))
                return this.setResponseAccessDenied();

            // parms.lines holds the client's change set, which DataManager wraps. updateDM walks
            // it and calls the update or delete handler given for each changed row.
            DataManager dm = new DataManager((ASObject)this.parms["lines"]);
            DataManager.UpdateMethodCall um = new DataManager.UpdateMethodCall(this.updateItemRateSheetDetailLine);

            // keyMap is keyed by ItemKey and returned so the client can match its rows to the keys
            // produced by the save.
            this.response["keyMap"] = updateDM(dm, "lines", "ItemKey", ref um, new DataManager.UpdateMethodCall(this.updateItemRateSheetDetailLine), new DataManager.DeleteMethodCall(this.deleteItemRateSheetDetailLine));

            return this.setResponse();
        }

        /// <summary>
        /// Delete a rate sheet detail line
        /// </summary>
        /// <param name="item">line to delete</param>
        public void deleteItemRateSheetDetailLine(ASObject item)
        {
            this.d.RemoveParameters();
            this.d.AddParameter("@ActivityTypeKey", item["ActivityTypeKey"]);

            // A negative return value adds a row error. The error code is again one less than the
            // return value, as in deleteItemRateSheet.
            this.d.ExecNonQuery("sptActivityTypeDelete");

            if (this.d.ReturnValue < 0)
            {
                this.appendError((d.ReturnValue - 1).ToString(), "row", item["ActivityTypeKey"].ToString(), "adminActivityType");
            }
        }


        /// <summary>
        /// Update or create rate sheet detail line
        /// </summary>
        /// <param name="item">line to update</param>
        /// <returns>Item Key</returns>
        private long updateItemRateSheetDetailLine(ASObject item)
        {
            try
            {
                this.d.RemoveParameters();
                // ItemRateSheetKey must already be on the line; updateEDI sets it on inserted
                // lines for a header it has just saved.
                this.d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, item["ItemRateSheetKey"]);
                this.d.AddParameter("@ItemKey", SqlDbType.Int, item["ItemKey"]);
                // A blank Markup or UnitRate is sent as 0 rather than as a database null.
                this.d.AddParameterDec("@Markup", u.OverrideBlank(item["Markup"], (double)0));
                this.d.AddParameter("@UnitRate", SqlDbType.Money, u.OverrideBlank(item["UnitRate"], (double)0));

                this.d.ExecNonQuery("sptItemRateSheetDetailUpdate");

                long itemKey = this.d.ReturnValue;

                // When the procedure returns 0, the line's own ItemKey is returned and also
                // written to data.ItemKey.
                if (itemKey == 0)
                {
                    this.data["ItemKey"] = item["ItemKey"];

                    return Convert.ToInt64(item["ItemKey"]);
                }
            }
            catch (Exception ex)
            {
                this.appendError(ex.Message);
                // -1 signals that an exception happened while saving this line; the message has
                // already been added as an error.
                return -1;
            }


            // Returned when the procedure gives a non-zero value. The caller then gets 0 instead
            // of an item key.
            return 0;
        }

        public object exportItemRateSheet(ASObject request)
        {
            if (!this.initRequest(request))
                return this.response;

            if (!this.hasRight("dataexchange"))
                return this.setResponseAccessDenied();

            long itemRateSheetKey = u.OverrideBlank(this.parms["ItemRateSheetKey"], (long)0);

            this.d.RemoveParameters();
            // The key is bound as a parameter here and used by the filter appended to the
            // generated SQL below.
            d.AddParameter("@itemRateSheetKey", itemRateSheetKey.ToString());

            Import import = new Import();

            System.Text.StringBuilder sSQLRpt = new System.Text.StringBuilder();

            // The Import helper builds the base export query from the request. The appended clause
            // then limits the rows to a single rate sheet.
            string sql = import.generateExportSQL(request, ref sSQLRpt);
            sql += " AND ItemRateSheetKey = @itemRateSheetKey";

            dt = d.ExecuteDataTable(CommandType.Text, sql);

            // The result table is turned into CSV text and returned in data.fileData for the
            // client to save.
            string csv = import.generateExportCsv(dt, ref sSQLRpt);

            data.Add("fileData", csv);

            return this.setResponse();

        }

        public ASObject updateEDI(ASObject request)
        {
            if (!this.initRequest(request))
                return this.response;

            // The header is saved first so its key is known before any line is written.
            ASObject header = updateItemRateSheet(request);
            // The key is read from response.key, which updateItemRateSheet sets only when the
            // header save succeeded.
            object itemRateSheetKey = response["key"];
            ASObject lines = (ASObject)this.parms["lines"];
            // Only lines in insertedItems get the header key; updated lines are expected to
            // already carry their ItemRateSheetKey.
            foreach (ASObject line in (IEnumerable)lines["insertedItems"])
                line["ItemRateSheetKey"] = itemRateSheetKey;

            // The lines are saved through the same handler the client uses, with the request now
            // holding the updated inserted lines.
            updateItemRateSheetDetails(request);
            data.Add("itemRateSheetKey", itemRateSheetKey);

            return this.setResponse();
        }

        /// <summary>
        /// pull rate sheet for EDI by rate sheet name
        /// </summary>
        /// <param name="request">parms.rateSheetName</param>
        /// <returns>data.rateSheet = rate sheet information</returns>
        public object getRateSheetByName(ASObject request)
        {
            if (!this.initRequest(request))
                return this.response;

            this.d.RemoveParameters();
            d.AddParameter("@CompanyKey", this.companyKey);
            String rateSheetName = this.parms["rateSheetName"].ToString();
            // Names longer than 100 characters are cut to their first 100. A 120-character name is
            // looked up by its leading 100 characters, the same limit prepImport applies to
            // RateSheetName.
            if (rateSheetName.Length > 100)
            {
                rateSheetName = rateSheetName.Substring(0, 100);
            }
            d.AddParameter("@RateSheetName", u.OverrideBlank(rateSheetName, ""));
            DataTable dt = d.ExecuteDataTable("sptItemRateSheetGetByRateSheetName");

            if (dt.Rows.Count > 0)
            {
                // Only the first matching row is returned when several match the name.
                this.data.Add("rateSheet", u.getASObjectFromDataRow(dt.Rows[0]));
            }
            else
            {
                // When nothing matches, an empty object is returned so data.rateSheet is always
                // present.
                this.data.Add("rateSheet", new ASObject());
            }

            return this.setResponse();
        }
        
        /// <summary>
        /// prepare for import
        /// </summary>
        /// <param name="validation"></param>
        /// <returns></returns>
        public bool prepImport(ref Validation validation)
        {
            // Header rows check the header fields only; every other scope is treated as a line
            // row.
            if (validation.fieldScope == Validation.ValidationFieldScope.HeaderFieldsOnly)
            {
                validation.validLength("RateSheetName", 100);
                validation.validBoolean("Active");                
            } else
            {
                Functions f = new Functions();

                // The item value from the row is resolved through ValidItem for the company, and
                // the result is stored as the row's ItemKey entity key.
                validation.setEntityKey("ItemKey",
                    f.ValidItem(validation.companyKey, validation.getFieldValue("ItemKey"), ItemType.All)
                );

                validation.validNumber("Markup");
                validation.validNumber("UnitRate");                                             
            }
            // Returns true only when no row errors were recorded, including errors from earlier
            // checks on the same Validation.
            return !validation.rowErrorsExist;
        }

        public bool validateData(ref Validation validation)
        {
            // Runs with the same header and line split as prepImport, checking that the required
            // field of each scope is present.
            if (validation.fieldScope == Validation.ValidationFieldScope.HeaderFieldsOnly)
            {
                validation.required("RateSheetName");                   
            }
            else
            {
                validation.required("ItemKey");
            }

            return !validation.rowErrorsExist;
        }   

    }
}
