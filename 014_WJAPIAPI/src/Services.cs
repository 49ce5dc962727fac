/*
 * Lists, creates and updates services for the current company through request handlers. A GET
 * first checks whether the user holds the "timeallservices" right and picks the stored procedure
 * from that result. It then returns the rows with ServiceKey and DepartmentKey encrypted. POST and
 * PUT take a batch of up to 100 items in parms["array"] and map each item's request fields onto
 * column names with addFields. Each item goes to one EDI importer built for the service import
 * type, and a success or an error is appended per item.
 */
using com.TheSilentGroup.Fluorine;
using System;
using System.Collections;
using System.Data;
using MELVOTRO.Framework.CommonObjects;

namespace WJAPI.API
{
    /// <summary>
    /// Request handler for services; it relies on state from APIBase such as companyKey, userKey,
    /// parms and the shared data and error collections.
    /// </summary>
    public class Services : APIBase
    {
        /// <summary>
        /// Only records the path; every other value the handlers use comes from the base class.
        /// </summary>
        public Services(string path)
        {
            this.path = path;
        }

        public override void getHandler()
        {
            d.RemoveParameters(false);
            d.AddParameter("@UserKey", userKey, 0, 0);
            d.AddParameter("@RightID", "timeallservices", 0, 0);
            d.ExecNonQuery("sptUserGetRight");
            DataTable dataTable;
            // A return value of exactly 1 from the right check selects the company-wide list; any
            // other value falls back to the list filtered by the user as well.
            if (d.ReturnValue == 1L)
            {
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                dataTable = d.ExecuteDataTable("spGetServiceForCompany");
            }
            else
            {
                d.RemoveParameters(false);
                d.AddParameter("@CompanyKey", companyKey, 0, 0);
                d.AddParameter("@UserKey", userKey, 0, 0);
                dataTable = d.ExecuteDataTable("spGetServiceForUserTime");
            }
            if (dataTable.Rows.Count > 0)
            {
                // Clone copies the schema without rows, so the two key columns can be switched to
                // string before Load fills them. The encrypted text could not be stored in the
                // original key columns.
                DataTable dataTable2 = dataTable.Clone();
                dataTable2.Columns["ServiceKey"].DataType = Type.GetType("System.String");
                dataTable2.Columns["DepartmentKey"].DataType = Type.GetType("System.String");
                dataTable2.Load(dataTable.CreateDataReader());
                for (int i = 0; i < dataTable2.Rows.Count; i++)
                {
                    dataTable2.Rows[i]["ServiceKey"] = Encrypt(Convert.ToString(dataTable2.Rows[i]["ServiceKey"]));
                    // An empty department, including a DBNull that converts to "", stays blank
                    // instead of being encrypted.
                    if (Convert.ToString(dataTable2.Rows[i]["DepartmentKey"]).Length > 0)
                    {
                        dataTable2.Rows[i]["DepartmentKey"] = Encrypt(Convert.ToString(dataTable2.Rows[i]["DepartmentKey"]));
                    }
                }
                // Only these listed columns remain in the table that is returned under "service".
                u.filterTableColumns(ref dataTable2, "ServiceKey,ServiceCode,Description,HourlyCost,HourlyRate,DepartmentKey,DepartmentName,BillingItemID,BillingItemName,SalesAccountNumber,SalesAccountName,Active");
                data["service"] = u.getArrayFromDataTable(dataTable2);
            }
            else
            {
                // An empty result produces an error message instead of a "service" entry.
                appendError("No services were found.");
            }
        }

        /// <summary>
        /// Creates services; the whole batch is rejected before any item is touched if it is too
        /// large or empty.
        /// </summary>
        public override void postHandler()
        {
            EDI eDI = new EDI(EDI.ImportType.Service, companyKey, userKey);
            ASObject values = new ASObject();
            ASObject data = new ASObject();
            // The check is on the count: 100 items pass, 101 return TOO_MANY_REQUESTS with no item
            // processed.
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                values.Clear();
                values.Add("error", responseErrors(Convert.ToInt32("-500"), "adminService"));
                appendError(values);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                values.Clear();
                values.Add("error", responseErrors(Convert.ToInt32("-501"), "adminService"));
                appendError(values);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }
            // Items are handled one by one, and a failing item does not stop the rest. The values
            // and data objects are reused, so they are cleared for each item.
            foreach (ASObject asobject in (IEnumerable)parms["array"])
            {
                // An item with neither a key nor a code gets the -504 error and is skipped.
                if (u.OverrideBlank(asobject["serviceKey"]).Length == 0 && u.OverrideBlank(asobject["serviceCode"]).Length == 0)
                {
                    values.Clear();
                    values.Add("error", responseErrors(Convert.ToInt32("-504"), "adminService"));
                    appendError(values);
                }
                else
                {
                    values.Clear();
                    data.Clear();
                    addFields(data, asobject);
                    // The second argument is false here and true in putHandler; the same importer
                    // instance serves every item in the batch.
                    values = eDI.ProcessData(data, false);
                    // A positive returned serviceKey counts as success. The response echoes the
                    // encrypted key together with the item as it was received.
                    if (u.OverrideBlank(values["serviceKey"], 0L, "") > 0L)
                    {
                        ASObject item = new ASObject();
                        item.Add("serviceKey", Encrypt(Convert.ToString(values["serviceKey"])));
                        item.Add("data", asobject);
                        appendSuccess(item);
                    }
                    else
                    {
                        ASObject item2 = new ASObject();
                        // Only the message of the first entry in the returned errors list is
                        // reported.
                        ArrayList obj = (ArrayList)values["errors"];
                        ASObject asObject = (ASObject)obj[0];
                        item2.Add("error", asObject["message"].ToString());
                        appendError(item2);
                    }
                }
            }
        }

        /// <summary>
        /// Updates services. An item may name its service by key or by code, and the code is
        /// resolved to a key first.
        /// </summary>
        public override void putHandler()
        {
            EDI eDI = new EDI(EDI.ImportType.Service, companyKey, userKey);
            ASObject values = new ASObject();
            ASObject data = new ASObject();
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length > 100))
            {
                values.Clear();
                values.Add("error", responseErrors(Convert.ToInt32("-500"), "adminService"));
                appendError(values);
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json");
                return;
            }
            if (Convert.ToBoolean(((dynamic)parms["array"]).Length == 0))
            {
                values.Clear();
                values.Add("error", responseErrors(Convert.ToInt32("-501"), "adminService"));
                appendError(values);
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json");
                return;
            }
            foreach (ASObject asobject in (IEnumerable)parms["array"])
            {
                values.Clear();
                data.Clear();
                // With no usable key, a non-empty serviceCode is looked up through
                // dw.validService. ServiceKey is added to data only when that lookup gives a value
                // above 0. If the code is blank as well, no ServiceKey is sent at all.
                if (u.OverrideBlank(asobject["serviceKey"], 0L, "") == 0L)
                {
                    if (u.OverrideBlank(asobject["serviceCode"], "") != "")
                    {
                        asobject["serviceKey"] = dw.validService(companyKey, Convert.ToString(asobject["serviceCode"]));
                        if (Convert.ToInt64(asobject["serviceKey"]) > 0L)
                        {
                            addField(data, asobject, "ServiceKey", "serviceKey");
                        }
                    }
                }
                else
                {
                    addField(data, asobject, "ServiceKey", "serviceKey", true);
                }
                addFields(data, asobject);
                values = eDI.ProcessData(data, true);
                if (u.OverrideBlank(values["serviceKey"], 0L, "") > 0L)
                {
                    ASObject item = new ASObject();
                    item.Add("serviceKey", Encrypt(Convert.ToString(values["serviceKey"])));
                    item.Add("data", asobject);
                    appendSuccess(item);
                    continue;
                }
                // gridKey is a shared field, so when several items fail, the last failing item
                // that carries a gridKey sets it.
                if (u.OverrideBlank(asobject["gridKey"]).Length > 0)
                {
                    gridKey = Convert.ToString(asobject["gridKey"]);
                }
                ASObject item2 = new ASObject();
                // Unlike postHandler, the whole values object is handed to responseErrors along
                // with BAD_REQUEST.
                item2.Add("error", responseErrors(values, "services", StatusCodes.BAD_REQUEST));
                appendError(item2);
            }
        }

        public override void deleteHandler()
        {
        }

        /// <summary>
        /// Copies the request's camelCase fields into the names the importer reads, for example
        /// glAccountKey into SalesAccountKey. It also stamps the current isImport flag onto each
        /// item.
        /// </summary>
        private void addFields(ASObject data, ASObject item)
        {
            data["isImport"] = isImport;
            addField(data, item, "ServiceCode", "serviceCode");
            addField(data, item, "Description", "description");
            addField(data, item, "HourlyRate1", "hourlyRate1");
            addField(data, item, "HourlyRate2", "hourlyRate2");
            addField(data, item, "HourlyRate3", "hourlyRate3");
            addField(data, item, "HourlyRate4", "hourlyRate4");
            addField(data, item, "HourlyRate5", "hourlyRate5");
            addField(data, item, "Active", "active");
            addField(data, item, "Description1", "description1");
            addField(data, item, "Description2", "description2");
            addField(data, item, "Description3", "description3");
            addField(data, item, "Description4", "description4");
            addField(data, item, "Description5", "description5");
            addField(data, item, "WorkTypeKey", "workTypeKey");
            addField(data, item, "SalesAccountKey", "glAccountKey");
            addField(data, item, "ClassKey", "classKey");
            addField(data, item, "HourlyCost", "hourlyCost");
            addField(data, item, "Taxable", "taxable");
            addField(data, item, "Taxable2", "taxable2");
            addField(data, item, "DepartmentKey", "departmentKey");
            addField(data, item, "AvalaraTaxCodeKey", "avalaraTaxCodeKey");
        }
    }
}
