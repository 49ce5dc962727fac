/*
 * Exposes address records over the GET, POST, PUT and DELETE handlers of APIBase, using the
 * request, parms, data, errors, gridKey, companyKey and userKey state that the base class
 * supplies. GET decrypts an addressKey from the query string, loads that address through the CM
 * Address module and adds its rows to data. POST and PUT accept between 1 and 100 items in
 * parms["array"]. They map each item with addAddressFields and pass it to EDI.ProcessData,
 * recording a success or an error for each item. DELETE runs only when the AllowAPIDeletes app
 * setting is true.
 */
using System;
using System.Collections;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using MELVOTRO.Framework.CommonObjects;

namespace WJAPI.API
{
    public class Address : APIBase
    {

        // initial construct
        public Address(String path)
        {
            this.path = path;
        }

        override
        public void getHandler()
        {

            ASObject returnData = new ASObject();

            MELVOTRO.Modules.CM.Address addr = new MELVOTRO.Modules.CM.Address();

            // Stays 0 unless a non-blank addressKey arrives in the query string.
            long addressKey = 0;

            RemoteObjectRequest ro = new RemoteObjectRequest(companyKey, userKey);

            ASObject responseObj = new ASObject();

            try
            {
                // With no query keys or a blank addressKey, nothing is added to data or errors, so
                // the response carries neither a result nor an error.
                if (request.QueryString.HasKeys())
                {

                    if (u.OverrideBlank(request.QueryString["addressKey"]).Length > 0)
                    {
                        // The key arrives encrypted. A decrypted value that is not numeric makes
                        // Convert.ToInt64 throw, and the catch below reports that as a 500 error.
                        addressKey = Convert.ToInt64(Decrypt(request.QueryString["addressKey"]));

                        ro.clearParams();
                        ro.addParam("addressKey", addressKey);
                        returnData = (ASObject)addr.getAddress(ro);

                        // accessDenied is read from the module after getAddress returns. On
                        // denial, the loaded data is discarded and error -905 is reported instead.
                        if (addr.accessDenied)
                        {
                            returnData.Clear();
                            returnData.Add("error", responseErrors(-905, "billingGroup", StatusCodes.UNKNOWN));
                            appendError(returnData);
                        }
                        else
                        {
                            // The module's result nests a DataTable under data.address. Its rows
                            // are flattened into an ArrayList and placed in the shared data object
                            // under "address".
                            data.Add("address", getArrayListFromDataTable((DataTable)((ASObject)returnData["data"])["address"]));
                        }
                    }
                    
                }
            }
            catch (Exception ex)
            {
                // Any failure in the lookup, including a bad decrypt or cast, is reported as a
                // single error with status 500.
                appendError("Unknown error: " + ex.Message, "", 500);
            }
        }



        override
        public void postHandler()
        {

            EDI _edi = new EDI(EDI.ImportType.Address, companyKey, userKey);
            ASObject ai = new ASObject();
            ASObject returnData = new ASObject();
            ASObject responseObj;

            // The cast to dynamic resolves Length at runtime, so parms["array"] must be an array.
            // A batch of 101 items is rejected as a whole before any item is processed.
            if ((((dynamic)parms["array"]).Length > 100))
            {
                responseObj = new ASObject();
                responseObj.Clear();
                responseObj.Add("error", responseErrors(-900, "billingItems", StatusCodes.UNKNOWN));
                appendError(responseObj);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
                return;
            }

            // check if array # is 0 then fail
            if ((((dynamic)parms["array"]).Length == 0))
            {
                responseObj = new ASObject();
                responseObj.Clear();
                responseObj.Add("error", responseErrors(-901, "billingItems", StatusCodes.UNKNOWN));
                appendError(responseObj);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);
                return;
            }
            else
            {

                // loop through the passed items and add them one by one
                foreach (ASObject item in (IEnumerable)parms["array"])
                {

                    // Fresh objects are created for each item so that fields and results from the
                    // previous item do not carry over.
                    responseObj = new ASObject();
                    returnData = new ASObject();
                    ai = new ASObject();

                    addAddressFields(ai, item);
                    // POST passes false to ProcessData, while putHandler passes true. Otherwise
                    // the two handlers are the same.
                    returnData = _edi.ProcessData(ai, false);

                    // The key is added before the error check, so one response entry can hold both
                    // an addressKey and an error.
                    if (returnData.ContainsKey("AddressKey"))
                    {
                        responseObj.Add("addressKey", Encrypt(Convert.ToString(returnData["AddressKey"])));
                    }
                    
                    // are there errors?
                    if (returnData.ContainsKey("errors"))
                    {
                        // gridKey is a shared field that is not reset between items. A failing
                        // item without its own gridKey keeps the value set by an earlier item.
                        if (u.OverrideBlank(item["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(item["gridKey"]);
                        }
                        responseObj.Add("error", responseErrors(returnData, "address", StatusCodes.BAD_REQUEST));
                        appendError(responseObj);
                    }
                    else
                    {
                        // Echoes the submitted item, not the record that ProcessData stored.
                        responseObj.Add("data", item);
                        appendSuccess(responseObj);
                    }

                }

            }
        }

        override
        public void putHandler()
        {

            EDI _edi = new EDI(EDI.ImportType.Address, companyKey, userKey);
            ASObject ai = new ASObject();
            ASObject returnData = new ASObject();
            ASObject responseObj;

            // Applies the same 1–100 batch bounds and error codes as postHandler.
            if ((((dynamic)parms["array"]).Length > 100))
            {
                responseObj = new ASObject();
                responseObj.Clear();
                responseObj.Add("error", responseErrors(-900, "billingItems", StatusCodes.UNKNOWN));
                appendError(responseObj);
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
                return;
            }

            // check if array # is 0 then fail
            if ((((dynamic)parms["array"]).Length == 0))
            {
                responseObj = new ASObject();
                responseObj.Clear();
                responseObj.Add("error", responseErrors(-901, "billingItems", StatusCodes.UNKNOWN));
                appendError(responseObj);
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);
                return;
            }
            else
            {

                // loop through the passed items and update them one by one
                foreach (ASObject item in (IEnumerable)parms["array"])
                {

                    responseObj = new ASObject();
                    returnData = new ASObject();
                    ai = new ASObject();

                    addAddressFields(ai, item);

                    // Passing true here is the only difference from the POST path. Per-item
                    // results are collected in the same way.
                    returnData = _edi.ProcessData(ai, true);

                    if (returnData.ContainsKey("AddressKey"))
                    {
                        responseObj.Add("addressKey", Encrypt(Convert.ToString(returnData["AddressKey"])));
                    }

                    // are there errors?
                    if (returnData.ContainsKey("errors"))
                    {
                        if (u.OverrideBlank(item["gridKey"]).Length > 0)
                        {
                            gridKey = Convert.ToString(item["gridKey"]);
                        }
                        responseObj.Add("error", responseErrors(returnData, "address", StatusCodes.BAD_REQUEST));
                        appendError(responseObj);
                    }
                    else
                    {
                        responseObj.Add("data", item);
                        appendSuccess(responseObj);
                    }

                }

            }
        }

        /// <summary>
        /// Copies each request field from its camelCase key into the PascalCase key passed to EDI.
        /// The isImport flag is copied from the inherited state.
        /// </summary>
        private void addAddressFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "CompanyName", "companyName");
                        
            // A null or empty companyKey is written as an empty string directly, without calling
            // addField. Only a non-empty value goes through addField with the extra true argument.
            if (Convert.ToString(u.OverrideNull(((ASObject)src)["companyKey"], "")) == "")
            {
                dest["CompanyKey"] = string.Empty;
            }
            else
            {
                addField(dest, (ASObject)src, "CompanyKey", "companyKey", true);
            }
            
            addField(dest, (ASObject)src, "VendorID", "vendorID");
            addField(dest, (ASObject)src, "ClientID", "clientID");
            addField(dest, (ASObject)src, "Entity", "entity");
            // The destination key is written exactly as EnttityKey, so whatever reads it must use
            // that spelling.
            addField(dest, (ASObject)src, "EnttityKey", "entityKey", true);
            addField(dest, (ASObject)src, "AddressName", "addressName");
            addField(dest, (ASObject)src, "Address1", "address1");
            addField(dest, (ASObject)src, "Address2", "address2");
            addField(dest, (ASObject)src, "Address3", "address3");
            addField(dest, (ASObject)src, "City", "city");
            addField(dest, (ASObject)src, "State", "state");
            addField(dest, (ASObject)src, "PostalCode", "postalCode");
            addField(dest, (ASObject)src, "Country", "country");      
        }

        override
        public void deleteHandler()
        {
            // The setting is converted with false passed as the fallback, so deletes stay disabled
            // unless the setting converts to true.
            Boolean APIDeleteAllowed = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));

            if (!APIDeleteAllowed)
            {
                // When deletes are disabled, the handler responds as invalid and never touches the
                // module.
                responseInvalid();
                return;
            }


            MELVOTRO.Modules.CM.Address addr = new MELVOTRO.Modules.CM.Address();
            RemoteObjectRequest ro = new RemoteObjectRequest(companyKey, userKey);
            ASObject responseObj = new ASObject();

            try
            {
                if (request.QueryString.HasKeys())
                {
                    if (!(request.QueryString["addressKey"] == null))
                    {
                        if (request.QueryString["addressKey"].Length > 0)
                        {
                            ro.clearParams();
                            // Unlike GET, the decrypted key is passed as a string with no Int64
                            // conversion.
                            ro.addParam("addressKey", Decrypt(request.QueryString["addressKey"]));
                            addr.deleteData(ro);
                            // Success is reported whenever deleteData returns without throwing.
                            // Its outcome is not otherwise checked.
                            responseObj.Add("message", "Address Deleted.");
                            appendSuccess(responseObj);
                        }
                        else
                        {
                            // The same code -504 covers an empty key, a missing key and a query
                            // string with no keys at all.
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
            catch (Exception ex)
            {
                // Exceptions from decrypting or deleting become a single 500 error, and no success
                // entry is added.
                appendError("Unknown error: " + ex.Message, "", 500);
            }
        }
    }
}
