/*
 * Serves a REST-style titles endpoint on top of the APIBase request pipeline, turning HTTP verbs
 * into calls on the billing Title object and an EDI title importer. GET reads one title by
 * encrypted titleKey or lists every title of the company. DELETE removes one title when an app
 * setting allows it, and POST and PUT run the same batch import loop over parms["array"]. Incoming
 * titleKey values pass through Decrypt, and keys returned by the importer pass through Encrypt.
 * Results and errors are gathered through inherited members such as data, errors, appendSuccess
 * and appendError rather than returned.
 */
using System;
using System.Web;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Web.Security;
using System.Linq;
using GALTEVIO.Framework;
using MELVOTRO.Modules.Admin.Billing;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    public class Titles : APIBase
    {
        /// <summary>
        /// Stores the request path in the inherited path field, which getHandler splits on '/'.
        /// </summary>
        public Titles(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // Deletes are off unless AllowAPIDeletes converts to true; a missing or unparsable
            // setting falls back to false, so the request is answered as invalid and nothing else
            // runs.
            if (!Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false)))
            {
                responseInvalid();
                return;
            }

            Title title = new Title();
            RemoteObjectRequest rom = new RemoteObjectRequest(companyKey, userKey);
            ASObject result = new ASObject();

            try
            {
                // A missing or empty titleKey skips the delete and records error code -504 instead
                // of a success message.
                if (request.QueryString.HasKeys()
                    && request.QueryString["titleKey"] != null
                    && request.QueryString["titleKey"].Length > 0)
                {
                    // The deletion is sent as an update: a DataManager whose deletedItems holds
                    // one row carrying only the decrypted TitleKey is serialized into the "lines"
                    // parameter, and updateTitle applies it.
                    DataManager dm = new DataManager();
                    ArrayList lines = new ArrayList();
                    ASObject o = new ASObject();
                    o["TitleKey"] = Decrypt(request.QueryString["titleKey"]);
                    lines.Add(o);
                    dm.deletedItems = lines.ToArray();
                    rom.clearParams();
                    rom.addParam("lines", dm.toASObject());
                    title.updateTitle(rom);
                    result.Add("message", "Title Deleted.");
                    appendSuccess(result);
                }
                else
                    errors.Add("-504");
            }
            catch (Exception e)
            {
                // Any failure, such as a Decrypt or updateTitle exception, is reported as one
                // error entry carrying the exception message, and no success entry is appended.
                appendError("Unknown error: " + e.Message);
            }
            finally
            {
            }
        }
        public override void getHandler()
        {
            RemoteObjectRequest rom = new RemoteObjectRequest(companyKey, userKey);
            Array pathparms = u.OverrideBlank(path).Split('/');
            long titleKey = 0;
            Title title = new Title();
            DataTable queryResults = new DataTable();

            try
            {
                // Only a non-empty titleKey runs a lookup; without titleKey the full title list is
                // returned. An empty titleKey adds -504.
                if (request.QueryString.HasKeys() && request.QueryString["titleKey"] != null)
                {
                    if (request.QueryString["titleKey"] != null)
                    {
                        if (request.QueryString["titleKey"].Length > 0)
                        {
                            // Decrypt must yield a numeric string; otherwise Convert.ToInt64
                            // throws, the catch below reports it, and no title entry is added.
                            titleKey = Convert.ToInt64(Decrypt(request.QueryString["titleKey"]));

                            rom.clearParams();
                            rom.addParam("TitleKey", titleKey);
                            rom.addParam("CompanyKey", companyKey);
                            // A single-title lookup reads its rows from data.table, while the
                            // company-wide list below reads them from data.list.
                            ASObject res = title.getData(rom);
                            ASObject reslt = (ASObject)res["data"];
                            queryResults = (DataTable)reslt["table"];
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    // Without titleKey every title of the company is listed.
                    rom.clearParams();
                    rom.addParam("CompanyKey", companyKey);
                    ASObject res = title.loadTitles(rom);
                    ASObject reslt = (ASObject)res["data"];
                    queryResults = (DataTable)reslt["list"];
                }

                // isZap counts as 0 when absent or blank, and only the value 1 wraps the rows in
                // an extra list. For example, three rows give title = [[r1, r2, r3]] instead of
                // [r1, r2, r3]. After a -504 the table is still empty, so title is an empty list.
                if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
                {
                    ArrayList zapList = new ArrayList();
                    zapList.Add(getArrayListFromDataTable(queryResults));
                    data.Add("title", zapList);
                }
                else
                    data.Add("title", getArrayListFromDataTable(queryResults));
            }
            catch (Exception e)
            {
                appendError("Unknown error: " + e.Message);
            }
            finally
            {
            }
        }

        public override void postHandler()
        {
            MELVOTRO.Framework.CommonObjects.EDI edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.Titles, companyKey, userKey);
            ASObject appended = new ASObject();
            ASObject imported = new ASObject();
            ASObject package = new ASObject();

            // Batches are capped at 100 items. 101 or more items give error -500 with status 429,
            // and an empty array gives -501 with status 400; in both cases no item is imported.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                appended.Clear();
                appended.Add("error", responseErrors(Convert.ToInt32("-500"), "titles"));
                appendError(appended);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                appended.Clear();
                appended.Add("error", responseErrors(Convert.ToInt32("-501"), "titles"));
                appendError(appended);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
            }
            else
            {
                // Each item is imported on its own, so one batch can yield a mix of success and
                // error entries in input order.
                foreach (ASObject obj in (IEnumerable)parms["array"])
                {
                    // New objects for each item keep fields from the previous item out of this
                    // item's package and response.
                    appended = new ASObject();
                    imported = new ASObject();
                    package = new ASObject();

                    addTitleFields(package, obj);

                    // The importer's result signals the outcome through its keys: TitleKey when a
                    // title was stored, errors when the item failed.
                    imported = edi.ProcessData(package, false);

                    // If the same result also carries errors, only the error entry is appended,
                    // and the encrypted key placed in appended is not sent.
                    if (imported.ContainsKey("TitleKey"))
                        appended.Add("titleKey", Encrypt(Convert.ToString(imported["TitleKey"])));

                    if (imported.ContainsKey("errors"))
                    {
                        ASObject err = new ASObject();
                        // A non-blank gridKey on the item is copied into the inherited gridKey
                        // field before the error entry is built.
                        if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(obj["gridKey"]);
                        }
                        err.Add("error", responseErrors(imported, "titles", StatusCodes.BAD_REQUEST));
                        appendError(err);
                    }
                    else
                    {
                        // A success echoes the submitted item unchanged under data, next to the
                        // encrypted titleKey when one was returned.
                        appended.Add("data", obj);
                        appendSuccess(appended);
                    }
                }
            }
        }
        public override void putHandler()
        {
            // PUT runs the same limits, field mapping and EDI title import as POST; nothing in
            // this method tells a create from an update.
            MELVOTRO.Framework.CommonObjects.EDI edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.Titles, companyKey, userKey);
            ASObject appended = new ASObject();
            ASObject imported = new ASObject();
            ASObject package = new ASObject();

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                appended.Clear();
                appended.Add("error", responseErrors(Convert.ToInt32("-500"), "titles"));
                appendError(appended);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                appended.Clear();
                appended.Add("error", responseErrors(Convert.ToInt32("-501"), "titles"));
                appendError(appended);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
            }
            else
            {
                foreach (ASObject obj in (IEnumerable)parms["array"])
                {
                    appended = new ASObject();
                    imported = new ASObject();
                    package = new ASObject();

                    addTitleFields(package, obj);

                    imported = edi.ProcessData(package, false);

                    if (imported.ContainsKey("TitleKey"))
                        appended.Add("titleKey", Encrypt(Convert.ToString(imported["TitleKey"])));

                    if (imported.ContainsKey("errors"))
                    {
                        ASObject err = new ASObject();
                        if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(obj["gridKey"]);
                        }
                        err.Add("error", responseErrors(imported, "titles", StatusCodes.BAD_REQUEST));
                        appendError(err);
                    }
                    else
                    {
                        appended.Add("data", obj);
                        appendSuccess(appended);
                    }
                }
            }
        }

        /// <summary>
        /// Copies the request's camelCase fields into the PascalCase names the EDI import reads,
        /// and adds the inherited isImport flag; src must be an ASObject or the casts throw.
        /// </summary>
        private void addTitleFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "TitleID", "titleID");
            addField(dest, (ASObject)src, "TitleName", "titleName");
            addField(dest, (ASObject)src, "HourlyRate", "hourlyRate");
            addField(dest, (ASObject)src, "HourlyCost", "hourlyCost");
            // DepartmentKey is fed from both departmentName and departmentKey, and WorkTypeKey
            // from both workTypeID and workTypeKey. In each pair the key-named source is mapped
            // second and passes true to addField.
            addField(dest, (ASObject)src, "DepartmentKey", "departmentName");
            addField(dest, (ASObject)src, "DepartmentKey", "departmentKey", true);
            addField(dest, (ASObject)src, "Active", "active");
            addField(dest, (ASObject)src, "WorkTypeKey", "workTypeID");
            addField(dest, (ASObject)src, "WorkTypeKey", "workTypeKey", true);
            addField(dest, (ASObject)src, "Taxable", "taxable");
            addField(dest, (ASObject)src, "Taxable2", "taxable2");
        }
    }
}
