/*
 * Imports company settings rows, each received as an array of ASObject rows in the tables
 * collection, into the database, with one loader per source table. Each loader walks its array and
 * turns every row's fields into stored-procedure parameters on the shared d helper, or into
 * arguments of an Insert* method. It then appends a success or error line to msbStatus.
 * LoadReports records each new report identity so that report security rows can point at the new
 * keys. UpdateLayoutItems writes a single layout element and reports failures through appendError.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using System.Web;
using GALTEVIO;
using GALTEVIO.Framework;
using System.Drawing;
using System.Net.Mail;

namespace MELVOTRO.Modules.Admin
{
    public partial class LoadSettings : RemoteObjectHandler
    {
        /// <summary>
        /// Writes one layout element of the report identified by reportKey through
        /// sptLayoutItemsUpdate. A failure is logged and not rethrown, so a caller looping over
        /// elements goes on to the next one.
        /// </summary>
        protected void UpdateLayoutItems(long reportKey, ref ASObject item, bool includeCustomFields)
        {
            // ImageData may be missing, so it goes through u.OverrideBlank with an empty-string
            // default before any string methods are called on it.
            string imageText = u.OverrideBlank(item["ImageData"], "");
            // Keeps only the text after the last comma, so a value such as
            // "data:image/png;base64,AAAA" is decoded from "AAAA". Without a comma, LastIndexOf
            // gives -1, the start index becomes 0 and the whole string is decoded. Decoding runs
            // before the try and before the custom-field check, so a format error here reaches the
            // caller and not appendError.
            byte[] imageBytes = System.Convert.FromBase64String(u.OverrideBlank(imageText.Substring(imageText.LastIndexOf(",") + 1), ""));

            // Everything from here on is guarded, so a bad value in any one field ends only this
            // element's write.
            try
            {
                // When custom fields are excluded, items whose Text starts with "CF_" or "@CF_"
                // are skipped without a log entry. A null Text is treated as empty, so the item
                // is kept.
                if (!includeCustomFields &&
                    (Convert.ToString(item["Text"]).StartsWith("CF_")
                        || Convert.ToString(item["Text"]).StartsWith("@CF_")))
                {
                    // Returning here happens before RemoveParameters, so d's parameter list is
                    // left as the previous call set it.
                    return;
                }

                // d is shared by every loader in this class, so parameters from the last procedure
                // call must be cleared before this element's set is added.
                d.RemoveParameters();
                // reportKey comes from the caller and is not read from the item, so every element
                // written in one call belongs to the same report.
                d.AddParameter("@LayoutReportKey", reportKey);
                d.AddParameter("@ElementID", u.DBValue(item["ElementID"]));
                d.AddParameter("@ParentID", u.DBValue(item["ParentID"]));
                d.AddParameter("@ReportTag", u.DBValue(item["ReportTag"]));
                d.AddParameter("@Type", u.DBValue(item["Type"]));
                d.AddParameter("@Name", u.DBValue(item["Name"]));
                d.AddParameter("@BackColor", u.DBValue(item["BackColor"]));
                d.AddParameter("@BorderColor", u.DBValue(item["BorderColor"]));
                d.AddParameter("@BorderStyle", u.DBValue(item["BorderStyle"]));
                d.AddParameter("@BorderLeft", u.DBBoolValue(item["BorderLeft"]));
                d.AddParameter("@BorderRight", u.DBBoolValue(item["BorderRight"]));
                d.AddParameter("@BorderTop", u.DBBoolValue(item["BorderTop"]));
                d.AddParameter("@BorderBottom", u.DBBoolValue(item["BorderBottom"]));
                d.AddParameter("@BorderThickness", u.DBValue(item["BorderThickness"]));
                d.AddParameter("@Shadow", u.DBBoolValue(item["Shadow"]));
                d.AddParameter("@X", u.DBValue(item["X"]));
                d.AddParameter("@Y", u.DBValue(item["Y"]));
                d.AddParameter("@Height", u.DBValue(item["Height"]));
                d.AddParameter("@Width", u.DBValue(item["Width"]));
                d.AddParameter("@Text", u.DBValue(item["Text"]));
                d.AddParameter("@ForeColor", u.DBValue(item["ForeColor"]));
                d.AddParameter("@FontFamily", u.DBValue(item["FontFamily"]));
                d.AddParameter("@FontSize", u.DBValue(item["FontSize"]));
                d.AddParameter("@FontItalic", u.DBBoolValue(item["FontItalic"]));
                d.AddParameter("@FontBold", u.DBBoolValue(item["FontBold"]));
                d.AddParameter("@FontUnderline", u.DBBoolValue(item["FontUnderline"]));
                d.AddParameter("@TextAlign", u.DBValue(item["TextAlign"]));
                d.AddParameter("@LineColor", u.DBValue(item["LineColor"]));
                d.AddParameter("@LineStyle", u.DBValue(item["LineStyle"]));
                d.AddParameter("@LineWeight", u.DBValue(item["LineWeight"]));
                d.AddParameter("@X1", u.DBValue(item["X1"]));
                d.AddParameter("@Y1", u.DBValue(item["Y1"]));
                d.AddParameter("@X2", u.DBValue(item["X2"]));
                d.AddParameter("@Y2", u.DBValue(item["Y2"]));
                d.AddParameter("@CornerRadius", u.DBValue(item["CornerRadius"]));
                // ShapeType goes through u.OverrideBlank with no default argument, unlike the
                // neighbouring fields that use DBValue.
                d.AddParameter("@ShapeType", u.OverrideBlank(item["ShapeType"]));
                // The decoded bytes are sent as SqlDbType.Image. When ImageData is empty,
                // FromBase64String("") produces a zero-length array, which is sent in place of a
                // null.
                d.AddParameter("@ImageData", SqlDbType.Image, imageBytes);
                d.AddParameter("@ImageAlignment", u.DBValue(item["ImageAlignment"]));
                d.AddParameter("@ImageMode", u.DBValue(item["ImageMode"]));
                d.AddParameter("@DataField", u.DBValue(item["DataField"]));
                d.AddParameter("@ConfigData", u.DBValue(item["ConfigData"]));
                d.AddParameter("@WordWrap", u.DBBoolValue(item["WordWrap"]));
                d.AddParameter("@CanGrow", u.DBBoolValue(item["CanGrow"]));
                d.AddParameter("@CanShrink", u.DBBoolValue(item["CanShrink"]));
                d.AddParameter("@DataType", u.DBValue(item["DataType"]));
                // DecimalPlaces and SuppressZeroRow below are given 0 as their default, and are
                // not passed through DBValue.
                d.AddParameter("@DecimalPlaces", u.OverrideBlank(item["DecimalPlaces"], 0));
                d.AddParameter("@ShowCurrencySymbol", u.DBBoolValue(item["ShowCurrencySymbol"]));
                d.AddParameter("@SuppressZeroRow", u.OverrideBlank(item["SuppressZeroRow"], 0));
                // All parameters above must be in place before this call, since the procedure
                // receives exactly the set built since RemoveParameters.
                d.ExecNonQuery("sptLayoutItemsUpdate");
            }
            catch (Exception ex)
            {
                // The message is tagged "row" with empty context strings. Only ex.Message is kept,
                // not the failing field or ElementID.
                appendError(ex.Message, "row", "", "");
            }
        }

        /// <summary>
        /// Copies each WorkType row into InsertWorkType as three strings, with missing fields given
        /// an empty-string default.
        /// </summary>
        protected void LoadBillingItems()
        {
            // The cast sits outside the try. A non-array entry throws to the caller, while a null
            // entry passes the cast and fails in the foreach, where the catch reports it.
            Array billingItems = ((Array)tables["WorkType"]);

            try
            {
                foreach (ASObject billingItem in billingItems)
                {
                    // Rows are written one at a time. If one throws, the rows before it stay
                    // written and the rest of the table is skipped.
                    InsertWorkType(
                        u.OverrideNull(billingItem["WorkTypeID"], ""),
                        u.OverrideNull(billingItem["WorkTypeName"], ""),
                        u.OverrideNull(billingItem["AccountNumber"], "")
                    );
                }
                // The success line is added only after every row went through, and the "<br>"
                // prefix keeps each status entry on its own line.
                msbStatus.Append("<br>Loaded Billing Items");
            }
            catch (Exception ex)
            {
                // A single error line replaces the success line. It carries the exception text but
                // not which row failed.
                msbStatus.Append("<br>Billing Items Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Copies each Service row into InsertService: code, name, cost, five hourly rates, work
        /// type, account and class.
        /// </summary>
        protected void LoadServices()
        {
            Array services = ((Array)tables["Service"]);

            try
            {
                foreach (ASObject service in services)
                {
                    // The five hourly rates and the cost are cast to decimal after u.OverrideNull,
                    // with a double 0D default for missing values.
                    InsertService(
                        u.OverrideNull(service["Code"], ""),
                        u.OverrideNull(service["Name"], ""),
                        (decimal)u.OverrideNull(service["HourlyCost"], 0D),
                        (decimal)u.OverrideNull(service["HourlyRate1"], 0D),
                        (decimal)u.OverrideNull(service["HourlyRate2"], 0D),
                        (decimal)u.OverrideNull(service["HourlyRate3"], 0D),
                        (decimal)u.OverrideNull(service["HourlyRate4"], 0D),
                        (decimal)u.OverrideNull(service["HourlyRate5"], 0D),
                        u.OverrideNull(service["WorkTypeID"], ""),
                        u.OverrideNull(service["AccountNumber"], ""),
                        u.OverrideNull(service["ClassID"], "")
                    );
                }
                msbStatus.Append("<br>Loaded Services");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Services Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Writes each Graphs row through spLoadGraphs, tagging it with this instance's companyKey
        /// and userKey.
        /// </summary>
        protected void LoadGraphs()
        {
            Array graphs = ((Array)tables["Graphs"]);

            try
            {
                foreach (ASObject graph in graphs)
                {
                    // Clears parameters left by the previous graph or by an earlier loader,
                    // because d is reused for every call.
                    d.RemoveParameters();
                    // Numeric layout fields (ViewKey, XPos, YPos, Width, Height, MaxItemCount) get
                    // 0 when blank. ReportHeading1Align gets 1.
                    d.AddParameter("@ViewKey", u.OverrideBlank(graph["ViewKey"], 0));
                    d.AddParameter("@Name", u.DBValue(graph["Name"]));
                    d.AddParameter("@FieldDefinition", u.DBValue(graph["FieldDefinition"]));
                    d.AddParameter("@ConditionDefinition", u.DBValue(graph["ConditionDefinition"]));
                    d.AddParameter("@ReportHeading1", u.DBValue(graph["ReportHeading1"]));
                    d.AddParameter("@ReportHeading1Align", u.OverrideBlank(graph["ReportHeading1Align"], 1));
                    d.AddParameter("@ReportID", u.DBValue(graph["ReportID"]));
                    d.AddParameter("@Description", u.DBValue(graph["Description"]));
                    d.AddParameter("@XPos", u.OverrideBlank(graph["XPos"], 0));
                    d.AddParameter("@YPos", u.OverrideBlank(graph["YPos"], 0));
                    d.AddParameter("@Width", u.OverrideBlank(graph["Width"], 0));
                    d.AddParameter("@Height", u.OverrideBlank(graph["Height"], 0));
                    d.AddParameter("@DisplayType", u.DBValue(graph["DisplayType"]));
                    d.AddParameter("@TabName", u.DBValue(graph["TabName"]));
                    d.AddParameter("@XAxisLabel", u.DBValue(graph["XAxisLabel"]));
                    d.AddParameter("@YAxisLabel", u.DBValue(graph["YAxisLabel"]));
                    d.AddParameter("@MaxItemCount", u.OverrideBlank(graph["MaxItemCount"], 0));
                    // The two data targets are added through AddParameterDec with a 0D default,
                    // unlike the integer fields around them.
                    d.AddParameterDec("@DataTargetUpper", u.OverrideBlank(graph["DataTargetUpper"], 0D));
                    d.AddParameterDec("@DataTargetLower", u.OverrideBlank(graph["DataTargetLower"], 0D));
                    // Company and user come from the instance and not the row, so graphs are
                    // loaded under the importing company and user.
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@UserKey", userKey);
                    // Each graph is a separate procedure call. An exception stops the loop with
                    // the earlier graphs already written.
                    d.ExecNonQuery("spLoadGraphs");
                }

                msbStatus.Append("<br>Loaded Graphs");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Graph Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Loads reports and then their security groups. Source report keys are translated to the
        /// identities the database assigns, so both tables must arrive together.
        /// </summary>
        protected void LoadReports()
        {
            Array reports = ((Array)tables["Reports"]);
            Array reportSecurities = ((Array)tables["ReportSecurity"]);
            // Maps each source ReportKey to the identity returned by sptReportListingInsert. For
            // example, a report with source key 7 that is inserted as 120 gives reportKeymap[7] =
            // 120.
            ASObject reportKeymap = new ASObject();

            try
            {
                // This loop must finish before the security loop below, because security rows look
                // up their report in reportKeymap.
                foreach (ASObject report in reports)
                {
                    d.RemoveParameters();
                    d.AddParameter("@Name", u.DBValue(report["Name"]));
                    d.AddParameter("@ReportType", u.OverrideBlank(report["ReportType"], 1));
                    d.AddParameter("@FieldDefinition", u.DBValue(report["FieldDefinition"]));
                    d.AddParameter("@Private", u.OverrideBlank(report["Private"], 0));
                    d.AddParameter("@UserKey", userKey);
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@ViewKey", u.OverrideBlank(report["ViewKey"], 0));
                    d.AddParameter("@ReportHeading1", u.DBValue(report["ReportHeading1"]));
                    d.AddParameter("@ReportHeading1Align", u.OverrideBlank(report["ReportHeading1Align"], 1));
                    d.AddParameter("@ReportHeading2", u.DBValue(report["ReportHeading2"]));
                    d.AddParameter("@ReportHeading2Align", u.OverrideBlank(report["ReportHeading2Align"], 1));
                    d.AddParameter("@Orientation", u.OverrideBlank(report["Orientation"], 1));
                    d.AddParameter("@ReportID", u.DBValue(report["ReportID"]));
                    d.AddParameter("@GroupByDefinition", u.DBValue(report["GroupByDefinition"]));
                    d.AddParameter("@ConditionDefinition", u.DBValue(report["ConditionDefinition"]));
                    d.AddParameter("@LockedColumns", u.OverrideBlank(report["LockedColumns"], 0));
                    // DefaultReportKey is passed on as given, with a 0L default, and is not
                    // translated through reportKeymap.
                    d.AddParameter("@DefaultReportKey", u.DBValue(report["DefaultReportKey"], 0L));
                    d.AddParameter("@AutoExpandGroups", u.OverrideBlank(report["AutoExpandGroups"], 0));
                    d.AddParameter("@Deleted", u.OverrideBlank(report["Deleted"], 0));
                    d.AddParameter("@ReportFilter", u.DBValue(report["ReportFilter"]));
                    d.AddParameter("@GroupBy", u.OverrideBlank(report["GroupBy"], 0));
                    d.AddParameter("@ShowConditions", u.OverrideBlank(report["ShowConditions"], 0));
                    // The source group key (0L when null) is looked up in reportGroupKeymap, and a
                    // key with no entry there is written as 0. So reportGroupKeymap has to be
                    // filled before this method runs for group links to carry over.
                    d.AddParameter("@ReportGroupKey", u.OverrideBlank(reportGroupKeymap[u.OverrideNull(report["ReportGroupKey"], 0L)], 0));
                    // Registers the output parameter that receives the new report's identity;
                    // GetIdentity reads it after the insert.
                    d.AddIdentity("@oIdentity");
                    d.ExecNonQuery("sptReportListingInsert");
                    // Stores the new identity under the row's source ReportKey. A duplicate source
                    // key overwrites the earlier entry, so security rows would point at the later
                    // report.
                    reportKeymap[report["ReportKey"]] = d.GetIdentity("@oIdentity");
                }

                // Each security row names a source ReportKey and a group name, and is written
                // against the new report key.
                foreach (ASObject reportSecurity in reportSecurities)
                {
                    d.RemoveParameters();
                    d.AddParameter("@CompanyKey", companyKey);
                    // A ReportKey with no entry in reportKeymap is sent as 0. Continuing the
                    // example above, a row with ReportKey 7 is written with 120.
                    d.AddParameter("@ReportKey", u.OverrideBlank(reportKeymap[reportSecurity["ReportKey"]], 0));
                    d.AddParameter("@GroupName", u.DBValue(reportSecurity["GroupName"]));
                    // Both loops share one try, so a failure while inserting any report also skips
                    // every security row.
                    d.ExecNonQuery("spRptSecurityGroupInsertByName");
                }

                msbStatus.Append("<br>Loaded Reports and Views");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Reports Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Sends each TimeOptions row's six settings to InsertTimeOptions as integers, with 0 for
        /// missing values.
        /// </summary>
        protected void LoadTimeOptions()
        {
            Array timeOptions = ((Array)tables["TimeOptions"]);

            try
            {
                foreach (ASObject timeOption in timeOptions)
                {
                    // Each value is cast to int after u.OverrideNull with an int 0 default. The
                    // argument order must match InsertTimeOptions' parameter order, since all six
                    // are plain ints.
                    InsertTimeOptions(
                         (int)u.OverrideNull(timeOption["ShowServicesOnGrid"], 0),
                         (int)u.OverrideNull(timeOption["ReqProjectOnTime"], 0),
                         (int)u.OverrideNull(timeOption["ReqServiceOnTime"], 0),
                         (int)u.OverrideNull(timeOption["TimeSheetPeriod"], 0),
                         (int)u.OverrideNull(timeOption["StartTimeOn"], 0),
                         (int)u.OverrideNull(timeOption["AllowOverlap"], 0)
                     );
                }
                msbStatus.Append("<br>Loaded Time Options");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Time Options Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Loads the Item table through InsertItem. Unit cost, rate and quantity on hand are cast
        /// to decimal with a long 0L default.
        /// </summary>
        protected void LoadPurchaseItems()
        {
            Array items = ((Array)tables["Item"]);

            try
            {
                foreach (ASObject item in items)
                {
                    // The same eleven-argument mapping is repeated in the expense-receipt and
                    // media loaders below, so a change to InsertItem's signature touches all
                    // three.
                    InsertItem(
                        u.OverrideNull(item["ItemID"], ""),
                        u.OverrideNull(item["ItemType"], ""),
                        u.OverrideNull(item["ItemName"], ""),
                        (decimal)u.OverrideNull(item["UnitCost"], 0L),
                        (decimal)u.OverrideNull(item["UnitRate"], 0L),
                        u.OverrideNull(item["UnitDescription"], ""),
                        u.OverrideNull(item["WorkTypeID"], ""),
                        u.OverrideNull(item["AccountNumber"], ""),
                        (decimal)u.OverrideNull(item["QuantityOnHand"], 0L),
                        u.OverrideNull(item["SalesAccountNumber"], ""),
                        u.OverrideNull(item["ClassID"], "")
                    );
                }
                msbStatus.Append("<br>Loaded Purchase Items");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Purchase Items Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Reads the ExpenseReceiptItem table with the same field mapping as the purchase items,
        /// sending each row to InsertItem.
        /// </summary>
        protected void LoadExpenseReceiptItems()
        {
            Array items = ((Array)tables["ExpenseReceiptItem"]);

            try
            {
                foreach (ASObject item in items)
                {
                    InsertItem(
                        u.OverrideNull(item["ItemID"], ""),
                        u.OverrideNull(item["ItemType"], ""),
                        u.OverrideNull(item["ItemName"], ""),
                        (decimal)u.OverrideNull(item["UnitCost"], 0L),
                        (decimal)u.OverrideNull(item["UnitRate"], 0L),
                        u.OverrideNull(item["UnitDescription"], ""),
                        u.OverrideNull(item["WorkTypeID"], ""),
                        u.OverrideNull(item["AccountNumber"], ""),
                        (decimal)u.OverrideNull(item["QuantityOnHand"], 0L),
                        u.OverrideNull(item["SalesAccountNumber"], ""),
                        u.OverrideNull(item["ClassID"], "")
                    );
                }
                // The status line reports these rows as "Expense Types", while the source table is
                // ExpenseReceiptItem.
                msbStatus.Append("<br>Loaded Expense Types");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Expense Types Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Loads the MediaItem table with the same InsertItem mapping and reports under "Media
        /// Items".
        /// </summary>
        protected void LoadMediaItems()
        {
            Array items = ((Array)tables["MediaItem"]);

            try
            {
                foreach (ASObject item in items)
                {
                    InsertItem(
                        u.OverrideNull(item["ItemID"], ""),
                        u.OverrideNull(item["ItemType"], ""),
                        u.OverrideNull(item["ItemName"], ""),
                        (decimal)u.OverrideNull(item["UnitCost"], 0L),
                        (decimal)u.OverrideNull(item["UnitRate"], 0L),
                        u.OverrideNull(item["UnitDescription"], ""),
                        u.OverrideNull(item["WorkTypeID"], ""),
                        u.OverrideNull(item["AccountNumber"], ""),
                        (decimal)u.OverrideNull(item["QuantityOnHand"], 0L),
                        u.OverrideNull(item["SalesAccountNumber"], ""),
                        u.OverrideNull(item["ClassID"], "")
                    );
                }
                msbStatus.Append("<br>Loaded Media Items");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Media Items Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Sends each MediaMarket row's ID, name, rank and kind to InsertMediaMarket.
        /// </summary>
        protected void LoadMediaMarkets()
        {
            Array items = ((Array)tables["MediaMarket"]);

            try
            {
                foreach (ASObject item in items)
                {
                    // Rank and POKind are cast to int with 0 for missing values, and ID and name
                    // get empty-string defaults.
                    InsertMediaMarket(
                        u.OverrideNull(item["MarketID"], ""),
                        u.OverrideNull(item["MarketName"], ""),
                        (int)u.OverrideNull(item["Rank"], 0),
                        (int)u.OverrideNull(item["POKind"], 0)
                    );
                }
                msbStatus.Append("<br>Loaded Media Markets");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Media Markets Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Only each row's Name is taken from the ProjectType table.
        /// </summary>
        protected void LoadProjectTypes()
        {
            Array items = ((Array)tables["ProjectType"]);

            try
            {
                foreach (ASObject item in items)
                {
                    // The eight remaining arguments are passed as empty strings. Name goes through
                    // u.OverrideNull with no default argument, unlike the other loaders.
                    InsertProjectType(
                        u.OverrideNull(item["Name"]),
                        "",
                        "",
                        "",
                        "",
                        "",
                        "",
                        "",
                        ""
                    );
                }
                msbStatus.Append("<br>Loaded Project Types");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Project Types Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Passes each whole TaskPriority row to InsertTaskPriority, so which fields are read, and
        /// their defaults, is decided there and not here.
        /// </summary>
        protected void LoadTaskPriorities()
        {
            Array items = ((Array)tables["TaskPriority"]);

            try
            {
                foreach (ASObject item in items)
                {
                    InsertTaskPriority(
                        item
                    );
                }
                msbStatus.Append("<br>Loaded Task Priorities");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Task Priority Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Sends each WriteOffReason row's name and description to InsertWriteOffReason, with
        /// empty-string defaults.
        /// </summary>
        protected void LoadWriteOffReasons()
        {
            Array items = ((Array)tables["WriteOffReason"]);

            try
            {
                foreach (ASObject item in items)
                {
                    InsertWriteOffReason(
                        u.OverrideNull(item["ReasonName"], ""),
                        u.OverrideNull(item["Description"], "")
                    );
                }
                msbStatus.Append("<br>Loaded Write Off Reasons");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Write Off Reasons Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Loads BillingStatusCode rows through InsertBillingStatusCode as three strings.
        /// </summary>
        protected void LoadBillingStatusCodes()
        {
            Array items = ((Array)tables["BillingStatusCode"]);

            try
            {
                foreach (ASObject item in items)
                {
                    // DisplayOrder is converted to text with ToString, so a missing value arrives
                    // as "0" and not as an empty string.
                    InsertBillingStatusCode(
                        u.OverrideNull(item["ProjectBillingStatusID"], ""),
                        u.OverrideNull(item["ProjectBillingStatus"], ""),
                        u.OverrideNull(item["DisplayOrder"], 0).ToString()
                    );
                }
                msbStatus.Append("<br>Loaded Billing Status Codes");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Billing Status Codes Error: " + ex.Message);
            }
        }

        /// <summary>
        /// Sends each SalesTaxRate row's ID, name, description, payee, payable account and rate to
        /// InsertSalesTaxRate.
        /// </summary>
        protected void LoadSalesTaxRates()
        {
            Array items = ((Array)tables["SalesTaxRate"]);

            try
            {
                foreach (ASObject item in items)
                {
                    // TaxRate is the only numeric argument. It is cast to decimal after
                    // u.OverrideNull with a long 0L default.
                    InsertSalesTaxRate(
                        u.OverrideNull(item["SalesTaxID"], ""),
                        u.OverrideNull(item["SalesTaxName"], ""),
                        u.OverrideNull(item["Description"], ""),
                        u.OverrideNull(item["PayTo"], ""),
                        u.OverrideNull(item["PayableAccountNumber"], ""),
                        (decimal)u.OverrideNull(item["TaxRate"], 0L)
                    );
                }
                msbStatus.Append("<br>Loaded Sales Tax Rates");
            }
            catch (Exception ex)
            {
                // This error line carries a space after "<br>", unlike the other loaders'
                // messages.
                msbStatus.Append("<br> Sales Tax Rates Error: " + ex.Message);
            }
        }
    }
}
