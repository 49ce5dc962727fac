/*
 * Serves a metrics dashboard through remote calls, with every public entry point running
 * initRequest and then the acct_metrics right check, and returning early if either fails.
 * getMetricsMonitorSummary seeds every metric key in data with zero, an empty description and
 * source "1". It then fills the values from a chain of single-period spDBMetric calls and grades
 * selected metrics green, yellow or red, with a status text and a source code. loadMetricData
 * sends one named metric to a private helper that fetches a multi-period table under "list", and
 * the two Detail methods fetch date-based tables the same way. All results return through the
 * shared data object and setResponse.
 */
using System;
using com.TheSilentGroup.Fluorine;
using System.Data;
using GALTEVIO.Framework;
using Microsoft.VisualBasic;

namespace MELVOTRO.Modules.Dash
{
    /// <summary>
    /// The private get helpers are called only from loadMetricData, after its initRequest and right
    /// check have passed, and they read companyKey and userKey directly without checking them
    /// again.
    /// </summary>
    public class Metrics : GALTEVIO.Framework.RemoteObjectHandler
    {

        /// <summary>
        /// Whatever validateClientLogin the caller passes, the base check always receives true for
        /// it. So every entry point here that calls initRequest(request) also demands client-login
        /// validation, while validateTicket is forwarded unchanged and defaults to true.
        /// </summary>
        public override bool initRequest(ASObject request, bool validateTicket = true, bool validateClientLogin = false)
        {
            return base.initRequest(request, validateTicket, true);
        }


        /// <summary>
        /// Only prepares the page: after the same two checks as the other entry points, it runs
        /// packageSetup when loaded("loaded") is false, and otherwise returns setResponse without
        /// adding any metric values.
        /// </summary>
        public ASObject initDashboard(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("acct_metrics"))
                return setResponseAccessDenied();

            if (!loaded("loaded"))
            {
                string nextProcess = "";
                string refresh = "";
                string menuDoAfter = "";
                string keepDocState = "metricsDashBoard";
                // The three empty strings and keepDocState are passed by position, so their order
                // must match packageSetup's parameters; loadMetricData repeats this identical call
                // with the same values.
                packageSetup(data, nextProcess, refresh, menuDoAfter, keepDocState);
            }

            return setResponse();
        }

        /// <summary>
        /// Builds the one-period snapshot shown on the dashboard tiles in three stages that must
        /// stay in this order. Defaults are written first, then the try block overwrites values
        /// from the database, and only then do the grading blocks run, because they read the values
        /// back out of data.
        /// </summary>
        public ASObject getMetricsMonitorSummary(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("acct_metrics"))
                return setResponseAccessDenied();


            // Each heading ends in a newline and pairs with a source code: 1 for within target, 2
            // for caution and 3 for warning. A graded metric's Desc becomes the heading plus its
            // Target text, and its Src becomes the matching code.
            string descstart = "Within Target Range" + Environment.NewLine;
            string descstartsrc = "1";
            string descstartw = "Caution - Watch Closely" + Environment.NewLine;
            string descstartsrcw = "2";
            string descstartb = "Warning - Needs Attention!" + Environment.NewLine;
            string descstartsrcb = "3";

            // These three request parameters are read once and reused below. glCompKey goes to
            // every call, laborFTHours only to the BillingsFTE and EffectiveHourlyRate calls, and
            // aprTranModsKey to those two plus BillableEfficiency. OverrideBlank receives 2080 and
            // 0 as its second arguments.
            float laborFTHours = u.OverrideBlank(parms["FullTimeHours"], (long)2080);
            long glCompKey = u.OverrideBlank(parms["GLCompanyKey"], (long)0);
            long aprTranModsKey = u.OverrideBlank(parms["LaborBudgetKey"], (long)0);

            // Every metric gets a full default set before any query runs, so if the try block
            // stops early, data still holds each key with value 0, an empty Desc, Src "1" and its
            // Target text. The defaults are boxed doubles (0d), and the direct (double) casts in
            // the grading blocks unbox them whenever a query never overwrote them.
            data["VALLELOR"] = 0d;
            data["VALLELORDesc"] = "";
            data["VALLELORSrc"] = "1";
            data["VALLELORTarget"] = "";
            data["VALLELORBillingsFTE"] = 0d;
            data["VALLELORBillingsFTEDesc"] = "";
            data["VALLELORBillingsFTESrc"] = "1";
            data["VALLELORBillingsFTETarget"] = "";
            data["ClientConcentration"] = 0d;
            data["ClientConcentrationDesc"] = "";
            data["ClientConcentrationSrc"] = "1";
            // Target strings are appended under the status heading during grading. For graded
            // metrics they restate the thresholds tested further down; here the code compares
            // against the fractions 0.25 and 0.35.
            data["ClientConcentrationTarget"] = "target: " + Environment.NewLine + "ok = largest client is 25% or less" + Environment.NewLine + "watch = largest client is 35% or less" + Environment.NewLine + "warning = largest client is greater than 35%";
            data["CollectionPeriodDays"] = 0d;
            data["CollectionPeriodDaysDesc"] = "";
            data["CollectionPeriodDaysSrc"] = "1";
            data["CollectionPeriodDaysTarget"] = "target:" + Environment.NewLine + "ok = 45 days or less " + Environment.NewLine + "warning = greater than 45 days";
            data["CurrentRatio"] = 0d;
            data["CurrentRatioDesc"] = "";
            data["CurrentRatioSrc"] = "1";
            data["CurrentRatioTarget"] = "target:" + Environment.NewLine + "ok = minimum 2.0" + Environment.NewLine + "warning = less than 2.0";
            data["DebtAssetRatio"] = 0d;
            data["DebtAssetRatioDesc"] = "";
            data["DebtAssetRatioSrc"] = "1";
            data["DebtAssetRatioTarget"] = "target:" + Environment.NewLine + "ok = 40% or less" + Environment.NewLine + "watch = 60% or less" + Environment.NewLine + "warning = greater than 60%";
            data["EffectiveHourlyRate"] = 0d;
            data["EffectiveHourlyRateDesc"] = "";
            data["EffectiveHourlyRateSrc"] = "1";
            data["EffectiveHourlyRateTarget"] = "";
            data["Equity"] = 0d;
            data["EquityDesc"] = "";
            data["EquitySrc"] = "1";
            data["EquityTarget"] = "";
            data["WorkingCapital"] = 0d;
            data["WorkingCapitalDesc"] = "";
            data["WorkingCapitalSrc"] = "1";
            data["WorkingCapitalTarget"] = "";
            data["FacilityExpense"] = 0d;
            data["FacilityExpenseDesc"] = "";
            data["FacilityExpenseSrc"] = "1";
            data["FacilityExpenseTarget"] = "target:" + Environment.NewLine + "ok = 6% or less" + Environment.NewLine + "warning = greater than 6%";
            data["GrossProfitSales"] = 0d;
            data["GrossProfitSalesDesc"] = "";
            data["GrossProfitSalesSrc"] = "1";
            data["GrossProfitSalesTarget"] = "";
            data["MonthsOfCash"] = 0d;
            data["MonthsOfCashDesc"] = "";
            data["MonthsOfCashSrc"] = "1";
            // MonthsOfCash is graded on a sliding scale keyed on LargestCientSize, not on
            // ClientConcentration, and the three blocks of this text match the three outer
            // branches near the end of the method.
            data["MonthsOfCashTarget"] = "target:" + Environment.NewLine
                + "if client concentration 36% or greater:" + Environment.NewLine
                + "ok = 4 months or more" + Environment.NewLine
                + "watch = 3-4 months" + Environment.NewLine
                + "warning = less than 3 months" + Environment.NewLine + Environment.NewLine
                + "if client concentration between 26% and 36% :" + Environment.NewLine
                + "ok = 3 months or more" + Environment.NewLine
                + "watch = 2-3 months" + Environment.NewLine
                + "warning = less than 2 months" + Environment.NewLine + Environment.NewLine
                + "if client concentration less than 26% :" + Environment.NewLine
                + "ok = 2 months or more" + Environment.NewLine
                + "watch 1-2 months" + Environment.NewLine
                + "warning = less than 1 month";
            data["MonthlyOverhead"] = 0d;
            data["MonthlyOverheadDesc"] = "";
            data["MonthlyOverheadSrc"] = "1";
            data["MonthlyOverheadTarget"] = "";
            data["OperatingProfit"] = 0d;
            data["OperatingProfitDesc"] = "";
            data["OperatingProfitSrc"] = "1";
            data["OperatingProfitTarget"] = "target:" + Environment.NewLine + "ok = 15% or greater" + Environment.NewLine + "watch = 10%-15%" + Environment.NewLine + "warning = less than 10%";
            data["PaymentPeriodDays"] = 0d;
            data["PaymentPeriodDaysDesc"] = "";
            data["PaymentPeriodDaysSrc"] = "1";
            data["PaymentPeriodDaysTarget"] = "target:" + Environment.NewLine + "ok = 30 days or less" + Environment.NewLine + "warning = greater than 30 days";
            data["SalaryLoad"] = 0d;
            data["SalaryLoadDesc"] = "";
            data["SalaryLoadSrc"] = "1";
            data["SalaryLoadTarget"] = "target:" + Environment.NewLine + "ok = 45% or less" + Environment.NewLine + "warning = greater than 45%";
            // The key keeps this spelling and is written twice and read twice in this method,
            // while the database column copied into it is named LargestClientSize, so a rename has
            // to touch all of those places.
            data["LargestCientSize"] = 0d;
            DataRow dataRow;

            // BillEfficiency holds the headline value, and BillEfficiency1 to BillEfficiency7 hold
            // the supporting columns from the same result row; all are filled together after the
            // spDBMetricBillableEfficiency call.
            data["BillEfficiency"] = 0.0;
            data["BillEfficiency1"] = 0.0;
            data["BillEfficiency2"] = 0.0;
            data["BillEfficiency3"] = 0.0;
            data["BillEfficiency4"] = 0.0;
            data["BillEfficiency5"] = 0.0;
            data["BillEfficiency6"] = 0.0;
            data["BillEfficiency7"] = 0.0;
            data["BillEfficiencyDesc"] = "";
            data["BillEfficiencySrc"] = "1";
            data["BillEfficiencyTarget"] = "";

            // Each block below calls RemoveParameters(false), adds its own parameters, takes one
            // DataRow, then copies named columns into data through OverrideNull with 0d. Every
            // call except spDBMetricDashboard passes @NbrPeriods as 1, which makes these tile
            // values single-period figures, unlike the loadMetricData helpers.
            try
            {
                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                // The first call is the only one without @NbrPeriods, and its one row supplies two
                // values. PaymentPeriodDays gets no separate call in this method and comes only
                // from this row.
                dataRow = db.ExecuteDataRow("spDBMetricDashboard");
                data["PaymentPeriodDays"] = u.OverrideNull(dataRow["PaymentPeriodDays"], 0d);
                data["LargestCientSize"] = u.OverrideNull(dataRow["LargestClientSize"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                // The (long) cast fixes the boxed parameter value as a 64-bit integer rather than
                // an int literal.
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricMonthsOfCash");
                data["MonthsOfCash"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricMonthlyOverhead");
                data["MonthlyOverhead"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricVALLELORTrend");
                data["VALLELOR"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                // Only this call and the EffectiveHourlyRate call carry both @FullTimeHours and
                // @LaborBudgetKey, so parameter sets differ from call to call. A new metric should
                // copy the set from the call it matches.
                db.AddParameter("@FullTimeHours", laborFTHours);
                db.AddParameter("@LaborBudgetKey", aprTranModsKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricVALLELORBillingsFTE");
                data["VALLELORBillingsFTE"] = u.OverrideNull(dataRow["MetricVal"], 0d);


                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricClientConcentration");
                data["ClientConcentration"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricCurrentRatio");
                data["CurrentRatio"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricDebtAssetRatio");
                data["DebtAssetRatio"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@FullTimeHours", laborFTHours);
                db.AddParameter("@LaborBudgetKey", aprTranModsKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricEffectiveHourlyRate");
                data["EffectiveHourlyRate"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricEquity");
                data["Equity"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricWorkingCapital");
                data["WorkingCapital"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricFacilityExpense");
                data["FacilityExpense"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricGrossProfitSalesRatio");
                data["GrossProfitSales"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricOperatingProfit");
                data["OperatingProfit"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricSalaryLoad");
                data["SalaryLoad"] = u.OverrideNull(dataRow["MetricVal"], 0d);

                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@LaborBudgetKey", aprTranModsKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                // Takes @LaborBudgetKey but not @FullTimeHours, and reads eight columns from its
                // row instead of the single MetricVal column used by the other calls.
                dataRow = db.ExecuteDataRow("spDBMetricBillableEfficiency");
                data["BillEfficiency"] = u.OverrideNull(dataRow["MetricVal"], 0d);
                data["BillEfficiency1"] = u.OverrideNull(dataRow["VALLELOR"], 0d);
                data["BillEfficiency2"] = u.OverrideNull(dataRow["Markup"], 0d);
                data["BillEfficiency3"] = u.OverrideNull(dataRow["BillableLabor"], 0d);
                data["BillEfficiency4"] = u.OverrideNull(dataRow["BillableHours"], 0d);
                data["BillEfficiency5"] = u.OverrideNull(dataRow["AvgHourlyRate"], 0d, 4);
                data["BillEfficiency6"] = u.OverrideNull(dataRow["BilledHours"], 0d);
                data["BillEfficiency7"] = u.OverrideNull(dataRow["AvailableHours"], 0d);


                db.RemoveParameters(false);
                db.AddParameter("@CompanyKey", companyKey);
                db.AddParameter("@NbrPeriods", (long)1);
                db.AddParameter("@GLCompanyKey", glCompKey);
                db.AddParameter("@UserKey", userKey);
                dataRow = db.ExecuteDataRow("spDBMetricCollectionPeriod");
                // Being last in the chain, this value stays at its default 0 whenever any earlier
                // call throws, and 0 grades as green below.
                data["CollectionPeriodDays"] = u.OverrideNull(dataRow["MetricVal"], 0d);

            }
            catch (Exception)
            {
            }
            // Grading runs even after a failed query, on whatever the try block managed to store.
            // The empty catch means an exception in, say, the CurrentRatio call leaves that metric
            // and every later one at 0 and still returns a normal response. NeutralIconColor is
            // set on every response, because ungraded metrics never receive a Color key.
            data["NeutralIconColor"] = "grayLight";

            // Lower concentration is better. Example: 0.30 fails the 0.25 test and passes the 0.35
            // test, so it becomes yellow with Src "2"; 0.25 exactly stays green, and 0.36 goes
            // red.
            if ((double)data["ClientConcentration"] <= (0.25d))
            {
                data["ClientConcentrationDesc"] = descstart + data["ClientConcentrationTarget"]?.ToString();
                data["ClientConcentrationSrc"] = descstartsrc;
                data["ClientConcentrationColor"] = "green";
            }
            else if ((double)data["ClientConcentration"] <= (0.35d))
            {
                data["ClientConcentrationDesc"] = descstartw + data["ClientConcentrationTarget"]?.ToString();
                data["ClientConcentrationSrc"] = descstartsrcw;
                data["ClientConcentrationColor"] = "yellow";
            }
            else
            {
                data["ClientConcentrationDesc"] = descstartb + data["ClientConcentrationTarget"]?.ToString();
                data["ClientConcentrationSrc"] = descstartsrcb;
                data["ClientConcentrationColor"] = "red";
            }


            //Collection Period (avg total AR days)
            if ((double)data["CollectionPeriodDays"] >= (46d))
            {
                // Reached at 46 days or more, so 45.9 still takes the green branch; this metric
                // has no yellow band.
                data["CollectionPeriodDaysDesc"] = descstartb + data["CollectionPeriodDaysTarget"]?.ToString();
                data["CollectionPeriodDaysSrc"] = descstartsrcb;
                data["CollectionPeriodDaysColor"] = "red";
            }
            else
            {
                data["CollectionPeriodDaysDesc"] = descstart + data["CollectionPeriodDaysTarget"]?.ToString();
                data["CollectionPeriodDaysSrc"] = descstartsrc;
                data["CollectionPeriodDaysColor"] = "green";
            }


            //Current Ratio
            if ((double)data["CurrentRatio"] >= (2d))
            {
                // Green from 2.0 upward; 1.99, or the default 0 after a failed query, falls to red
                // with Src "3".
                data["CurrentRatioDesc"] = descstart + data["CurrentRatioTarget"]?.ToString();
                data["CurrentRatioSrc"] = descstartsrc;
                data["CurrentRatioColor"] = "green";
            }
            else
            {
                data["CurrentRatioDesc"] = descstartb + data["CurrentRatioTarget"]?.ToString();
                data["CurrentRatioSrc"] = descstartsrcb;
                data["CurrentRatioColor"] = "red";
            }

            // Three bands with inclusive upper bounds: up to 0.40 is green, above 0.40 up to 0.60
            // is yellow, and above 0.60 is red.
            if ((double)data["DebtAssetRatio"] <= (0.4d))
            {
                data["DebtAssetRatioDesc"] = descstart + data["DebtAssetRatioTarget"]?.ToString();
                data["DebtAssetRatioSrc"] = descstartsrc;
                data["DebtAssetRatioColor"] = "green";
            }
            else if ((double)data["DebtAssetRatio"] <= (0.6d))
            {
                data["DebtAssetRatioDesc"] = descstartw + data["DebtAssetRatioTarget"]?.ToString();
                data["DebtAssetRatioSrc"] = descstartsrcw;
                data["DebtAssetRatioColor"] = "yellow";
            }
            else
            {
                data["DebtAssetRatioDesc"] = descstartb + data["DebtAssetRatioTarget"]?.ToString();
                data["DebtAssetRatioSrc"] = descstartsrcb;
                data["DebtAssetRatioColor"] = "red";
            }

            //Facility Expense
            if ((double)data["FacilityExpense"] <= (0.06d))
            {
                // Two bands only: 0.06 and below is green, and anything above is red.
                data["FacilityExpenseDesc"] = descstart + data["FacilityExpenseTarget"]?.ToString();
                data["FacilityExpenseSrc"] = descstartsrc;
                data["FacilityExpenseColor"] = "green";
            }
            else
            {
                data["FacilityExpenseDesc"] = descstartb + data["FacilityExpenseTarget"]?.ToString();
                data["FacilityExpenseSrc"] = descstartsrcb;
                data["FacilityExpenseColor"] = "red";
            }


            if (Convert.ToDouble(data["LargestCientSize"]) >= (36d))
            {
                if (Convert.ToDouble(data["MonthsOfCash"]) >= (4d))
                {
                    data["MonthsOfCashDesc"] = descstart + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrc;
                    data["MonthsOfCashColor"] = "green";
                }
                else if (Convert.ToDouble(data["MonthsOfCash"]) >= (3d))
                {
                    data["MonthsOfCashDesc"] = descstartw + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrcw;
                    data["MonthsOfCashColor"] = "yellow";
                }
                else
                {
                    data["MonthsOfCashDesc"] = descstartb + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrcb;
                    data["MonthsOfCashColor"] = "red";
                }

            }
            else if (Convert.ToDouble(data["LargestCientSize"]) >= (26d))
            {
                if (Convert.ToDouble(data["MonthsOfCash"]) >= (3d))
                {
                    data["MonthsOfCashDesc"] = descstart + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrc;
                    data["MonthsOfCashColor"] = "green";
                }
                else if (Convert.ToDouble(data["MonthsOfCash"]) >= (2d))
                {
                    data["MonthsOfCashDesc"] = descstartw + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrcw;
                    data["MonthsOfCashColor"] = "yellow";
                }
                else
                {
                    data["MonthsOfCashDesc"] = descstartb + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrcb;
                    data["MonthsOfCashColor"] = "red";
                }

            }
            else
            {
                // Lowest tier, for sizes under 26, which also covers the default 0 left when the
                // dashboard query failed.
                if (Convert.ToDouble(data["MonthsOfCash"]) >= (2d))
                {
                    data["MonthsOfCashDesc"] = descstart + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrc;
                    data["MonthsOfCashColor"] = "green";
                }
                else if (Convert.ToDouble(data["MonthsOfCash"]) >= (1d))
                {
                    data["MonthsOfCashDesc"] = descstartw + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrcw;
                    data["MonthsOfCashColor"] = "yellow";
                }
                else
                {
                    data["MonthsOfCashDesc"] = descstartb + data["MonthsOfCashTarget"]?.ToString();
                    data["MonthsOfCashSrc"] = descstartsrcb;
                    data["MonthsOfCashColor"] = "red";
                }

            }

            // Higher is better: 0.15 and up is green, from 0.10 up to 0.15 is yellow, and below
            // 0.10 is red.
            if ((double)data["OperatingProfit"] >= (0.15d))
            {
                data["OperatingProfitDesc"] = descstart + data["OperatingProfitTarget"]?.ToString();
                data["OperatingProfitSrc"] = descstartsrc;
                data["OperatingProfitColor"] = "green";
            }
            else if ((double)data["OperatingProfit"] >= (0.1d))
            {
                data["OperatingProfitDesc"] = descstartw + data["OperatingProfitTarget"]?.ToString();
                data["OperatingProfitSrc"] = descstartsrcw;
                data["OperatingProfitColor"] = "yellow";
            }
            else
            {
                data["OperatingProfitDesc"] = descstartb + data["OperatingProfitTarget"]?.ToString();
                data["OperatingProfitSrc"] = descstartsrcb;
                data["OperatingProfitColor"] = "red";
            }

            // Red from 31 days upward; 30, or any value under 31, is green, and this metric has no
            // yellow band.
            if (Convert.ToDouble(data["PaymentPeriodDays"]) >= (31d))
            {
                data["PaymentPeriodDaysDesc"] = descstartb + data["PaymentPeriodDaysTarget"]?.ToString();
                data["PaymentPeriodDaysSrc"] = descstartsrcb;
                data["PaymentPeriodDaysColor"] = "red";
            }
            else
            {
                data["PaymentPeriodDaysDesc"] = descstart + data["PaymentPeriodDaysTarget"]?.ToString();
                data["PaymentPeriodDaysSrc"] = descstartsrc;
                data["PaymentPeriodDaysColor"] = "green";
            }


            // The only strict comparison in this method: exactly 0.45 stays green, and only values
            // above it go red.
            if ((double)data["SalaryLoad"] > (0.45d))
            {
                data["SalaryLoadDesc"] = descstartb + data["SalaryLoadTarget"]?.ToString();
                data["SalaryLoadSrc"] = descstartsrcb;
                data["SalaryLoadColor"] = "red";
            }
            else
            {
                data["SalaryLoadDesc"] = descstart + data["SalaryLoadTarget"]?.ToString();
                data["SalaryLoadSrc"] = descstartsrc;
                data["SalaryLoadColor"] = "green";
            }

            return setResponse();
        }

        /// <summary>
        /// Returns one metric's history table. The client names the metric in parms["metric"] and
        /// supplies a settings object, and the switch hands settings to the matching private
        /// helper, which adds its result to the response under "list".
        /// </summary>
        public ASObject loadMetricData(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("acct_metrics"))
                return setResponseAccessDenied();

            if (!loaded("loaded"))
            {
                string nextProcess = "";
                string refresh = "";
                string menuDoAfter = "";
                string keepDocState = "metricsDashBoard";
                packageSetup(data, nextProcess, refresh, menuDoAfter, keepDocState);

                // Runs only on a request that is not yet loaded, together with packageSetup: a new
                // DBSession is created and LoadUser is called for the current userKey.
                DBSession appDB = new DBSession();
                appDB.LoadUser(userKey);
            }


            // The switch compares these names with C#'s ordinal, case-sensitive string matching. A
            // name outside the listed cases calls no helper, so the response carries no "list"
            // table.
            string metric = u.OverrideBlank(parms["metric"]);
            // The direct cast requires parms["settings"] to be an ASObject or null. Every handled
            // case indexes settings, so it must be present whenever metric names one of them.
            ASObject settings = (ASObject)parms["settings"];

            switch (metric)
            {
                case "vallelor":
                    getVALLELOR(settings);
                    break;
                case "vallelorBillingsFTE":
                    getVallelorBillingsFTE(settings);
                    break;
                case "clientConcentration":
                    getClientConc(settings);
                    break;
                case "collectionPeriod":
                    getCollPer(settings);
                    break;
                case "currentRatio":
                    getCurRatio(settings);
                    break;
                case "debtAssetRatio":
                    getDebtAsset(settings);
                    break;
                case "effectiveHourlyRate":
                    getHourlyRate(settings);
                    break;
                case "equity":
                    getEquity(settings);
                    break;
                case "workingCapital":
                    getWorkingCapital(settings);
                    break;
                case "facilityExpense":
                    getFacility(settings);
                    break;
                case "grossProfitSales":
                    getProfitSales(settings);
                    break;
                case "monthlyOverhead":
                    getMonthlyOverhead(settings);
                    break;
                case "monthsOfCash":
                    getMonthsCash(settings);
                    break;
                case "operatingProfit":
                    getOperProfit(settings);
                    break;
                case "paymentPeriod":
                    getPaymentPeriod(settings);
                    break;
                case "salaryLoad":
                    getSalaryLoad(settings);
                    break;
                case "billableEfficiency":
                    getBillableEfficiency(settings);
                    break;
            }

            return setResponse();
        }

        private void getVALLELOR(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricVALLELORTrend"), "list");


        }

        /// <summary>
        /// Calls the same procedure as the summary's BillingsFTE tile, but the OverrideBlank second
        /// argument for FullTimeHours is the string "2080" rather than a number, and LaborBudgetKey
        /// is read from settings instead of parms.
        /// </summary>
        private void getVallelorBillingsFTE(ASObject settings)
        {

            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@FullTimeHours", u.OverrideBlank(settings["FullTimeHours"], "2080"));
            db.AddParameter("@LaborBudgetKey", u.OverrideBlank(settings["LaborBudgetKey"], (long)0));
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricVALLELORBillingsFTE"), "list");

        }
        /// <summary>
        /// Calls the same procedure as the ClientConcentration tile but returns the full table; the
        /// colour thresholds are applied only in the summary, never to these rows.
        /// </summary>
        private void getClientConc(ASObject settings)
        {

            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricClientConcentration"), "list");
        }
        /// <summary>
        /// Calls the same procedure as the summary's last query; a per-date breakdown is served
        /// separately by getDBMetricCollectionPeriodDetail.
        /// </summary>
        private void getCollPer(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricCollectionPeriod"), "list");

        }
        /// <summary>
        /// Uses the common parameter set with no metric-specific keys, like most helpers here.
        /// </summary>
        private void getCurRatio(ASObject settings)
        {

            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricCurrentRatio"), "list");

        }
        private void getDebtAsset(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricDebtAssetRatio"), "list");

        }
        private void getHourlyRate(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@FullTimeHours", u.OverrideBlank(settings["FullTimeHours"], "2080"));
            db.AddParameter("@LaborBudgetKey", u.OverrideBlank(settings["LaborBudgetKey"], (long)0));
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricEffectiveHourlyRate"), "list");

        }
        private void getEquity(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);
            addTable(db.ExecuteDataTable("spDBMetricEquity"), "list");

        }
        private void getWorkingCapital(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricWorkingCapital"), "list");

        }
        private void getFacility(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricFacilityExpense"), "list");

        }
        private void getProfitSales(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricGrossProfitSalesRatio"), "list");

        }
        private void getMonthlyOverhead(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricMonthlyOverhead"), "list");

        }
        /// <summary>
        /// The summary grades this metric against LargestCientSize, but this table is returned
        /// ungraded, and no largest-client value is fetched with it.
        /// </summary>
        private void getMonthsCash(ASObject settings)
        {

            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricMonthsOfCash"), "list");

        }
        private void getOperProfit(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricOperatingProfit"), "list");

        }
        /// <summary>
        /// Unlike the summary, which takes PaymentPeriodDays from the spDBMetricDashboard row, this
        /// helper calls spDBMetricPaymentPeriod, a procedure the summary never calls.
        /// </summary>
        private void getPaymentPeriod(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricPaymentPeriod"), "list");

        }
        private void getSalaryLoad(ASObject settings)
        {

            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricSalaryLoad"), "list");

        }
        private void getBillableEfficiency(ASObject settings)
        {
            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@LaborBudgetKey", u.OverrideBlank(settings["LaborBudgetKey"], (long)0));
            db.AddParameter("@NbrPeriods", u.OverrideBlank(settings["numberOfPeriods"], (long)12));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricBillableEfficiency"), "list");

        }

        public ASObject getDBMetricCollectionPeriodDetail(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("acct_metrics"))
                return setResponseAccessDenied();

            ASObject settings = (ASObject)parms["settings"];

            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            // FromDate passes through u.DBDateValue before it is added, and settings must be an
            // ASObject here too, since it is indexed twice.
            db.AddParameter("@FromDate", u.DBDateValue(settings["FromDate"]));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricCollectionPeriodDetail"), "list");

            return setResponse();
        }

        /// <summary>
        /// Follows exactly the same steps as getDBMetricCollectionPeriodDetail apart from the
        /// procedure name, so parameter changes made to one need matching changes in the other.
        /// </summary>
        public ASObject getDBMetricPaymentPeriodDetail(ASObject request)
        {
            if (!initRequest(request))
                return response;

            if (!hasRight("acct_metrics"))
                return setResponseAccessDenied();

            ASObject settings = (ASObject)parms["settings"];

            db.RemoveParameters(false);
            db.AddParameter("@CompanyKey", companyKey);
            db.AddParameter("@FromDate", u.DBDateValue(settings["FromDate"]));
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(settings["GLCompanyKey"], (long)0));
            db.AddParameter("@UserKey", userKey);

            addTable(db.ExecuteDataTable("spDBMetricPaymentPeriodDetail"), "list");

            return setResponse();
        }

    }
}
