/*
 * Serves billing dashboard figures to a remoting client. Each public method runs initRequest, puts
 * its parameters on the data helper d, runs one stored procedure and adds the resulting table or
 * tables to the reply before setResponse builds it. loadDash is the only method that checks the
 * menu_dashBill right and sets up the session package; the other methods are standalone queries
 * for totals and drill-down lists. getAgingData is the only method that reshapes results: it folds
 * the aging report rows into four labelled, coloured buckets. Company and user keys come from the
 * handler's own fields, not from the request.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using com.TheSilentGroup.Fluorine;
using GALTEVIO;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Billing.Dashboard
{
    /// <summary>
    /// In every public method, a failed initRequest returns this.response at once and runs no
    /// query.
    /// </summary>
    public class Dash : RemoteObjectHandler
    {
        /// <summary>
        /// The entry call first needs a valid request, then the menu_dashBill right. It runs
        /// package setup only when loaded reports false, and otherwise returns setResponse with no
        /// further data.
        /// </summary>
        public ASObject loadDash(ASObject request)
        {
            if (!this.initRequest(request))
            {
                return this.response;
            }
            else if (!base.hasRight("menu_dashBill"))
            {
                return base.setResponseAccessDenied();
            }

            // Ensure that the package gets only loaded once into the session.
            if (!this.loaded("loaded"))
            {
                string userTableName = "";
                string adminTableName = "adminUserSettings";
                // The settings fields are passed as one comma-separated string, together with the
                // adminUserSettings table and the billingDashboard package name.
                string fieldSelection = "MultiCurrency,UseGLCompany,FirstMonth";
                string packageName = "billingDashboard";

                base.packageSetup(data, userTableName, adminTableName, fieldSelection, packageName, "");
            }

            return this.setResponse();
        }

        /// <summary>
        /// Runs spRptInvoiceAging with the request filters and three day boundaries, sums each
        /// Period column over all returned rows, and sends one row per bucket in a new table named
        /// aging.
        /// </summary>
        public ASObject getAgingData(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }
            // AsOfDate falls back to today's date, formatted by the server's current culture, and
            // goes to the procedure as a string.
            string asOfDate = u.OverrideBlank(parms["AsOfDate"], DateTime.Today.ToShortDateString());
            // The boundaries default to 30, 60 and 90, and Convert.ToInt32 throws on non-numeric
            // input. The same three numbers go to the procedure and build the bucket labels below.
            int days1 = Convert.ToInt32(u.OverrideBlank(parms["Period1"], 30));
            int days2 = Convert.ToInt32(u.OverrideBlank(parms["Period2"], 60));
            int days3 = Convert.ToInt32(u.OverrideBlank(parms["Period3"], 90));

            // Setup auto-criteria.
            d.RemoveParameters(false);
            // d is a field, so the RemoveParameters call above clears whatever an earlier call
            // left before this call adds its own parameters.
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);

            d.AddParameter("@AsOfDate", asOfDate);
            // Optional keys and filters go through DBValue, while flags and options get fixed
            // OverrideBlank defaults such as 0 or 1.
            d.AddParameter("@ClientKey", u.DBValue(parms["ClientKey"]));
            d.AddParameter("@ParentClientKey", u.DBValue(parms["ParentClientKey"]));
            d.AddParameter("@ClassKey", u.DBValue(parms["ClassKey"]));
            d.AddParameter("@ProjectKey", u.DBValue(parms["ProjectKey"]));
            d.AddParameter("@PostStatus", u.OverrideBlank(parms["PostStatus"], 0));
            d.AddParameter("@AdvBill", u.OverrideBlank(parms["AdvBill"], 0));
            d.AddParameter("@Receipts", u.OverrideBlank(parms["Receipts"], 0));
            d.AddParameter("@AgingDateOption", u.OverrideBlank(parms["AgingDateOption"], 1));
            d.AddParameter("@OlderThan", u.DBValue(parms["OlderThan"]));
            d.AddParameter("@ARAccountKey", u.DBValue(parms["ARAccountKey"]));
            d.AddParameter("@Days1", days1);
            d.AddParameter("@Days2", days2);
            d.AddParameter("@Days3", days3);
            d.AddParameter("@SummaryOnly", u.OverrideBlank(parms["SummaryOnly"], 0));
            d.AddParameter("@AdvBillSalesTax", u.OverrideBlank(parms["AdvBillSalesTax"], 1));
            // This method and getAgingDetails read GLCompanyKey and CurrencyID with capitalised
            // keys, while the other methods read glCompanyKey and currencyID. Every method that
            // sends GLCompanyKey defaults it to -1.
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms["GLCompanyKey"], -1));
            d.AddParameter("@Invoices", u.OverrideBlank(parms["Invoices"], 1));
            d.AddParameter("@CurrencyID", u.DBValue(parms["CurrencyID"]));

            // dt is a shared field. Each returned row must have the columns Period0 to Period3 for
            // the sums below.
            dt = d.ExecuteDataTable("spRptInvoiceAging");

            // build up the data object to hand back to the client
            ASObject agingTotals = new ASObject();
            // Totals start at 0, so an empty result still yields four buckets valued at zero.
            agingTotals.Add("Period0", 0);
            agingTotals.Add("Period1", 0);
            agingTotals.Add("Period2", 0);
            agingTotals.Add("Period3", 0);
            foreach (DataRow dr in dt.Rows)
            {
                // Each total is read back as a decimal, the row's value is added and the sum is
                // stored again. For example, Period1 values of 100 and 50 leave 150.
                agingTotals["Period0"] = Convert.ToDecimal(agingTotals["Period0"]) + Convert.ToDecimal(dr["Period0"]);
                agingTotals["Period1"] = Convert.ToDecimal(agingTotals["Period1"]) + Convert.ToDecimal(dr["Period1"]);
                agingTotals["Period2"] = Convert.ToDecimal(agingTotals["Period2"]) + Convert.ToDecimal(dr["Period2"]);
                agingTotals["Period3"] = Convert.ToDecimal(agingTotals["Period3"]) + Convert.ToDecimal(dr["Period3"]);
            }

            // Value is the only typed column, holding decimals; the other columns keep the default
            // string type.
            DataTable dtAging = new DataTable();
            DataRow drAging = dtAging.NewRow();
            dtAging.Columns.Add("ItemLabel");
            dtAging.Columns.Add("Value", System.Type.GetType("System.Decimal"));
            dtAging.Columns.Add("FromDays");
            dtAging.Columns.Add("ToDays");
            dtAging.Columns.Add("color");

            // With the defaults the labels are 0-30, 31-60, 61-90 and 91+. Each label starts one
            // day past the previous boundary, while FromDays holds that boundary itself.
            drAging["ItemLabel"] = "0-" + days1.ToString();
            drAging["Value"] = Convert.ToDecimal(agingTotals["Period0"]);
            drAging["FromDays"] = "0";
            drAging["ToDays"] = days1.ToString();
            // Each bucket gets its own fixed color string.
            drAging["color"] = "#7bb724";
            dtAging.Rows.Add(drAging);
            drAging = dtAging.NewRow();
            drAging["ItemLabel"] = (days1 + 1).ToString() + "-" + days2.ToString();
            drAging["Value"] = Convert.ToDecimal(agingTotals["Period1"]);
            drAging["FromDays"] = days1.ToString();
            drAging["ToDays"] = days2.ToString();
            drAging["color"] = "#f9c301";
            dtAging.Rows.Add(drAging);
            drAging = dtAging.NewRow();
            drAging["ItemLabel"] = (days2 + 1).ToString() + "-" + days3.ToString();
            drAging["Value"] = Convert.ToDecimal(agingTotals["Period2"]);
            drAging["FromDays"] = days2.ToString();
            drAging["ToDays"] = days3.ToString();
            drAging["color"] = "#d0333e";
            dtAging.Rows.Add(drAging);
            drAging = dtAging.NewRow();
            // The last bucket has no upper bound, so its label ends in + and its ToDays is 0.
            drAging["ItemLabel"] = (days3 + 1).ToString() + "+";
            drAging["Value"] = Convert.ToDecimal(agingTotals["Period3"]);
            drAging["FromDays"] = days3.ToString();
            drAging["ToDays"] = 0;
            drAging["color"] = "#333333";
            dtAging.Rows.Add(drAging);
            // Only the four-row table goes back, under the name aging; the raw procedure rows are
            // not sent.
            data.Add("aging", dtAging);
            return setResponse();
        }

        /// <summary>
        /// Returns the procedure's table unchanged as openAmounts. currencyID defaults to an empty
        /// string instead of going through DBValue.
        /// </summary>
        public ASObject getOpenAmountsByClient(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms["glCompanyKey"], -1));
            d.AddParameter("@CurrencyID", u.OverrideBlank(parms["currencyID"], ""));
            dt = d.ExecuteDataTable("sptInvoiceGetOpenAmountByClient");

            data.Add("openAmounts", dt);
            return setResponse();
        }

        /// <summary>
        /// Runs one procedure for the month view and splits its result sets into five named tables.
        /// </summary>
        public ASObject getBillingData(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);
            // Month and Year default to the server's current month and year, and ytd is converted
            // by DBBoolValue.
            d.AddParameter("@Month", u.OverrideBlank(parms["month"], DateTime.Now.Month));
            d.AddParameter("@Year", u.OverrideBlank(parms["year"], DateTime.Now.Year));
            d.AddParameter("@YTD", u.DBBoolValue(parms["ytd"]));
            d.AddParameter("@LimitToAM", u.OverrideBlank(parms["limitToAM"], 0));
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms["glCompanyKey"], -1));
            d.AddParameter("@CurrencyID", u.OverrideBlank(parms["currencyID"], ""));
            // The procedure must return at least five result sets in this order. They are mapped
            // by position to revenue, actions, writeoffs, notBilledThisMonth and difference, and
            // fewer sets make the indexing throw.
            DataSet ds = d.ExecuteDataset("sptBillingGetMonthAmounts");

            // build up the data object to hand back to the client
            base.addTable(ds.Tables[0], "revenue");
            base.addTable(ds.Tables[1], "actions");
            base.addTable(ds.Tables[2], "writeoffs");
            base.addTable(ds.Tables[3], "notBilledThisMonth");
            base.addTable(ds.Tables[4], "difference");

            return setResponse();
        }

        /// <summary>
        /// FromDays and ToDays share their names with the columns getAgingData writes in each
        /// bucket row. AsOfDate defaults to today, the same as in getAgingData.
        /// </summary>
        public ASObject getAgingDetails(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }
            string asOfDate = u.OverrideBlank(parms["AsOfDate"], DateTime.Today.ToShortDateString());

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            // Both bounds default to 0 when they are absent.
            d.AddParameter("@FromDays", u.OverrideBlank(parms["FromDays"], 0));
            d.AddParameter("@ToDays", u.OverrideBlank(parms["ToDays"], 0));
            d.AddParameter("@AsOfDate", asOfDate);
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms["GLCompanyKey"], -1));
            d.AddParameter("@CurrencyID", u.OverrideBlank(parms["CurrencyID"], ""));
            dt = d.ExecuteDataTable("sptInvoiceGetListAging");
            data.Add("agingDetails", dt);

            return setResponse();
        }

        /// <summary>
        /// Returns the action details for the chosen month and year as billingActionDetails. action
        /// defaults to 0, and no GL company or currency filter is sent.
        /// </summary>
        public ASObject getBillingActionDetails(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);
            d.AddParameter("@Month", u.OverrideBlank(parms["month"], DateTime.Now.Month));
            d.AddParameter("@Year", u.OverrideBlank(parms["year"], DateTime.Now.Year));
            d.AddParameter("@LimitToAM", u.OverrideBlank(parms["limitToAM"], 0));
            d.AddParameter("@Action", u.OverrideBlank(parms["action"], 0));
            DataTable dtBillingActionDetails = d.ExecuteDataTable("sptBillingGetMonthActionDetails");
            base.addTable(dtBillingActionDetails, "billingActionDetails");

            return setResponse();
        }

        /// <summary>
        /// Lists the not-billed rows for the chosen month and year. clientKey defaults to 0.
        /// </summary>
        public ASObject getNotBilledThisMonthDetails(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);
            d.AddParameter("@Month", u.OverrideBlank(parms["month"], DateTime.Now.Month));
            d.AddParameter("@Year", u.OverrideBlank(parms["year"], DateTime.Now.Year));
            d.AddParameter("@LimitToAM", u.OverrideBlank(parms["limitToAM"], 0));
            d.AddParameter("@ClientKey", u.OverrideBlank(parms["clientKey"], 0));
            DataTable dtNotBilledThisMonthDetails = d.ExecuteDataTable("sptBillingGetNotBilledThisMonth");
            base.addTable(dtNotBilledThisMonthDetails, "notBilledThisMonthDetails");

            return setResponse();
        }

        /// <summary>
        /// Write-off details for a month, or for the year when ytd is set. writeOffReasonKey
        /// defaults to 0.
        /// </summary>
        public ASObject getWriteOffDetails(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);
            d.AddParameter("@WriteOffReasonKey", u.OverrideBlank(parms["writeOffReasonKey"], 0));
            d.AddParameter("@Month", u.OverrideBlank(parms["month"], DateTime.Now.Month));
            d.AddParameter("@Year", u.OverrideBlank(parms["year"], DateTime.Now.Year));
            d.AddParameter("@YTD", u.DBBoolValue(parms["ytd"]));
            d.AddParameter("@LimitToAM", u.OverrideBlank(parms["limitToAM"], 0));
            DataTable dtWriteOffDetails = d.ExecuteDataTable("sptBillingGetWriteOffDetails");
            base.addTable(dtWriteOffDetails, "writeOffDetails");

            return setResponse();
        }

        /// <summary>
        /// Revenue details for a month, narrowed by client, GL company and currency. The defaults
        /// are 0, -1 and an empty string.
        /// </summary>
        public ASObject getRevenueMonthDetails(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);
            d.AddParameter("@Month", u.OverrideBlank(parms["month"], DateTime.Now.Month));
            d.AddParameter("@Year", u.OverrideBlank(parms["year"], DateTime.Now.Year));
            d.AddParameter("@YTD", u.DBBoolValue(parms["ytd"]));
            d.AddParameter("@LimitToAM", u.OverrideBlank(parms["limitToAM"], 0));
            d.AddParameter("@ClientKey", u.OverrideBlank(parms["clientKey"], 0));
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms["glCompanyKey"], -1));
            d.AddParameter("@CurrencyID", u.OverrideBlank(parms["currencyID"], ""));
            DataTable dtRevenueMonthDetails = d.ExecuteDataTable("sptBillingGetMonthRevenueDetails");
            base.addTable(dtRevenueMonthDetails, "revenueMonthDetails");

            return setResponse();
        }

        /// <summary>
        /// Open amounts with no month or year filter, narrowed only by client, GL company and
        /// currency.
        /// </summary>
        public ASObject getCurrentOpenAmounts(ASObject request)
        {
            //! parms:
            // CompanyKey - not passed, set from the class variable.

            // Standard code to start init.
            if (!this.initRequest(request))
            {
                return this.response;
            }

            // Setup auto-criteria.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", this.companyKey);
            d.AddParameter("@UserKey", this.userKey);
            d.AddParameter("@ClientKey", u.OverrideBlank(parms["clientKey"], 0));
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms["glCompanyKey"], -1));
            d.AddParameter("@CurrencyID", u.OverrideBlank(parms["currencyID"], ""));
            DataTable dtCurrentOpenAmountsDetails = d.ExecuteDataTable("sptBillingGetCurrentOpenAmountsDetails");
            base.addTable(dtCurrentOpenAmountsDetails, "currentOpenAmountsDetails");

            return setResponse();
        }
    }
}
