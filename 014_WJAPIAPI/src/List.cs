/*
 * Serves read-only list lookups for the API. A GET names a list type in the query string, and the
 * handler copies the query values into a request object. getListItems then passes those values as
 * parameters to the spApiGetLists stored procedure. The resulting table is converted and added to
 * the response data under the list type's name. POST, PUT and DELETE only record an error.
 */
using System;
using System.Data;

using com.TheSilentGroup.Fluorine;

using GALTEVIO.Framework;

namespace WJAPI.API
{
    public class List : APIBase
    {
        public List(string path)
        {
            this.path = path;
        }

        #region Event handlers
        /// <summary>
        /// Deletion is not supported: responseErrors builds the error with code -3 for the lists
        /// resource, and it is wrapped under an error key before being appended.
        /// </summary>
        public override void deleteHandler()
        {
            ASObject error = new ASObject();

            error.Add("error", responseErrors(Convert.ToInt32("-3"), "lists"));
            appendError(error);
        }

        /// <summary>
        /// Runs spApiGetLists with every filter bound as a parameter, reading the values from the
        /// request's parameters entry. CompanyKey comes from the instance field rather than from
        /// the request. Parameters left on the shared dbUtilObj by any earlier call are removed
        /// first so they do not leak into this query.
        /// </summary>
        private DataTable getListItems(ASObject request)
        {
            DataTable output;
            ASObject parameters = (ASObject)request["parameters"];

            dbUtilObj.RemoveParameters();
            dbUtilObj.AddParameter("@ListType", u.OverrideBlank(parameters["ListType"], ""));
            // AsOfDate is given 1970-01-01 as its second argument here, whereas getHandler passes
            // an empty string for it.
            dbUtilObj.AddParameter("@AsOfDate", u.OverrideBlank(parameters["AsOfDate"], "1970-01-01"));
            dbUtilObj.AddParameter("@ProjectNumber", u.OverrideBlank(parameters["ProjectNumber"], ""));
            dbUtilObj.AddParameter("@VendorID", u.OverrideBlank(parameters["VendorID"], ""));
            dbUtilObj.AddParameter("@InvoiceNumber", u.OverrideBlank(parameters["InvoiceNumber"], ""));
            dbUtilObj.AddParameter("@CompanyKey", companyKey);

            output = dbUtilObj.ExecuteDataTable("spApiGetLists");

            return output;
        }

        public override void getHandler()
        {
            RemoteObjectRequest roami = new RemoteObjectRequest(companyKey, userKey);
            ASObject parameters = new ASObject();
            string listType = u.OverrideBlank(request.QueryString["listType"]);
            string asOfDate = u.OverrideBlank(request.QueryString["asOfDate"], "");
            string projectNumber = u.OverrideBlank(request.QueryString["projectNumber"]);
            string vendorID = u.OverrideBlank(request.QueryString["vendorID"]);
            string invoiceNumber = u.OverrideBlank(request.QueryString["invoiceNumber"]);

            roami.clearParams();
            roami.addParam("ListType", listType);
            roami.addParam("AsOfDate", asOfDate);
            roami.addParam("ProjectNumber", projectNumber);
            roami.addParam("VendorID", vendorID);
            roami.addParam("InvoiceNumber", invoiceNumber);
            roami.addParam("CompanyKey", companyKey);

            try
            {
                // Checks the raw query value rather than listType, so only a missing listType
                // parameter takes the error branch. A type not named in the switch adds nothing to
                // the data and records no error.
                if (request.QueryString["listType"] != null)
                {
                    // A company key of zero or below is treated as absent.
                    if (companyKey > 0)
                    {
                        switch (listType)
                        {
                            case "projects":
                                data.Add("projects", getArrayListFromDataTable(getListItems(roami)));
                                break;
                            case "tasks":
                                data.Add("tasks", getArrayListFromDataTable(getListItems(roami)));
                                break;
                            case "clients":
                                data.Add("clients", getArrayListFromDataTable(getListItems(roami)));
                                break;
                            case "vendors":
                                data.Add("vendors", getArrayListFromDataTable(getListItems(roami)));
                                break;
                            case "vendorInvoices":
                                data.Add("vendorInvoices", getArrayListFromDataTable(getListItems(roami)));
                                break;
                            case "itemRateSheets":
                                data.Add("itemRateSheets", getArrayListFromDataTable(getListItems(roami)));
                                break;
                            case "items":
                                data.Add("items", getArrayListFromDataTable(getListItems(roami)));
                                break;
                            case "glAccounts":
                                data.Add("glAccounts", getArrayListFromDataTable(getListItems(roami)));
                                break;
                            case "salesTax":
                                data.Add("salesTax", getArrayListFromDataTable(getListItems(roami)));
                                break;
                        }
                    }
                    else
                    {
                        appendError("Company Key is required");
                    }
                }
                else
                {
                    appendError("List Type is required");
                }
            }
            catch (Exception exceptionCaught)
            {
                // Any exception from the query or the conversion is reported with its message and
                // code 500 instead of propagating.
                appendError("Unknown error: " + exceptionCaught.Message, "", Convert.ToInt64("500"));
            }
            finally
            {
            }
        }

        /// <summary>
        /// POST and PUT are rejected the same way as DELETE, with codes -2 and -1 respectively.
        /// </summary>
        public override void postHandler()
        {
            ASObject error = new ASObject();

            error.Add("error", responseErrors(Convert.ToInt32("-2"), "lists"));
            appendError(error);
        }

        public override void putHandler()
        {

            ASObject error = new ASObject();

            error.Add("error", responseErrors(Convert.ToInt32("-1"), "lists"));
            appendError(error);
        }
        #endregion
    }
}
