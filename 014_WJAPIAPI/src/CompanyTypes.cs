/*
 * Handles web requests for company type records, with one handler each for delete, get, post and
 * put. Each handler reads the query string or the parsed body and writes its output to inherited
 * collections and helpers such as errors, data, appendSuccess and appendError. Get returns either
 * one record by key or the full list. Delete removes one record, and only when the AllowAPIDeletes
 * app setting is true. Post and put send each item of a batch of 1 to 100 through the
 * company-types EDI import, with addCompanyTypeFields reshaping each item first, and report a
 * result for each item.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Web;
using com.TheSilentGroup.Fluorine;

namespace WJAPI.API
{
    /// <summary>
    /// Fields such as request, parms, errors, data, companyKey, userKey and isImport are not
    /// declared in this class, so they come from APIBase or a class above it.
    /// </summary>
    public class CompanyTypes : APIBase
    {

        /// <summary>
        /// Only the path is stored here; the handlers read their request state from inherited
        /// members.
        /// </summary>
        public CompanyTypes(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // Force system default for deletes
            bool allowDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            if (!allowDeletes)
            {
                responseInvalid();
                return;
            }

            MELVOTRO.Modules.Admin.CM.CompanyType m_companyType = new MELVOTRO.Modules.Admin.CM.CompanyType();
            // The request object carries the company and user keys, and its params are cleared
            // before use so that only the lines parameter reaches the module.
            GALTEVIO.Framework.RemoteObjectRequest objectrequest = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            ASObject o = new ASObject();
            try
            {
                // The three nested checks each add the same code -504 when the query string has no
                // keys, lacks companyTypeKey, or has it empty; no delete is attempted in any of
                // these cases.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["companyTypeKey"] != null)
                    {
                        if (request.QueryString["companyTypeKey"].Length > 0)
                        {
                            GALTEVIO.Framework.DataManager dm = new GALTEVIO.Framework.DataManager();
                            ArrayList dmItems = new ArrayList();

                            ASObject deleteParms = new ASObject();
                            // The key is taken from the query string through Decrypt and wrapped
                            // as the single entry of deletedItems, so the delete is made through
                            // updateCompanyTypes rather than a separate delete call.
                            deleteParms["CompanyTypeKey"] = Decrypt(request.QueryString["companyTypeKey"]);
                            dmItems.Add(deleteParms);
                            dm.deletedItems = dmItems.ToArray();

                            objectrequest.clearParams();
                            objectrequest.addParam("lines", dm.toASObject());
                            m_companyType.updateCompanyTypes((ASObject)objectrequest);

                            // The success message is built only after updateCompanyTypes returns
                            // without throwing.
                            o.Add("message", "Company Type Deleted.");

                            appendSuccess(o);
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                    else
                    {
                        errors.Add("-504");
                    }

                }
                else
                {
                    errors.Add("-504");
                }


            }
            catch (Exception e)
            {

                // Any exception from Decrypt or the update lands here, and because it is thrown
                // before appendSuccess, no success entry is added for that request.
                appendError("Unknown error: " + e.Message);
            }

        }

        public override void getHandler()
        {
            GALTEVIO.Framework.RemoteObjectRequest objectrequest = new GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey);
            // Stays 0 and is only used when a key is supplied.
            Int64 companyTypeKey = 0;
            MELVOTRO.Modules.Admin.CM.CompanyType m_companyType = new MELVOTRO.Modules.Admin.CM.CompanyType();
            DataTable dt = new DataTable();

            try
            {
                // Without a companyTypeKey, the full list is returned; with a companyTypeKey,
                // only that record is fetched.
                if (request.QueryString.HasKeys() && request.QueryString["companyTypeKey"] != null)
                {
                    if (request.QueryString["companyTypeKey"] != null)
                    {
                        // If companyTypeKey is present but empty, -504 is recorded and dt stays
                        // the new empty DataTable, so data still receives an empty companyType
                        // list.
                        if (request.QueryString["companyTypeKey"].Length > 0)
                        {
                            // Convert.ToInt64 throws on decrypted text that is not a whole number,
                            // and the catch below reports it.
                            companyTypeKey = Convert.ToInt64(Decrypt(request.QueryString["companyTypeKey"]));
                            objectrequest.clearParams();
                            objectrequest.addParam("companyTypeKey", companyTypeKey);

                            ASObject o = m_companyType.getData((ASObject)objectrequest);
                            dt = (DataTable)((ASObject)((ASObject)(o)["data"]))["table"];
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    objectrequest.clearParams();
                    ASObject tmpParms = m_companyType.loadCompanyTypes((ASObject)objectrequest);
                    dt = (DataTable)((ASObject)((ASObject)(tmpParms)["data"]))["list"];
                }

                // When the isZap value equals 1, the rows are wrapped in one more list, so three
                // rows give [[r1, r2, r3]] instead of [r1, r2, r3].
                if (u.OverrideBlank(request.QueryString["isZap"], 0L, "") == 1)
                {
                    ArrayList companyTypeData = new ArrayList();
                    companyTypeData.Add(getArrayListFromDataTable(dt));
                    data.Add("companyType", companyTypeData);

                }
                else
                {
                    data.Add("companyType", getArrayListFromDataTable(dt));
                }

            }
            catch (Exception e)
            {

                // Cast failures on the returned data shape also end up here, along with the
                // message text.
                appendError("Unknown error: " + e.Message);
            }
        }

        public override void postHandler()
        {
            MELVOTRO.Framework.CommonObjects.EDI edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.COMPANY_TYPES, companyKey, userKey);

            ASObject tmpHash = new ASObject();
            ASObject resultData = new ASObject();
            ASObject importData = new ASObject();

            // Batches of more than 100 items are rejected as a whole with -500 and a 400 status,
            // so 100 items are processed but 101 items process none.
            if (Convert.ToBoolean(((dynamic)((ASObject)parms)["array"]).Length > 100))
            {
                tmpHash.Clear();
                tmpHash.Add("error", responseErrors(Convert.ToInt32("-500"), "companytypes"));

                appendError(tmpHash);

                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;

            }

            // An empty array is rejected with -501 and a 400 status, so the accepted size is 1 to
            // 100.
            if (Convert.ToBoolean(((dynamic)((ASObject)parms)["array"]).Length == 0))
            {
                tmpHash.Clear();
                tmpHash.Add("error", responseErrors(Convert.ToInt32("-501"), "companytypes"));

                appendError(tmpHash);

                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            // Items are processed one by one, and a failed item does not stop the rest, so a
            // single response can hold both successes and errors.
            foreach (ASObject arrayObject in (IEnumerable)((ASObject)parms)["array"])
            {
                // Fresh objects are made for each item so that fields from the previous item
                // cannot carry over.
                tmpHash = new ASObject();
                resultData = new ASObject();
                importData = new ASObject();
                addCompanyTypeFields(importData, arrayObject);

                resultData = edi.ProcessData(importData);

                if (resultData.ContainsKey("errors"))
                {
                    ASObject appendToData = new ASObject();
                    // The inherited gridKey is replaced only when this item has a non-blank
                    // gridKey; otherwise it keeps the value it already had.
                    if (u.OverrideBlank(arrayObject["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(arrayObject["gridKey"]);
                    }

                    appendToData.Add("error", responseErrors(resultData, "companytypes", StatusCodes.BAD_REQUEST));

                    appendError(appendToData);
                }
                else
                {
                    if (resultData.ContainsKey("CompanyTypeKey"))
                    {
                        // The new or existing key is returned through Encrypt, while get and
                        // delete pass incoming keys through Decrypt.
                        tmpHash.Add("companyTypeKey", Encrypt(Convert.ToString(resultData["CompanyTypeKey"])));
                    }

                    // The client's own item is echoed back unchanged beside the key.
                    tmpHash.Add("data", arrayObject);
                    appendSuccess(tmpHash);
                }


            }


        }

        /// <summary>
        /// The body matches postHandler, and both send items to the same COMPANY_TYPES EDI import,
        /// so no choice between create and update is made in this class.
        /// </summary>
        public override void putHandler()
        {
            MELVOTRO.Framework.CommonObjects.EDI edi = new MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.COMPANY_TYPES, companyKey, userKey);

            ASObject tmpHash = new ASObject();
            ASObject resultData = new ASObject();
            ASObject importData = new ASObject();

            // The same limits as post apply: 1 to 100 items, otherwise -500 or -501 with a 400
            // status.
            if (Convert.ToBoolean(((dynamic)((ASObject)parms)["array"]).Length > 100))
            {
                tmpHash.Clear();
                tmpHash.Add("error", responseErrors(Convert.ToInt32("-500"), "companytypes"));

                appendError(tmpHash);

                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;

            }

            if (Convert.ToBoolean(((dynamic)((ASObject)parms)["array"]).Length == 0))
            {
                tmpHash.Clear();
                tmpHash.Add("error", responseErrors(Convert.ToInt32("-501"), "companytypes"));

                appendError(tmpHash);

                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }

            foreach (ASObject arrayObject in (IEnumerable)((ASObject)parms)["array"])
            {
                tmpHash = new ASObject();
                resultData = new ASObject();
                importData = new ASObject();
                addCompanyTypeFields(importData, arrayObject);

                resultData = edi.ProcessData(importData);

                // Any errors entry in the EDI result marks the item as failed and sends it to the
                // error list.
                if (resultData.ContainsKey("errors"))
                {
                    ASObject appendToData = new ASObject();
                    if (u.OverrideBlank(arrayObject["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(arrayObject["gridKey"]);
                    }

                    appendToData.Add("error", responseErrors(resultData, "companytypes", StatusCodes.BAD_REQUEST));

                    appendError(appendToData);
                }
                else
                {
                    if (resultData.ContainsKey("CompanyTypeKey"))
                    {
                        tmpHash.Add("companyTypeKey", Encrypt(Convert.ToString(resultData["CompanyTypeKey"])));
                    }

                    tmpHash.Add("data", arrayObject);
                    appendSuccess(tmpHash);
                }


            }

        }

        /// <summary>
        /// Builds the import record for one client item, with isImport taken from the inherited
        /// field.
        /// </summary>
        private void addCompanyTypeFields(ASObject dest, Object src)
        {
            dest["isImport"] = isImport;

            // The key and the company type name are mapped from the client's field names to the
            // import field names.
            addField(dest, (ASObject)src, "CompanyTypeKey", "companyTypeKey", true);
            // Only the key, the name and isImport go into the import record; any other fields on
            // the item are not passed on, though the whole item is echoed on success.
            addField(dest, (ASObject)src, "CompanyTypeName", "companyTypeName", false);
        }
    }
}
