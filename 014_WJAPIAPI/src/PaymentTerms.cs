/*
 * Exposes payment terms as an API resource by mapping the DELETE, GET, POST and PUT handlers onto
 * the billing payment-terms object and an EDI import pipeline. GET returns either one term, looked
 * up by an encrypted key from the query string, or the company's whole list. DELETE only runs when
 * an app setting allows it; it sends the decrypted key as a deleted item through updateData. POST
 * and PUT take between 1 and 100 items from parms["array"], copy two fields from each into an
 * import object, and run each one through EDI.ProcessData. Per-item outcomes build up through
 * appendSuccess and appendError, so a failing item doesn't stop the ones after it.
 */
using System;
using System.Collections;
using System.Data;

using com.TheSilentGroup.Fluorine;
using MELVOTRO.Modules.Admin.Billing;
using MELVOTRO.Framework.CommonObjects;
using GALTEVIO.Framework;
using PaymentTermsCO = MELVOTRO.Modules.Admin.Billing.PaymentTerms;

namespace WJAPI.API
{
    /// <summary>
    /// The handlers depend on state inherited from APIBase: request, parms, data, errors,
    /// companyKey, userKey, context, gridKey, isImport and the u helper.
    /// </summary>
    public class PaymentTerms : APIBase
    {

        public PaymentTerms(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // A missing or blank setting falls back to false, so deletes are refused unless the
            // setting is turned on.
            bool APIDeletesAllowed = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!APIDeletesAllowed) {
                responseInvalid();
            } else {
                PaymentTermsCO dataObj = new PaymentTermsCO();
                RemoteObjectRequest roReq = new RemoteObjectRequest(this.companyKey, this.userKey);

                ASObject resultItem = new ASObject();
                try {
                    // Three nested checks all produce "-504": a query string with no keys, no
                    // paymentTermsKey, or an empty paymentTermsKey.
                    if (request.QueryString.HasKeys()) {
                        if (request.QueryString["paymentTermsKey"] != null) {
                            if (request.QueryString["paymentTermsKey"].Length > 0) {
                                DataManager dsMgr = new DataManager();
                                ArrayList dmoList = new ArrayList();
                                ASObject dmoObj = new ASObject();
                                // The key arrives encrypted, the same form that POST and PUT
                                // return, and is decrypted before it goes into the row.
                                dmoObj["PaymentTermsKey"] = Decrypt(request.QueryString["paymentTermsKey"]);
                                dmoList.Add(dmoObj);
                                // Only deletedItems is filled in, so the DataManager payload
                                // passed under "lines" describes a pure delete and no inserts or
                                // updates.
                                dsMgr.deletedItems = dmoList.ToArray();
                                roReq.clearParams();
                                roReq.addParam("lines", dsMgr.toASObject());
                                dataObj.updateData(roReq);
                                // The success message is added only after updateData returns. If
                                // it throws, control jumps to the catch below and no success entry
                                // is appended.
                                resultItem.Add("message", "Payment Term Deleted.");
                                appendSuccess(resultItem);
                            } else {
                                errors.Add("-504");
                            }
                        } else {
                            errors.Add("-504");
                        }
                    } else {
                        errors.Add("-504");
                    }
                } catch (Exception ex) {
                    // This also catches failures from Decrypt, for example when the key was
                    // tampered with.
                    appendError("Unknown error: " + ex.Message);
                }
            }
        }

        public override void getHandler()
        {
            RemoteObjectRequest roReq = new RemoteObjectRequest(this.companyKey, this.userKey);
            // The key stays 0 unless a non-empty key is supplied. A decrypted value that isn't
            // numeric makes Convert.ToInt64 throw, and the catch at the end reports it.
            long paymentTermsKey = 0;
            PaymentTermsCO dataObj = new PaymentTermsCO();
            DataTable dt = new DataTable();
            try {
                //get specific payment terms
                if (request.QueryString.HasKeys() && request.QueryString["paymentTermsKey"] != null) {
                    if (request.QueryString["paymentTermsKey"] != null) {
                        // With an empty key, "-504" is recorded and dt stays the empty table
                        // created above, which is still converted and added to data.
                        if (request.QueryString["paymentTermsKey"].Length > 0) {
                            paymentTermsKey = Convert.ToInt64(Decrypt(request.QueryString["paymentTermsKey"]));
                            roReq.clearParams();
                            roReq.addParam("PaymentTermsKey", paymentTermsKey);
                            roReq.addParam("CompanyKey", companyKey);
                            ASObject roRes = dataObj.getData(roReq);
                            // A single lookup reads data["table"] from the result, while the full
                            // list further down reads data["list"]. The casts throw if the result
                            // has another shape.
                            dt = (DataTable)((ASObject)((ASObject)roRes)["data"])["table"];
                        } else {
                            errors.Add("-504");
                        }
                    }
                //get all payment terms
                } else {
                    //create the query and get the payment terms
                    roReq.clearParams();
                    roReq.addParam("CompanyKey", companyKey);
                    roReq.addParam("UserKey", userKey);
                    // Listing passes CompanyKey and UserKey, while the single lookup passes
                    // PaymentTermsKey and CompanyKey.
                    ASObject roRes = dataObj.loadPaymentTerms(roReq);
                    dt = (DataTable)((ASObject)((ASObject)roRes)["data"])["list"];
                }
                // A blank or missing isZap becomes 0. When it is 1, the rows are wrapped in a
                // one-element outer list, so two rows go out as [[row1,row2]] instead of
                // [row1,row2].
                if (u.OverrideBlank(request.QueryString["isZap"], 0L, "") == 1) {
                    //send it back
                    ArrayList returnList = new ArrayList();
                    returnList.Add(getArrayListFromDataTable(dt));
                    data.Add("paymentTerms", returnList);
                } else {
                    //send it back
                    data.Add("paymentTerms", getArrayListFromDataTable(dt));
                }
            } catch (Exception ex) {
                appendError("Unknown error: " + ex.Message);
            }
        }

        public override void postHandler()
        {
            // One EDI importer of type SERIES serves every item in the batch.
            EDI edi = new EDI(EDI.ImportType.SERIES, this.companyKey, this.userKey);
            ASObject resultItem = new ASObject();
            ASObject procResult = new ASObject();
            ASObject importObj = new ASObject();
            string resource = "paymentTerms";
            string idKey = "PaymentTermsKey";
            string resultKey = "paymentTermsKey";

            // The size limits are checked before any item is processed. A batch of 101 items is
            // rejected outright with "-500" and 429, and none of it is imported.
            if (Convert.ToInt32(((object[])parms["array"]).Length) > 100) {
                resultItem.Clear();
                resultItem.Add("error", responseErrors(Convert.ToInt32("-500"), (string)resource));
                appendError(resultItem);
                APIBase.setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }

            // An empty array gets "-501" with status 400.
            if (Convert.ToInt32(((object[])parms["array"]).Length) == 0) {
                resultItem.Clear();
                resultItem.Add("error", responseErrors(Convert.ToInt32("-501"), (string)resource));
                appendError(resultItem);
                APIBase.setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            //process each item in the array
            foreach (ASObject obj in (object[])parms["array"])
            {
                // New objects are created for each item so that keys or errors from one item don't
                // carry over into the next.
                resultItem = new ASObject();
                procResult = new ASObject();
                importObj = new ASObject();
                addPaymentTermFields(importObj, obj);
                // The only difference from putHandler is the false passed here, where PUT passes
                // true.
                procResult = edi.ProcessData(importObj, false);

                //add success
                if (procResult.ContainsKey(idKey))
                {
                    // The new or matched key is encrypted before it is returned, so callers get
                    // the same form that GET and DELETE accept.
                    resultItem.Add(resultKey, Encrypt(Convert.ToString((object)procResult[idKey])));
                }

                //check for result errors
                if (procResult.ContainsKey("errors"))
                {
                    ASObject mObj = new ASObject();

                    //check for gridkey -- return it if sent in
                    if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                    {
                        // gridKey is an inherited field and is only assigned here. An erroring
                        // item without a gridKey keeps whatever value an earlier item left in it.
                        gridKey = Convert.ToString((object)obj["gridKey"]);
                    }

                    // On error, resultItem is dropped, including any key added above, and only the
                    // error built from procResult is appended.
                    mObj.Add("error", responseErrors(procResult, resource, StatusCodes.BAD_REQUEST));
                    appendError(mObj);
                }
                else
                {
                    // A successful item echoes the caller's input under "data", next to the
                    // encrypted key.
                    resultItem.Add("data", obj);
                    appendSuccess(resultItem);
                }
            }
        }

        public override void putHandler()
        {
            EDI edi = new EDI(EDI.ImportType.SERIES, this.companyKey, this.userKey);
            ASObject resultItem = new ASObject();
            ASObject procResult = new ASObject();
            ASObject importObj = new ASObject();
            string resource = "paymentTerms";
            string idKey = "PaymentTermsKey";
            string resultKey = "paymentTermsKey";

            if (Convert.ToInt32(((object[])parms["array"]).Length) > 100) {
                resultItem.Clear();
                resultItem.Add("error", responseErrors(Convert.ToInt32("-500"), (string)resource));
                appendError(resultItem);
                APIBase.setupResponse(context, StatusCodes.TOO_MANY_REQUESTS);
                return;
            }

            if (Convert.ToInt32(((object[])parms["array"]).Length) == 0) {
                resultItem.Clear();
                resultItem.Add("error", responseErrors(Convert.ToInt32("-501"), (string)resource));
                appendError(resultItem);
                APIBase.setupResponse(context, StatusCodes.BAD_REQUEST);
                return;
            }

            //process each item in the array
            foreach (ASObject obj in (object[])parms["array"])
            {
                resultItem = new ASObject();
                procResult = new ASObject();
                importObj = new ASObject();
                addPaymentTermFields(importObj, obj);
                // Same per-item flow as postHandler, but ProcessData is called with true.
                procResult = edi.ProcessData(importObj, true);

                //add success
                if (procResult.ContainsKey(idKey))
                {
                    // Encrypted for the same reason as in postHandler, so a returned key can be
                    // passed straight back to GET or DELETE.
                    resultItem.Add(resultKey, Encrypt(Convert.ToString((object)procResult[idKey])));
                }

                //check for result errors
                if (procResult.ContainsKey("errors"))
                {
                    ASObject mObj = new ASObject();

                    //check for gridkey -- return it if sent in
                    if (u.OverrideBlank(obj["gridKey"]).Length > 0)
                    {
                        // Same shared gridKey field as in postHandler, with the same carry-over
                        // between items.
                        gridKey = Convert.ToString((object)obj["gridKey"]);
                    }

                    mObj.Add("error", responseErrors(procResult, resource, StatusCodes.BAD_REQUEST));
                    appendError(mObj);
                }
                else
                {
                    resultItem.Add("data", obj);
                    appendSuccess(resultItem);
                }
            }
        }

        /// <summary>
        /// Each item must be an ASObject, or the cast throws. Only termsDescription and dueDays are
        /// copied, renamed to the column names TermsDescription and DueDays, plus the inherited
        /// isImport flag.
        /// </summary>
        private void addPaymentTermFields(ASObject dest, object src)
        {
            dest["isImport"] = isImport;
            addField(dest, (ASObject)src, "TermsDescription", "termsDescription");
            addField(dest, (ASObject)src, "DueDays", "dueDays");

        }
    }
}
