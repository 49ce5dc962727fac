/*
 * Serves the media market API endpoint. Delete removes one market by an encrypted key taken from
 * the query string. Get returns that one market, or every market when no key is given. Post and
 * put take a batch of items from parms["array"], map each item's fields and pass it through the
 * market EDI import. Each item gets its own success or error entry. All handlers rely on request,
 * parms, errors, data, companyKey, userKey, gridKey and isImport, which are not declared in this
 * class and so come from APIBase.
 */
using System;
using System.Collections;
using System.Web;
using GALTEVIO.Framework;
using System.Data;
using APPCSCOM = MELVOTRO.Framework.CommonObjects;
using MELVOTRO;
using com.TheSilentGroup.Fluorine;
using MELVOTRO.Framework.CommonObjects;
using System.Collections.Generic;
using System.Linq;
using MELVOTRO.Modules.Admin.Media;

namespace WJAPI.API
{
    public class MediaMarkets : APIBase
    {
        /// <summary>
        /// Keeps the route path in the inherited path field.
        /// </summary>
        public MediaMarkets(string path)
        {
            this.path = path;
        }

        public override void deleteHandler()
        {
            // Deletes are refused unless the AllowAPIDeletes app setting is on; convertBoolean is
            // given false as its fallback.
            bool allowDeletes = Convert.ToBoolean(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), false));
            if (!allowDeletes)
            {
                responseInvalid();
                return;
            }

            MELVOTRO.Modules.Admin.Media.MediaMarket ctl = new MELVOTRO.Modules.Admin.Media.MediaMarket();
            RemoteObjectRequest roReq = new RemoteObjectRequest(companyKey, userKey);
            ASObject res = new ASObject();

            try
            {



                // There are three nested checks: the query string has keys, mediaMarketKey is
                // present, and it is not empty. If any check fails, -504 is added to errors and
                // nothing is deleted.
                if (request.QueryString.HasKeys())
                {
                    if (request.QueryString["mediaMarketKey"] != null)
                    {
                        if (request.QueryString["mediaMarketKey"].Length > 0)
                        {
                            DataManager lines = new DataManager();
                            ArrayList deletedItems = new ArrayList();
                            ASObject deletedItem = new ASObject();

                            // Clients only ever see encrypted keys, so the key is decrypted back
                            // to the stored value before it reaches the control.
                            deletedItem["MediaMarketKey"] = Decrypt(request.QueryString["mediaMarketKey"]);

                            deletedItems.Add(deletedItem);

                            // A delete is sent through updateMediaMarkets as a DataManager batch
                            // whose only content is a one-item deletedItems array.
                            lines.deletedItems = deletedItems.ToArray();

                            roReq.clearParams();
                            roReq.addParam("lines", lines.toASObject());

                            ctl.updateMediaMarkets(roReq);

                            res["message"] = "Media Market Deleted.";

                            appendSuccess(res);
                        }
                        else
                            errors.Add("-504");
                    }
                    else
                        errors.Add("-504");
                }
                else
                    errors.Add("-504");


            }
            catch (Exception e)
            {
                // Any exception, including one from Decrypt, becomes a single error entry carrying
                // the exception message.
                appendError("Unknown error: " + e.Message);
            }
            finally
            {
            }
        }

        public override void getHandler()
        {
            RemoteObjectRequest roReq = new RemoteObjectRequest(companyKey, userKey); ;
            long mediaMarketKey = 0;
            MELVOTRO.Modules.Admin.Media.MediaMarket ctl = new MELVOTRO.Modules.Admin.Media.MediaMarket();
            DataTable dt = new DataTable();

            try
            {
                // If a key is present, one market is loaded; otherwise the whole list is loaded.
                // For a request with an empty key, such as ?mediaMarketKey=, the code adds -504,
                // leaves dt as the empty table and still returns an empty mediaMarket list.
                if (request.QueryString.HasKeys() && request.QueryString["mediaMarketKey"] != null)
                {
                    if (request.QueryString["mediaMarketKey"] != null)
                    {
                        if (request.QueryString["mediaMarketKey"].Length > 0)
                        {
                            // Convert.ToInt64 throws if the decrypted text is not numeric, and the
                            // catch below reports that as an unknown error.
                            mediaMarketKey = Convert.ToInt64(Decrypt(request.QueryString["mediaMarketKey"]));

                            roReq.clearParams();
                            roReq.addParam("mediaMarketKey", mediaMarketKey);

                            ASObject obj = ctl.getData(roReq);

                            // A single record comes back under data.table, while the full list
                            // comes back under data.list.
                            dt = (DataTable)((ASObject)obj["data"])["table"];
                        }
                        else
                        {
                            errors.Add("-504");
                        }
                    }
                }
                else
                {
                    roReq.clearParams();

                    ASObject obj = ctl.loadMediaMarkets(roReq);

                    dt = (DataTable)((ASObject)obj["data"])["list"];
                }

                // When isZap is 1, the row list is wrapped in one extra outer array. A missing,
                // blank or other value gives the flat list.
                if (u.OverrideBlank(request.QueryString["isZap"], 0, "") == 1)
                {
                    ArrayList a = new ArrayList();
                    a.Add(getArrayListFromDataTable(dt));
                    data.Add("mediaMarket", a);
                }
                else
                    data.Add("mediaMarket", getArrayListFromDataTable(dt));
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
            // The EDI importer in MarketEDI mode does the per-item validation and saving.
            var ctl = new EDI(EDI.ImportType.MarketEDI, companyKey, userKey);

            var res = new ASObject();
            var ret = new ASObject();
            var dest = new ASObject();

            // Batch limits are checked before any item is processed. For example, 101 items are
            // rejected with -500 and status 429, 100 items go ahead, and 0 items are rejected with
            // -501 and status 400.
            if ((Convert.ToInt32(((dynamic)parms["array"]).Length) > 100))
            {
                res.Clear();
                res.Add("error", responseErrors(Convert.ToInt32("-500"), "mediaMarkets"));
                appendError(res);

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }

            if ((Convert.ToInt32(((dynamic)parms["array"]).Length) == 0))
            {
                res.Clear();
                res.Add("error", responseErrors(Convert.ToInt32("-501"), "mediaMarkets"));
                appendError(res);

                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }


            // Items are handled one at a time, so a failing item does not stop later ones. Results
            // are appended in input order.
            foreach (ASObject s in (IEnumerable)parms["array"])
            {
                // New objects are created on each pass so that no field from the previous item
                // carries over into the next.
                res = new ASObject();
                ret = new ASObject();
                dest = new ASObject();

                addMediaMarketsFields(dest, s);
                ret = ctl.ProcessData(dest, false);

                if (ret.ContainsKey("errors"))
                {
                    ASObject error = new ASObject();

                    // A non-blank gridKey on the item is copied into the inherited gridKey field
                    // before the error is built. When it is blank, that field keeps whatever value
                    // it held before.
                    if (u.OverrideBlank(s["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(s["gridKey"]);
                    }

                    error.Add("error", responseErrors(ret, "mediaMarkets", StatusCodes.BAD_REQUEST));
                    appendError(error);
                }
                else
                {
                    if (ret.ContainsKey("MediaMarketKey"))
                    {
                        // The new key is returned encrypted, which is the same form that get and
                        // delete accept.
                        res.Add("mediaMarketKey", Encrypt(Convert.ToString(ret["MediaMarketKey"])));
                    }

                    // A successful item echoes the submitted item back as data.
                    res.Add("data", s);
                    appendSuccess(res);
                }

            }
        }

        /// <summary>
        /// Put runs exactly the same steps as post, including the same ProcessData(dest, false)
        /// call, so nothing in this class treats create and update requests differently.
        /// </summary>
        public override void putHandler()
        {
            var ctl = new EDI(EDI.ImportType.MarketEDI, companyKey, userKey);

            var res = new ASObject();
            var ret = new ASObject();
            var dest = new ASObject();

            if ((Convert.ToInt32(((dynamic)parms["array"]).Length) > 100))
            {
                res.Clear();
                res.Add("error", responseErrors(Convert.ToInt32("-500"), "mediaMarkets"));
                appendError(res);

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }

            if ((Convert.ToInt32(((dynamic)parms["array"]).Length) == 0))
            {
                res.Clear();
                res.Add("error", responseErrors(Convert.ToInt32("-501"), "mediaMarkets"));
                appendError(res);

                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }


            foreach (ASObject s in (IEnumerable)parms["array"])
            {
                res = new ASObject();
                ret = new ASObject();
                dest = new ASObject();

                addMediaMarketsFields(dest, s);
                ret = ctl.ProcessData(dest, false);

                if (ret.ContainsKey("errors"))
                {
                    ASObject error = new ASObject();

                    if (u.OverrideBlank(s["gridKey"]).Length > 0)
                    {
                        gridKey = Convert.ToString(s["gridKey"]);
                    }

                    error.Add("error", responseErrors(ret, "mediaMarkets", StatusCodes.BAD_REQUEST));
                    appendError(error);
                }
                else
                {
                    if (ret.ContainsKey("MediaMarketKey"))
                    {
                        res.Add("mediaMarketKey", Encrypt(Convert.ToString(ret["MediaMarketKey"])));
                    }

                    res.Add("data", s);
                    appendSuccess(res);
                }

            }

        }

        /// <summary>
        /// Builds the import record: it copies the isImport flag and pairs three import field names
        /// with their lower-camel request names. Any other request fields are not passed on.
        /// </summary>
        private void addMediaMarketsFields(ASObject dest, ASObject src)
        {
            dest["isImport"] = isImport;
            //Media Market Fields
            addField(dest, src, "MarketID", "marketID");
            addField(dest, src, "MarketName", "marketName");
            addField(dest, src, "Active", "active");

        }
    }
}
