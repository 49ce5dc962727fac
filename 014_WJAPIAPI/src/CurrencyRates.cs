/*
 * Serves currency rate records over the API by overriding the base class's HTTP verb handlers. A
 * GET query reads rates through CurrencyRate, either filtered or in full, and turns the returned
 * DataTable into the response's currencyRate list. POST and PUT take a batch under the "array"
 * parameter and map each item to EDI import fields with addCurrencyRatesFields. They then run each
 * item through one EDI processor made for currency rates, recording a success or an error per
 * item. The handlers use companyKey, userKey, parms, data and the response helpers held by the
 * base class.
 */
using System;
using System.Collections;
using System.Data;
using System.Web;
using System.Collections.Generic;
using MELVOTRO.Modules.Admin.GL;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

using MELVOTRO.Framework.CommonObjects;
using MELVOTRO.Modules.Admin;

namespace WJAPI.API
{
    public class CurrencyRates : APIBase
    {
        /// <summary>
        /// Keeps the request path on the instance so getHandler can read it back.
        /// </summary>
        public CurrencyRates(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
        }

        public override void getHandler()
        {
            RemoteObjectRequest request = new RemoteObjectRequest(companyKey, userKey);
            String[] p = u.OverrideBlank(path).Split('/');

            CurrencyRate rt = new CurrencyRate();
            DataTable dt = new DataTable();

            // Each filter defaults to an empty string when missing, so the length checks below
            // treat absent and empty values alike.
            String currencyID = u.OverrideNull(this.request.QueryString["currencyID"], "");
            String startDate = u.OverrideNull(this.request.QueryString["startDate".ToLower()], "");
            String endDate = u.OverrideNull(this.request.QueryString["endDate".ToLower()], "");

            try
            {
                ASObject response;
                // Any filter routes here and calls getRates; without one, getAllRates is called.
                if (currencyID.Length > 0 || startDate.Length > 0 || endDate.Length > 0)
                {
                    // The parameters are cleared first so only the three filter values are sent,
                    // and empty ones still go out as empty strings; with only currencyID set,
                    // StartDate and EndDate are sent as "".
                    request.clearParams();
                    request.addParam("CurrencyID", currencyID);
                    request.addParam("StartDate", startDate);
                    request.addParam("EndDate", endDate);
                    ASObject r = rt.getRates(request);
                    // The filtered call returns its table under "rates", while getAllRates returns
                    // it under "list"; both sit inside the result's "data" object.
                    response = (ASObject)r["data"];
                    dt = (DataTable)response["rates"];
                }
                else
                {
                    request.clearParams();
                    ASObject r = rt.getAllRates(request);
                    response = (ASObject)r["data"];
                    dt = (DataTable)response["list"];

                }

                // isZap defaults to 0 when it is absent or blank, and only the value 1 changes the
                // shape of the output.
                Int64 z = u.OverrideBlank(this.request.QueryString["isZap"], 0, "");

                if (z == 1)
                {
                    // With isZap=1 the row list is wrapped in a one-element outer list, so a table
                    // of three rows yields [[r1, r2, r3]] instead of [r1, r2, r3].
                    System.Collections.ArrayList arrList = new System.Collections.ArrayList();
                    arrList.Add(getArrayListFromDataTable(dt, null, null));

                    data.Add("currencyRate", arrList);
                }
                else
                {

                    data.Add("currencyRate", getArrayListFromDataTable(dt, null, null));
                }

            }
            catch (System.Exception x)
            {
                // Any failure in the fetch or the conversion, such as a missing key or a failed
                // cast, becomes one 500 error carrying the exception message, and currencyRate is
                // not added to data.
                this.appendError("Unknown error: " + x.Message, "", 500);
            }
            finally
            {

            }

        }

        public override void postHandler()
        {

            // One EDI processor, created for the currency-rate import type under the caller's
            // company and user, handles every item in the batch.
            EDI edi = new EDI(EDI.ImportType.CURRENCY_RATE, companyKey, userKey);
            ASObject newData = new ASObject();
            ASObject ret = new ASObject();
            ASObject o = new ASObject();

            // The batch is capped at 100 items. With 101 items the handler returns error code -500
            // with a too-many-requests status and processes none of them. An empty array gets -501
            // with a bad-request status.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                newData.Clear();
                newData.Add("error", responseErrors(Convert.ToInt32("-500"), "currencyRates"));
                this.appendError(newData);
                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS);
            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                newData.Clear();
                newData.Add("error", responseErrors(Convert.ToInt32("-501"), "currencyRates"));
                this.appendError(newData);
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);
            }
            else
            {
                // Items are processed one at a time and independently, so a failing item adds an
                // error and the loop moves on; one batch can end with both successes and errors.
                foreach (ASObject o1 in ((System.Collections.IEnumerable)parms["array"]))
                {
                    newData = new ASObject();
                    ret = new ASObject();
                    o = new ASObject();

                    // Each item gets a fresh destination object, so no field from an earlier item
                    // carries over.
                    this.addCurrencyRatesFields(o, o1);

                    ret = edi.ProcessData(o, false);

                    if (ret.ContainsKey("errors"))
                    {
                        ASObject error = new ASObject();

                        // The item's gridKey is stored on the instance before the error is built.
                        // It is never cleared, so a later failing item without its own gridKey
                        // keeps the earlier value.
                        if (u.OverrideBlank(((ASObject)o1)["gridKey"]).Length > 0)
                        {
                            this.gridKey = Convert.ToString(((ASObject)o1)["gridKey"]);
                        }

                        error.Add("error", responseErrors(ret, "currencyRates", APIBase.StatusCodes.BAD_REQUEST));
                        this.appendError(error);
                    }
                    else
                    {
                        // The new record key is encrypted before it is returned, and the input
                        // item is echoed back with it.
                        if (ret.ContainsKey("CurrencyRateKey"))
                            newData.Add("currencyRateKey", APIBase.Encrypt(Convert.ToString(ret["CurrencyRateKey"])));

                        newData.Add("data", o1);
                        this.appendSuccess(newData);
                    }


                }
            }
        }

        /// <summary>
        /// Runs the same steps as postHandler, with the same 100-item limit, empty check, field
        /// mapping and EDI call passing false.
        /// </summary>
        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.CURRENCY_RATE, companyKey, userKey);
            ASObject newData = new ASObject();
            ASObject ret = new ASObject();
            ASObject o = new ASObject();

            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                newData.Clear();
                newData.Add("error", responseErrors(Convert.ToInt32("-500"), "currencyRates"));
                this.appendError(newData);
                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS);

            }
            else if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                newData.Clear();
                newData.Add("error", responseErrors(Convert.ToInt32("-501"), "currencyRates"));
                this.appendError(newData);
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST);

            }
            else
            {

                foreach (ASObject o1 in ((System.Collections.IEnumerable)parms["array"]))
                {
                    newData = new ASObject();
                    ret = new ASObject();
                    o = new ASObject();

                    this.addCurrencyRatesFields(o, o1);

                    ret = edi.ProcessData(o, false);

                    if (ret.ContainsKey("errors"))
                    {
                        ASObject error = new ASObject();

                        if (u.OverrideBlank(((ASObject)o1)["gridKey"]).Length > 0)
                        {
                            this.gridKey = Convert.ToString(((ASObject)o1)["gridKey"]);
                        }

                        error.Add("error", responseErrors(ret, "currencyRates", APIBase.StatusCodes.BAD_REQUEST));
                        this.appendError(error);
                    }
                    else
                    {
                        if (ret.ContainsKey("CurrencyRateKey"))
                            newData.Add("currencyRateKey", APIBase.Encrypt(Convert.ToString(ret["CurrencyRateKey"])));

                        newData.Add("data", o1);
                        this.appendSuccess(newData);
                    }


                }
            }

        }

        /// <summary>
        /// Copies an item's fields into the EDI import keys and adds the instance's isImport flag.
        /// Both glCompanyName and glCompanyKey feed GLCompanyKey; the glCompanyKey call runs second
        /// and passes true. The other fields map one to one.
        /// </summary>
        private void addCurrencyRatesFields(ASObject dest, object src)
        {
            dest["isImport"] = this.isImport;
            addField(dest, (ASObject)src, "GLCompanyKey", "glCompanyName", false);
            addField(dest, (ASObject)src, "GLCompanyKey", "glCompanyKey", true);
            addField(dest, (ASObject)src, "EffectiveDate", "effectiveDate", false);
            addField(dest, (ASObject)src, "ExchangeRate", "exchangeRate", false);
            addField(dest, (ASObject)src, "CurrencyID", "currencyID", false);
            addField(dest, (ASObject)src, "ToCurrencyID", "toCurrencyID", false);
        }
    }
}
