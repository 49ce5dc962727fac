/*
 * Copies a company's default settings from arrays of ASObject rows, held in `tables` under names
 * such as "Layout" and "LayoutReport", into the database through stored procedures, scoped by
 * `companyKey`. Most Load methods walk one table, hand each row to an Insert or Update helper, and
 * append a success or error line to msbStatus. An exception ends that table's loop, but rows
 * written before it stay written. Layout reports run in stages: each report row is inserted to
 * obtain a new key, then rows from the section and item tables whose LayoutReportKey equals the
 * report's old key are written under the new key. Every helper first calls
 * d.RemoveParameters(false) because all calls share one parameter list on `d`.
 */
using System;
using System.Data;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin
{
    public partial class LoadSettings : RemoteObjectHandler
    {
        /// <summary>
        /// Adds a named check format for the company only when the "sptCheckFormatGetByName" lookup
        /// returns no rows, so rerunning the load never duplicates a format and never changes an
        /// existing one. Each argument maps one-to-one onto an insert parameter with an explicit
        /// SQL type: "Show" flags as TinyInt, positions and widths as Decimal with the trailing 9
        /// and 3 arguments, and names and fonts as VarChar with a fixed size of 60 or 100.
        /// </summary>
        protected void InsertCheckFormat(
            string msFormatName,
            int miPaymentDateShow,
            double mdPaymentDateX,
            double mdPaymentDateY,
            double mdPayToNameX,
            double mdPayToNameY,
            double mdPayToNameWidth,
            double mdAmountX,
            double mdAmountY,
            double mdAmountWidth,
            double mdAmountWordsX,
            double mdAmountWordsY,
            double mdAmountWordsWidth,
            int miAddressShow,
            double mdAddressX,
            double mdAddressY,
            double mdAddressWidth,
            int miMemoShow,
            double mdMemoX,
            double mdMemoY,
            double mdMemoWidth,
            int miShowDetail1,
            double mdDetail1X,
            double mdDetail1Y,
            double mdStub1Y,
            double mdStub2Y,
            int miShowDetail2,
            double mdDetail2X,
            double mdDetail2Y,
            double mdGridHeight,
            int miShowHeader,
            string msColName1,
            double mdColWidth1,
            string msColName2,
            double mdColWidth2,
            string msColName3,
            double mdColWidth3,
            string msColName4,
            double mdColWidth4,
            string msColName5,
            double mdColWidth5,
            string msColName6,
            double mdColWidth6,
            string msColName7,
            double mdColWidth7,
            string msColName8,
            double mdColWidth8,
            int miDetPayToShow,
            double mdDetPayToX,
            double mdDetPayToY,
            double mdDetPayToWidth,
            int miDetPaymentDateShow,
            double mdDetPaymentDateX,
            double mdDetPaymentDateY,
            double mdDetPaymentWidth,
            int miDetCheckNumShow,
            double mdDetCheckNumX,
            double mdDetCheckNumY,
            double mdDetCheckNumWidth,
            int miDetMemoShow,
            double mdDetMemoX,
            double mdDetMemoY,
            double mdDetMemoWidth,
            int miDetCheckAmtShow,
            double mdDetCheckAmtX,
            double mdDetCheckAmtY,
            double mdDetCheckAmtWidth,
            string msFontName,
            int mlFontSize,
            int miShowCurrencySymbol,
            string msPaymentDateFormat,
            int miShowDateFormat)
        {
            DataTable ldt;

            // Clears whatever the previous call left on the shared `d`; otherwise the lookup would
            // also send those stale parameters.
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@FormatName", u.OverrideBlank(msFormatName, ""));
            // Only the row count of this result is used; its column values are never read.
            ldt = d.ExecuteDataTable("sptCheckFormatGetByName");

            // A row means the format name already exists for this company, so the whole insert is
            // skipped and no status or error is reported.
            if (ldt.Rows.Count == 0)
            {
                // The lookup's two parameters must be dropped before the insert list is built, or
                // @CompanyKey and @FormatName would be added twice.
                d.RemoveParameters(false);

                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
                d.AddParameter("@FormatName", SqlDbType.VarChar, 100, u.DBValue(msFormatName));
                d.AddParameter("@PaymentDateShow", SqlDbType.TinyInt, 16, u.DBValue(miPaymentDateShow));
                d.AddParameter("@PaymentDateX", SqlDbType.Decimal, 16, u.DBValue(mdPaymentDateX), 9, 3);
                d.AddParameter("@PaymentDateY", SqlDbType.Decimal, 16, u.DBValue(mdPaymentDateY), 9, 3);
                d.AddParameter("@PayToNameX", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameX), 9, 3);
                d.AddParameter("@PayToNameY", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameY), 9, 3);
                d.AddParameter("@PayToNameWidth", SqlDbType.Decimal, 16, u.DBValue(mdPayToNameWidth), 9, 3);
                d.AddParameter("@AmountX", SqlDbType.Decimal, 16, u.DBValue(mdAmountX), 9, 3);
                d.AddParameter("@AmountY", SqlDbType.Decimal, 16, u.DBValue(mdAmountY), 9, 3);
                d.AddParameter("@AmountWidth", SqlDbType.Decimal, 16, u.DBValue(mdAmountWidth), 9, 3);
                d.AddParameter("@AmountWordsX", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsX), 9, 3);
                d.AddParameter("@AmountWordsY", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsY), 9, 3);
                d.AddParameter("@AmountWordsWidth", SqlDbType.Decimal, 16, u.DBValue(mdAmountWordsWidth), 9, 3);
                d.AddParameter("@AddressShow", SqlDbType.TinyInt, 16, u.DBValue(miAddressShow));
                d.AddParameter("@AddressX", SqlDbType.Decimal, 16, u.DBValue(mdAddressX), 9, 3);
                d.AddParameter("@AddressY", SqlDbType.Decimal, 16, u.DBValue(mdAddressY), 9, 3);
                d.AddParameter("@AddressWidth", SqlDbType.Decimal, 16, u.DBValue(mdAddressWidth), 9, 3);
                d.AddParameter("@MemoShow", SqlDbType.TinyInt, 16, u.DBValue(miMemoShow));
                d.AddParameter("@MemoX", SqlDbType.Decimal, 16, u.DBValue(mdMemoX), 9, 3);
                d.AddParameter("@MemoY", SqlDbType.Decimal, 16, u.DBValue(mdMemoY), 9, 3);
                d.AddParameter("@MemoWidth", SqlDbType.Decimal, 16, u.DBValue(mdMemoWidth), 9, 3);
                d.AddParameter("@ShowDetail1", SqlDbType.TinyInt, 16, u.DBValue(miShowDetail1));
                d.AddParameter("@Detail1X", SqlDbType.Decimal, 16, u.DBValue(mdDetail1X), 9, 3);
                d.AddParameter("@Detail1Y", SqlDbType.Decimal, 16, u.DBValue(mdDetail1Y), 9, 3);
                d.AddParameter("@Stub1Y", SqlDbType.Decimal, 16, u.DBValue(mdStub1Y), 9, 3);
                d.AddParameter("@Stub2Y", SqlDbType.Decimal, 16, u.DBValue(mdStub2Y), 9, 3);
                d.AddParameter("@ShowDetail2", SqlDbType.TinyInt, 16, u.DBValue(miShowDetail2));
                d.AddParameter("@Detail2X", SqlDbType.Decimal, 16, u.DBValue(mdDetail2X), 9, 3);
                d.AddParameter("@Detail2Y", SqlDbType.Decimal, 16, u.DBValue(mdDetail2Y), 9, 3);
                d.AddParameter("@GridHeight", SqlDbType.Decimal, 16, u.DBValue(mdGridHeight), 9, 3);
                d.AddParameter("@ShowHeader", SqlDbType.TinyInt, 16, u.DBValue(miShowHeader), 9, 3);
                d.AddParameter("@ColName1", SqlDbType.VarChar, 60, u.DBValue(msColName1));
                d.AddParameter("@ColWidth1", SqlDbType.Decimal, 16, u.DBValue(mdColWidth1), 9, 3);
                d.AddParameter("@ColName2", SqlDbType.VarChar, 60, u.DBValue(msColName2));
                d.AddParameter("@ColWidth2", SqlDbType.Decimal, 16, u.DBValue(mdColWidth2), 9, 3);
                d.AddParameter("@ColName3", SqlDbType.VarChar, 60, u.DBValue(msColName3));
                d.AddParameter("@ColWidth3", SqlDbType.Decimal, 16, u.DBValue(mdColWidth3), 9, 3);
                d.AddParameter("@ColName4", SqlDbType.VarChar, 60, u.DBValue(msColName4));
                d.AddParameter("@ColWidth4", SqlDbType.Decimal, 16, u.DBValue(mdColWidth4), 9, 3);
                d.AddParameter("@ColName5", SqlDbType.VarChar, 60, u.DBValue(msColName5));
                d.AddParameter("@ColWidth5", SqlDbType.Decimal, 16, u.DBValue(mdColWidth5), 9, 3);
                d.AddParameter("@ColName6", SqlDbType.VarChar, 60, u.DBValue(msColName6));
                d.AddParameter("@ColWidth6", SqlDbType.Decimal, 16, u.DBValue(mdColWidth6), 9, 3);
                d.AddParameter("@ColName7", SqlDbType.VarChar, 60, u.DBValue(msColName7));
                d.AddParameter("@ColWidth7", SqlDbType.Decimal, 16, u.DBValue(mdColWidth7), 9, 3);
                d.AddParameter("@ColName8", SqlDbType.VarChar, 60, u.DBValue(msColName8));
                d.AddParameter("@ColWidth8", SqlDbType.Decimal, 16, u.DBValue(mdColWidth8), 9, 3);
                d.AddParameter("@DetPayToShow", SqlDbType.TinyInt, 16, u.DBValue(miDetPayToShow));
                d.AddParameter("@DetPayToX", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToX), 9, 3);
                d.AddParameter("@DetPayToY", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToY), 9, 3);
                d.AddParameter("@DetPayToWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetPayToWidth), 9, 3);
                d.AddParameter("@DetPaymentDateShow", SqlDbType.TinyInt, 16, u.DBValue(miDetPaymentDateShow));
                d.AddParameter("@DetPaymentDateX", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentDateX), 9, 3);
                d.AddParameter("@DetPaymentDateY", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentDateY), 9, 3);
                d.AddParameter("@DetPaymentWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetPaymentWidth), 9, 3);
                d.AddParameter("@DetCheckNumShow", SqlDbType.TinyInt, 16, u.DBValue(miDetCheckNumShow));
                d.AddParameter("@DetCheckNumX", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumX), 9, 3);
                d.AddParameter("@DetCheckNumY", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumY), 9, 3);
                d.AddParameter("@DetCheckNumWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckNumWidth), 9, 3);
                d.AddParameter("@DetMemoShow", SqlDbType.TinyInt, 16, u.DBValue(miDetMemoShow));
                d.AddParameter("@DetMemoX", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoX), 9, 3);
                d.AddParameter("@DetMemoY", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoY), 9, 3);
                d.AddParameter("@DetMemoWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetMemoWidth), 9, 3);
                d.AddParameter("@DetCheckAmtShow", SqlDbType.TinyInt, 16, u.DBValue(miDetCheckAmtShow));
                d.AddParameter("@DetCheckAmtX", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtX), 9, 3);
                d.AddParameter("@DetCheckAmtY", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtY), 9, 3);
                d.AddParameter("@DetCheckAmtWidth", SqlDbType.Decimal, 16, u.DBValue(mdDetCheckAmtWidth), 9, 3);
                d.AddParameter("@FontName", SqlDbType.VarChar, 100, u.DBValue(msFontName));
                d.AddParameter("@FontSize", SqlDbType.Int, 16, u.DBValue(mlFontSize));
                d.AddParameter("@ShowCurrencySymbol", SqlDbType.TinyInt, 16, miShowCurrencySymbol);
                d.AddParameter("@PaymentDateFormat", SqlDbType.VarChar, 100, u.DBValue(msPaymentDateFormat));
                d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output);
                d.AddParameter("@ShowDateFormat", SqlDbType.TinyInt, 16, miShowDateFormat);
                d.ExecNonQuery("sptCheckFormatInsert");

            }
        }

        /// <summary>
        /// Inserts every media revision reason from tables["MediaRevisionReason"]. If that entry is
        /// absent the cast yields null, the foreach throws NullReferenceException, and the catch
        /// records it as a status error instead of letting it escape.
        /// </summary>
        protected void LoadMediaRevisionReasons()
        {
            ASObject aso;
            Array revReasons = (Array)tables["MediaRevisionReason"];
            try
            {
                // A failure on any row leaves the loop. Earlier reasons stay inserted, later ones
                // are skipped, and the "Loaded" line is not appended.
                foreach (ASObject reason in revReasons)
                {
                    aso = reason;
                    // Both fields pass through u.OverrideNull with an empty-string fallback before
                    // being sent.
                    InsertMediaRevisionReason(u.OverrideNull(aso["ReasonID"], ""),
                                              u.OverrideNull(aso["Description"], ""));
                }
                msbStatus.Append("<br>Loaded Media Rev Reasons");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Media Rev Reasons Error: ");
                msbStatus.Append(ex.Message);
            }
        }

        /// <summary>
        /// Writes one revision reason for the current company and always marks it active with 1L.
        /// AddIdentity registers an identity parameter, but this method does not read it back.
        /// </summary>
        protected void InsertMediaRevisionReason(string msReasonID, string msDescription)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
            d.AddParameter("@ReasonID", SqlDbType.VarChar, 50, u.DBValue(msReasonID));
            d.AddParameter("@Description", SqlDbType.VarChar, 200, u.DBValue(msDescription));
            d.AddParameter("@Active", 1L);
            d.AddIdentity("@oIdentity");
            d.ExecNonQuery("sptMediaRevisionReasonInsert");
        }

        /// <summary>
        /// Inserts each row of tables["Layout"] through InsertLayout. Error handling matches the
        /// other loaders: the first exception ends the loop and its message goes to msbStatus.
        /// </summary>
        public void LoadLayouts()
        {
            ASObject aso;
            Array layouts = (Array)tables["Layout"];
            try
            {
                foreach (ASObject layout in layouts)
                {
                    aso = layout;
                    // TaskDetailOption falls back to 0L and is then narrowed with Convert.ToInt32.
                    // A value outside the Int32 range throws OverflowException, which ends the
                    // loop.
                    InsertLayout(u.OverrideNull(aso["LayoutName"], ""),
                                 u.OverrideNull(aso["Entity"], ""),
                                 Convert.ToInt32(u.OverrideNull(aso["TaskDetailOption"], 0L)));
                }
                msbStatus.Append("<br>Loaded Layout");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Default Layout Error: ");
                msbStatus.Append(ex.Message);
            }
        }
        /// <summary>
        /// Registers a layout as active for the company through "spLoadLayout". The VarChar size is
        /// taken from the name itself, so "Standard" is sent with size 8. A null name throws
        /// NullReferenceException at .Length.
        /// </summary>
        protected void InsertLayout(string msLayoutName, string msEntity, int miTaskDetailOption) 
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@LayoutName", SqlDbType.VarChar, msLayoutName.Length, msLayoutName);
            d.AddParameter("@Entity", msEntity);
            d.AddParameter("@Active", 1L);
            // The int option is widened to long, matching the long values the other non-VarChar
            // parameters here are sent as.
            d.AddParameter("@TaskDetailOption", (long)miTaskDetailOption);
            d.ExecNonQuery("spLoadLayout");
        }

        /// <summary>
        /// Sends one billing layout line to "spLoadLayoutBilling". Five of the string arguments
        /// size their VarChar parameter from their own Length, so each must be non-null. The four
        /// ordering and level integers are widened to long.
        /// </summary>
        protected void InsertLayoutBilling(string msLayoutName, string msWorkTypeID, string msItemID, string msServiceCode, string msParentWorkTypeID,
                            string msEntity, string msParentEntity, int miDisplayOption, int miDisplayOrder, int miLayoutOrder, int miLayoutLevel)
        {
            d.RemoveParameters(false);
            d.AddParameter("@CompanyKey", companyKey);
            d.AddParameter("@LayoutName", SqlDbType.VarChar, msLayoutName.Length, msLayoutName);
            d.AddParameter("@WorkTypeID", SqlDbType.VarChar, msWorkTypeID.Length, msWorkTypeID);
            d.AddParameter("@ItemID", SqlDbType.VarChar, msItemID.Length, msItemID);
            d.AddParameter("@ServiceCode", SqlDbType.VarChar, msServiceCode.Length, msServiceCode);
            d.AddParameter("@ParentWorkTypeID", SqlDbType.VarChar, msParentWorkTypeID.Length, msParentWorkTypeID);
            d.AddParameter("@Entity", msEntity);
            d.AddParameter("@ParentEntity", msParentEntity);
            d.AddParameter("@DisplayOption", (long)miDisplayOption);
            d.AddParameter("@DisplayOrder", (long)miDisplayOrder);
            d.AddParameter("@LayoutOrder", (long)miLayoutOrder);
            d.AddParameter("@LayoutLevel", (long)miLayoutLevel);
            d.ExecNonQuery("spLoadLayoutBilling");
        }

        /// <summary>
        /// Rebuilds each layout report together with its children. The row's old key is read before
        /// the insert because child rows in the section and item tables still refer to it, while
        /// the procedure returns the new key under which they must be written. includeCustomFields
        /// is passed through only to LoadLayoutItems.
        /// </summary>
        public void LoadLayoutReports(bool includeCustomFields)
        {
            Array layoutreports = (Array)tables["LayoutReport"];
            try
            {
                long lOldLayoutReportKey;
                long lNewLayoutReportKey;

                foreach (ASObject report in layoutreports)
                {
                    // OverrideNull is called here without a fallback value, and the result goes
                    // straight into Convert.ToInt64.
                    lOldLayoutReportKey = Convert.ToInt64(u.OverrideNull(report["LayoutReportKey"]));
                    // Returns 0 when the report is null or its insert fails, because
                    // UpdateLayoutReport swallows its own exceptions.
                    lNewLayoutReportKey = UpdateLayoutReport(report);
                    // Only a positive new key lets children load. A failed report therefore gets
                    // no sections or items, rather than having them written under key 0.
                    if (lNewLayoutReportKey > 0)
                    {
                        /* LayoutReport Sections */
                        LoadLayoutSections(lOldLayoutReportKey, lNewLayoutReportKey);
                        /* LayoutReport Items */
                        LoadLayoutItems(lOldLayoutReportKey, lNewLayoutReportKey, includeCustomFields);
                    }
                }
                msbStatus.Append("<br>Loaded Layout Report");
            }
            catch (Exception ex)
            {
                msbStatus.Append("<br>Default Layout Report Error: ");
                msbStatus.Append(ex.Message);
            }
        }
        /// <summary>
        /// Inserts one layout report and returns the key from the procedure's return value, or 0 on
        /// null input or any error. The watermark arrives as text. Only the part after the last
        /// comma is Base64-decoded and sent as an Image parameter. Bad Base64 throws
        /// FormatException, which the catch reports.
        /// </summary>
        public long UpdateLayoutReport(ASObject report) 
        {
            long lReportKey = 0;
            try
            {
                if (report != null)
                {
                    string imageText = u.OverrideBlank(report["Watermark"], "");
                    // Example: "prefix,AAAA" keeps "AAAA". With no comma, LastIndexOf gives -1,
                    // the start becomes 0, and the whole string is decoded.
                    byte[] reader = Convert.FromBase64String(u.OverrideBlank(imageText.Substring(imageText.LastIndexOf(",") + 1), ""));

                    d.RemoveParameters(false);
                    d.AddParameter("@CompanyKey", companyKey);
                    d.AddParameter("@LayoutName", u.OverrideNull(report["LayoutName"], ""));
                    d.AddParameter("@Entity", u.OverrideNull(report["Entity"], ""));
                    d.AddParameter("@PaperType", u.OverrideNull(report["PaperType"], ""));
                    d.AddParameter("@PaperWidth", u.OverrideNull(report["PaperWidth"], 0L));
                    d.AddParameter("@PaperHeight", u.OverrideNull(report["PaperHeight"], 0L));
                    d.AddParameter("@PaperOrientation", u.OverrideNull(report["PaperOrientation"], ""));
                    d.AddParameter("@MarginTop", u.OverrideNull(report["MarginTop"], 0L));
                    d.AddParameter("@MarginBottom", u.OverrideNull(report["MarginBottom"], 0L));
                    d.AddParameter("@MarginLeft", u.OverrideNull(report["MarginLeft"], 0L));
                    d.AddParameter("@MarginRight", u.OverrideNull(report["MarginRight"], 0L));
                    d.AddParameter("@Watermark", SqlDbType.Image, reader);
                    d.AddParameter("@WatermarkSizeMode", u.OverrideNull(report["WatermarkSizeMode"], ""));
                    d.AddParameter("@WatermarkAlignment", u.OverrideNull(report["WatermarkAlignment"], ""));
                    d.ExecNonQuery("spLoadLayoutReport");
                    // The report key is read from d.ReturnValue after execution, so the procedure
                    // must return it as its return value rather than as an output parameter.
                    lReportKey = d.ReturnValue;
                }
            }
            catch (Exception ex)
            {
                // Errors here go to appendError rather than msbStatus, and lReportKey stays 0,
                // which tells the caller to skip children.
                this.appendError(ex.Message, "row", "", "");
            }

            return lReportKey;
        }
        /// <summary>
        /// Copies the sections of one report by scanning the whole LayoutSection table and keeping
        /// rows whose LayoutReportKey equals the old key. The table is scanned once per report, so
        /// the cost grows with reports times sections.
        /// </summary>
        protected void LoadLayoutSections(long lOldLayoutReportKey, long lNewLayoutReportKey)
        {
            ASObject aso;
            Array layoutsections = (Array)tables["LayoutSection"];
            try
            {
                foreach (ASObject section in layoutsections)
                {
                    aso = section;
                    // Convert.ToInt64 of a null object gives 0, so a section row with no key is
                    // matched only when the old report key is 0. That cannot happen through
                    // LoadLayoutReports, because it calls this only for reports whose new key is
                    // positive.
                    if (Convert.ToInt64(aso["LayoutReportKey"]) == lOldLayoutReportKey)
                    {
                        lOldLayoutReportKey = Convert.ToInt64(u.OverrideNull(aso["LayoutReportKey"]));
                        // Each section is written under the new report key. Other fields are
                        // copied from the row.
                        UpdateLayoutSection(lNewLayoutReportKey, aso);
                    }
                }
            }
            catch (Exception ex)
            {
                // This catch handles only failures in the scan itself, such as a missing table or
                // a non-numeric key. Errors from a single section's write are caught inside
                // UpdateLayoutSection and do not stop the loop.
                msbStatus.Append("<br>Default Layout Report Section Error: ");
                msbStatus.Append(ex.Message);
            }
        }
        /// <summary>
        /// Writes one section through "sptLayoutSectionUpdate" under the given report key. Some
        /// fields pass through u.DBValue and others through u.OverrideNull, with 0L or ""
        /// fallbacks. A failure is reported through appendError and swallowed, so the caller moves
        /// on to the next section.
        /// </summary>
        protected void UpdateLayoutSection(long reportKey, ASObject section) 
        {
            try
            {
                d.RemoveParameters(false);
                d.AddParameter("@LayoutReportKey", reportKey);
                d.AddParameter("@ElementID", u.OverrideNull(section["ElementID"], 0L));
                d.AddParameter("@ParentID", u.OverrideNull(section["ParentID"], 0L));
                d.AddParameter("@ReportTag", u.OverrideNull(section["ReportTag"], ""));
                d.AddParameter("@Type", u.OverrideNull(section["Type"], ""));
                d.AddParameter("@Name", u.OverrideNull(section["Name"], ""));
                d.AddParameter("@BackColor", u.DBValue(section["BackColor"], 0L));
                d.AddParameter("@BorderColor", u.DBValue(section["BorderColor"], 0L));
                d.AddParameter("@BorderStyle", u.DBValue(section["BorderStyle"]));
                d.AddParameter("@BorderLeft", u.OverrideNull(section["BorderLeft"], 0L));
                d.AddParameter("@BorderRight", u.OverrideNull(section["BorderRight"], 0L));
                d.AddParameter("@BorderTop", u.OverrideNull(section["BorderTop"], 0L));
                d.AddParameter("@BorderBottom", u.OverrideNull(section["BorderBottom"], 0L));
                d.AddParameter("@BorderThickness", u.DBValue(section["BorderThickness"], 0L));
                d.AddParameter("@Shadow", u.OverrideNull(section["Shadow"], 0L));
                d.AddParameter("@X", u.DBValue(section["X"], 0L));
                d.AddParameter("@Y", u.DBValue(section["Y"], 0L));
                d.AddParameter("@Height", u.DBValue(section["Height"], 0L));
                d.AddParameter("@Width", u.DBValue(section["Width"], 0L));
                d.AddParameter("@CanGrow", u.OverrideNull(section["CanGrow"], 0L));
                d.AddParameter("@CanShrink", u.OverrideNull(section["CanShrink"], 0L));
                d.AddParameter("@PrintAtBottom", u.OverrideNull(section["PrintAtBottom"], 0L));
                d.ExecNonQuery("sptLayoutSectionUpdate");
            }
            catch (Exception ex)
            {
                this.appendError(ex.Message, "row", "", "");
            }
        }
        /// <summary>
        /// Copies a report's items by the same old-key filter and whole-table scan used for
        /// sections, but reads the "LayoutItems" table and passes includeCustomFields to
        /// UpdateLayoutItems.
        /// </summary>
        protected void LoadLayoutItems(long lOldLayoutReportKey, long lNewLayoutReportKey, bool includeCustomFields)
        {
            ASObject aso;
            Array layoutitems = (Array)tables["LayoutItems"];

            try
            {
                foreach (ASObject item in layoutitems)
                {
                    aso = item;
                    // A null key on the row converts to 0 here, the same as in the section scan.
                    if (Convert.ToInt64(aso["LayoutReportKey"]) == lOldLayoutReportKey)
                    {
                        lOldLayoutReportKey = Convert.ToInt64(u.OverrideNull(aso["LayoutReportKey"]));
                        // A foreach iteration variable cannot be passed by ref in C#, so the row
                        // is copied into a local first. Any reassignment UpdateLayoutItems makes
                        // to item2 does not affect the loop.
                        ASObject item2 = item;
                        UpdateLayoutItems(lNewLayoutReportKey, ref item2, includeCustomFields);
                    }
                }
            }
            catch (Exception ex)
            {
                // A failure that escapes UpdateLayoutItems ends this report's item loop only.
                // LoadLayoutReports then continues with the next report.
                msbStatus.Append("<br>Default Layout Report Item Error: ");
                msbStatus.Append(ex.Message);
            }
        }
    }
}
