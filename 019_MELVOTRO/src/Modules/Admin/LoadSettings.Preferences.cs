/*
 * Reads the array stored under "Preferences" in the field tables. For each ASObject in it, the
 * method builds a long list of named, typed parameters tied to companyKey and passes them to
 * d.ExecNonQuery with the procedure name spLoadStandardPreference. Right after each procedure
 * call, it builds a T-SQL UPDATE that sets tPreference.PaymentTermsKey by matching the item's
 * terms description against tPaymentTerms for the same company, and passes that text to
 * d.ExecNonQuery. Success and failure are reported as text appended to msbStatus rather than
 * thrown. tables and companyKey must be set before InsertPreferences runs, because neither is
 * assigned here.
 */
using System;
using System.Data;
using System.Text;
using System.Data.SqlClient;
using GALTEVIO.Framework;
using com.TheSilentGroup.Fluorine;

namespace MELVOTRO.Modules.Admin
{
    public partial class LoadSettings : RemoteObjectHandler
    {

        /// <summary>
        /// Holds the incoming payload keyed by name. InsertPreferences reads only its "Preferences"
        /// entry and casts it to Array, so that entry must be an array whose elements are ASObject
        /// for the loop to succeed.
        /// </summary>
        private ASObject tables;

        #region InsertPreferences
        /// <summary>
        /// Processes items in array order, with one procedure call and one UPDATE per item. If
        /// tables is null or its "Preferences" entry is not an Array, the exception on the first
        /// line escapes to the caller, because that line sits before the try. An empty array runs
        /// no SQL but still reports "Loaded Preferences".
        /// </summary>
        protected void InsertPreferences()
        {
            // A null entry passes this cast. The foreach then throws inside the try, and the error
            // is reported as a Preferences Error instead of escaping.
            Array ttables = (Array)tables["Preferences"];

            // A single try wraps the whole loop. An exception on any item stops the remaining
            // items and skips the success line, and calls already made for earlier items stay
            // made.
            try
            {
                // Each element is cast to ASObject. An element of any other type throws
                // InvalidCastException, which the catch below records.
                foreach (ASObject oItem in ttables)
                {
                    // Called at the top of every iteration, before any AddParameter, so each
                    // item's parameters are added only after the previous item's procedure call
                    // and UPDATE have gone through d.
                    d.RemoveParameters(false);
                    // companyKey is the same for every item and is also spliced into the UPDATE
                    // text below, so every row this method writes belongs to one company.
                    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0);
                    // Each value is read from oItem under the same key as the parameter name,
                    // paired with a literal as the second argument to u.OverrideNull. Adding a
                    // setting means keeping the oItem key, the parameter name and the procedure's
                    // parameter in step.
                    d.AddParameter("@ProjectNumStyle", SqlDbType.SmallInt, 16, u.DBValue(u.OverrideNull(oItem["ProjectNumStyle"], 4)), 0, 0);
                    d.AddParameter("@ProjectNumPrefix", SqlDbType.VarChar, 10, u.DBValue(u.OverrideNull(oItem["ProjectNumPrefix"], "04")), 0, 0);
                    d.AddParameter("@NextProjectNum", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["NextProjectNum"], 1000)), 0, 0);
                    d.AddParameter("@ProjectNumPlaces", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["ProjectNumPlaces"], 4)), 0, 0);
                    // Declared VarChar with size 1, so the separator is a single character. The
                    // prefixes above and below are declared with size 10.
                    d.AddParameter("@ProjectNumSep", SqlDbType.VarChar, 1, u.DBValue(u.OverrideNull(oItem["ProjectNumSep"], "-")), 0, 0);
                    d.AddParameter("@ProjectNumPrefixUseYear", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["ProjectNumPrefixUseYear"], 1), 0, 0);

                    // The PO, IO, BC, AR and expense blocks repeat the same prefix, next-number
                    // and places pattern, each paired with 1000 and 4 as literals.
                    d.AddParameter("@PONumPrefix", SqlDbType.VarChar, 10, u.DBValue(u.OverrideNull(oItem["PONumPrefix"], "PO")), 0, 0);
                    d.AddParameter("@NextPONum", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["NextPONum"], 1000)), 0, 0);
                    d.AddParameter("@PONumPlaces", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["PONumPlaces"], 4)), 0, 0);
                    d.AddParameter("@IONumPrefix", SqlDbType.VarChar, 10, u.DBValue(u.OverrideNull(oItem["IONumPrefix"], "IO")), 0, 0);
                    d.AddParameter("@NextIONum", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["NextIONum"], 1000)), 0, 0);
                    d.AddParameter("@IONumPlaces", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["IONumPlaces"], 4)), 0, 0);
                    d.AddParameter("@BCNumPrefix", SqlDbType.VarChar, 10, u.DBValue(u.OverrideNull(oItem["BCNumPrefix"], "BO")), 0, 0);
                    d.AddParameter("@NextBCNum", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["NextBCNum"], 1000)), 0, 0);
                    d.AddParameter("@BCNumPlaces", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["BCNumPlaces"], 4)), 0, 0);
                    // @AdvBillPrefix has only a prefix, with no next-number or places parameter,
                    // and its paired literal is an empty string instead of a letter code.
                    d.AddParameter("@AdvBillPrefix", SqlDbType.VarChar, 10, u.DBValue(u.OverrideNull(oItem["AdvBillPrefix"], "")), 0, 0);
                    d.AddParameter("@ARNumPrefix", SqlDbType.VarChar, 10, u.DBValue(u.OverrideNull(oItem["ARNumPrefix"], "AR")), 0, 0);
                    d.AddParameter("@NextARNum", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["NextARNum"], 1000)), 0, 0);
                    d.AddParameter("@ARNumPlaces", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["ARNumPlaces"], 4)), 0, 0);

                    d.AddParameter("@DefaultARApprover", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["DefaultARApprover"], 1)), 0, 0);
                    // Nine parameters in this method are sent as DBNull.Value for every item and
                    // are never read from oItem: the two approver keys here, the two rate sheet
                    // keys, the IO and BC approvers, the payment terms key and the two activity
                    // type keys.
                    d.AddParameter("@DefaultARApproverKey", SqlDbType.Int, 16, DBNull.Value, 0, 0);
                    d.AddParameter("@DefaultAPApprover", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["DefaultAPApprover"], 1)), 0, 0);
                    d.AddParameter("@DefaultAPApproverKey", SqlDbType.Int, 16, DBNull.Value, 0, 0);

                    d.AddParameter("@ExpenseNumPrefix", SqlDbType.VarChar, 10, u.DBValue(u.OverrideNull(oItem["ExpenseNumPrefix"], "EXP")), 0, 0);
                    d.AddParameter("@NextExpenseNum", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["NextExpenseNum"], 1000)), 0, 0);
                    d.AddParameter("@ExpenseNumPlaces", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["ExpenseNumPlaces"], 4)), 0, 0);
                    d.AddParameter("@RequireRequest", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideNull(oItem["RequireRequest"], 0)), 0, 0);
                    d.AddParameter("@NotifyExpenseReport", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["NotifyExpenseReport"], 0)), 0, 0);

                    d.AddParameter("@GetRateFrom", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["GetRateFrom"], 4)), 0, 0);
                    d.AddParameter("@TimeRateSheetKey", SqlDbType.Int, 16, DBNull.Value, 0, 0);
                    // Passes the u.OverrideNull result straight through, with a double 0d literal,
                    // under SqlDbType.Money and without u.DBValue.
                    d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.OverrideNull(oItem["HourlyRate"], 0d), 0, 0);
                    d.AddParameter("@GetMarkupFrom", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["GetMarkupFrom"], 3)), 0, 0);
                    d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, 16, DBNull.Value, 0, 0);
                    // The three decimal settings go through AddParameterDec, which takes no type
                    // or size here, and use a three-argument u.OverrideNull form.
                    d.AddParameterDec("@ItemMarkup", u.OverrideNull(oItem["ItemMarkup"], 0d, 2));
                    d.AddParameterDec("@IOCommission", u.OverrideNull(oItem["IOCommission"], 0d, 2));
                    d.AddParameterDec("@BCCommission", u.OverrideNull(oItem["BCCommission"], 0d, 2));
                    d.AddParameter("@GetItemRate", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["GetItemRate"], 1), 0, 0);

                    d.AddParameter("@DefaultPOType", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["DefaultPOType"], 0)), 0, 0);
                    d.AddParameter("@DefaultPrintPOType", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["DefaultPrintPOType"], 0)), 0, 0);
                    d.AddParameter("@DefaultBCPOType", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["DefaultBCPOType"], 0)), 0, 0);
                    // Like @ProjectNumPrefixUseYear and @GetItemRate, most display, flag and
                    // option parameters from here on pass the u.OverrideNull result without
                    // wrapping it in u.DBValue. Most numbering and default-type parameters above
                    // are wrapped.
                    d.AddParameter("@IOOrderDisplayMode", SqlDbType.SmallInt, 16, u.OverrideNull(oItem["IOOrderDisplayMode"], 1), 0, 0);
                    d.AddParameter("@BCOrderDisplayMode", SqlDbType.SmallInt, 16, u.OverrideNull(oItem["BCOrderDisplayMode"], 1), 0, 0);
                    d.AddParameter("@IOApprover", SqlDbType.Int, 16, DBNull.Value, 0, 0);
                    d.AddParameter("@BCApprover", SqlDbType.Int, 16, DBNull.Value, 0, 0);
                    d.AddParameter("@IOClientLink", SqlDbType.SmallInt, 16, u.OverrideNull(oItem["IOClientLink"], 1), 0, 0);
                    d.AddParameter("@BCClientLink", SqlDbType.SmallInt, 16, u.OverrideNull(oItem["BCClientLink"], 1), 0, 0);
                    // The payment terms key is supplied only by the UPDATE after the procedure
                    // call, which resolves it from the item's TermsDescription.
                    d.AddParameter("@PaymentTermsKey", SqlDbType.Int, 16, DBNull.Value, 0, 0);
                    d.AddParameter("@SendAssignmentEmail", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["SendAssignmentEmail"], 0), 0, 0);
                    d.AddParameter("@AutoScheduleProjects", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["AutoScheduleProjects"], 1), 0, 0);
                    d.AddParameter("@AutoScheduleTaskEndDate", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["AutoScheduleTaskEndDate"], 1), 0, 0);
                    d.AddParameter("@RequireMasterTask", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["RequireMasterTask"], 0), 0, 0);
                    d.AddParameter("@DefaultARLineFormat", SqlDbType.SmallInt, 16, u.OverrideNull(oItem["DefaultARLineFormat"], 0), 0, 0);
                    d.AddParameter("@ShowCustomRptConditions", SqlDbType.SmallInt, 16, u.OverrideNull(oItem["ShowCustomRptConditions"], 0), 0, 0);
                    d.AddParameter("@SetInvoiceNumberOnApproval", SqlDbType.SmallInt, 16, u.OverrideNull(oItem["SetInvoiceNumberOnApproval"], 0), 0, 0);
                    d.AddParameter("@SyncDeletesContacts", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["SyncDeletesContacts"], 0), 0, 0);
                    d.AddParameter("@SyncDeleteEvents", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["SyncDeleteEvents"], 0), 0, 0);
                    d.AddParameter("@AutoApproveExternalOrders", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["AutoApproveExternalOrders"], 0), 0, 0);
                    d.AddParameter("@ActualDateUpdatesPlan", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["ActualDateUpdatesPlan"], 0), 0, 0);
                    d.AddParameter("@RequireTimeDetails", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["RequireTimeDetails"], 0), 0, 0);
                    d.AddParameter("@UseMilitaryTime", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseMilitaryTime"], 0), 0, 0);
                    d.AddParameter("@IOPrintClientOnOrder", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["IOPrintClientOnOrder"], 0), 0, 0);
                    d.AddParameter("@BCPrintClientOnOrder", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["BCPrintClientOnOrder"], 0), 0, 0);

                    // Mirrors the project numbering block (style, prefix, next number, places,
                    // separator and use-year flag). Every paired literal here is 0 or an empty
                    // string, where the project block uses 4, "04", 1000, 4, "-" and 1.
                    d.AddParameter("@EstimateNumStyle", SqlDbType.SmallInt, 16, u.DBValue(u.OverrideNull(oItem["EstimateNumStyle"], 0)), 0, 0);
                    d.AddParameter("@EstimateNumPrefix", SqlDbType.VarChar, 10, u.DBValue(u.OverrideNull(oItem["EstimateNumPrefix"], "")), 0, 0);
                    d.AddParameter("@NextEstimateNum", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["NextEstimateNum"], 0)), 0, 0);
                    d.AddParameter("@EstimateNumPlaces", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(oItem["EstimateNumPlaces"], 0)), 0, 0);
                    d.AddParameter("@EstimateNumSep", SqlDbType.VarChar, 1, u.DBValue(u.OverrideNull(oItem["EstimateNumSep"], "")), 0, 0);
                    d.AddParameter("@EstimateNumPrefixUseYear", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["EstimateNumPrefixUseYear"], 0), 0, 0);
                    d.AddParameter("@EstimateInternalApprovalDays", SqlDbType.Int, 16, u.OverrideNull(oItem["EstimateInternalApprovalDays"], 0), 0, 0);
                    d.AddParameter("@EstimateExternalApprovalDays", SqlDbType.Int, 16, u.OverrideNull(oItem["EstimateExternalApprovalDays"], 0), 0, 0);
                    d.AddParameter("@IOAllowChangesAfterClientInvoice", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["IOAllowChangesAfterClientInvoice"], 0), 0, 0);
                    d.AddParameter("@BCAllowChangesAfterClientInvoice", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["BCAllowChangesAfterClientInvoice"], 0), 0, 0);
                    d.AddParameter("@IOShowAdjustmentsAsSingleLine", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["IOShowAdjustmentsAsSingleLine"], 0), 0, 0);
                    d.AddParameter("@BCShowAdjustmentsAsSingleLine", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["BCShowAdjustmentsAsSingleLine"], 0), 0, 0);
                    d.AddParameter("@IOUseClientCosting", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["IOUseClientCosting"], 0), 0, 0);
                    d.AddParameter("@BCUseClientCosting", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["BCUseClientCosting"], 0), 0, 0);
                    d.AddParameter("@BCUseProductName", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["BCUseProductName"], 0), 0, 0);
                    d.AddParameter("@EditVendorInvTax", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["EditVendorInvTax"], 0), 0, 0);
                    d.AddParameter("@POUnitCostDecimalPlaces", SqlDbType.Int, 16, u.OverrideNull(oItem["POUnitCostDecimalPlaces"], 0), 0, 0);
                    d.AddParameter("@POQtyDecimalPlaces", SqlDbType.Int, 16, u.OverrideNull(oItem["POQtyDecimalPlaces"], 0), 0, 0);
                    d.AddParameter("@UseUnitRate", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseUnitRate"], 0), 0, 0);
                    d.AddParameter("@AutoApproveExternalInvoices", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["AutoApproveExternalInvoices"], 0), 0, 0);
                    d.AddParameter("@BCGeneratePrebilledRevisions", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["BCGeneratePrebilledRevisions"], 0), 0, 0);
                    d.AddParameter("@IOGeneratePrebilledRevisions", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["IOGeneratePrebilledRevisions"], 0), 0, 0);
                    d.AddParameter("@PrintTrafficOnBC", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["PrintTrafficOnBC"], 0), 0, 0);
                    d.AddParameter("@UseExpenseTypeClassOnVoucher", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseExpenseTypeClassOnVoucher"], 0), 0, 0);
                    d.AddParameter("@AutoGenVoucherFromER", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["AutoGenVoucherFromER"], 0), 0, 0);
                    d.AddParameter("@SplitBilling", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["SplitBilling"], 0), 0, 0);
                    d.AddParameter("@DuplicateVendorInvoiceNbr", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["DuplicateVendorInvoiceNbr"], 0), 0, 0);
                    d.AddParameter("@UseCompanyFolders", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseCompanyFolders"], 0), 0, 0);
                    d.AddParameter("@UseContactFolders", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseContactFolders"], 0), 0, 0);
                    d.AddParameter("@UseLeadFolders", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseLeadFolders"], 0), 0, 0);
                    d.AddParameter("@UseActivityFolders", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseActivityFolders"], 0), 0, 0);
                    d.AddParameter("@UseOppFolders", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseOppFolders"], 0), 0, 0);
                    d.AddParameter("@EmailsVisibleToClient", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["EmailsVisibleToClient"], 0), 0, 0);
                    d.AddParameter("@EmailsDefaultActivityTypeKey", SqlDbType.TinyInt, 16, DBNull.Value, 0, 0);
                    d.AddParameter("@DefaultActivityTypeKey", SqlDbType.TinyInt, 16, DBNull.Value, 0, 0);
                    d.AddParameter("@AutoGenerateInvoiceOrderLines", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["AutoGenerateInvoiceOrderLines"], 0), 0, 0);
                    d.AddParameter("@UseClearedDate", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseClearedDate"], 0), 0, 0);
                    d.AddParameter("@RequireCommentsOnTime", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["RequireCommentsOnTime"], 0), 0, 0);
                    d.AddParameter("@UseToDo", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["UseToDo"], 0), 0, 0);
                    d.AddParameter("@EmailTimeSubmittal", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["EmailTimeSubmittal"], 0), 0, 0);
                    d.AddParameter("@NoTimeBeforeGLCloseDate", SqlDbType.TinyInt, 16, u.OverrideNull(oItem["NoTimeBeforeGLCloseDate"], 0), 0, 0);

                    // Runs once per item. The UPDATE below is built and run only after this call
                    // returns, so an exception here skips the terms lookup for this item and for
                    // every later item.
                    d.ExecNonQuery("spLoadStandardPreference");

                    // Builds a T-SQL UPDATE with a FROM join: each tPreference row with this
                    // companyKey takes PaymentTermsKey from the tPaymentTerms row of the same
                    // company whose TermsDescription matches. If no terms row matches, no
                    // preference row changes.
                    string ssql = "Update tPreference ";
                    ssql += " set    PaymentTermsKey = b.PaymentTermsKey ";
                    ssql += " from   tPaymentTerms b (nolock) ";
                    // companyKey is turned to text with ToString and placed unquoted, so for
                    // companyKey 12 both conditions read "CompanyKey = 12".
                    ssql += " where tPreference.CompanyKey = " + companyKey.ToString();
                    ssql += " and    b.CompanyKey = " + companyKey.ToString();
                    // The description is quoted inline, with every single quote doubled as a T-SQL
                    // string literal requires. For example, Client's Net 45 becomes 'Client''s Net
                    // 45'. The literal paired with this key is "Net 30".
                    ssql += " and    b.TermsDescription = '" + u.OverrideNull(oItem["TermsDescription"], "Net 30").ToString().Replace("'", "''") + "' ";
                    // Sent as CommandType.Text with true as the third argument. Like the procedure
                    // call, it runs inside the loop, once per item.
                    d.ExecNonQuery(CommandType.Text, ssql, true);
                }
                // Appended once, only after the loop finishes without an exception. The leading
                // <br> is an HTML line break, so each status entry starts on its own line when
                // msbStatus is shown as HTML.
                msbStatus.Append("<br>Loaded Preferences");
            }
            catch (Exception ex)
            {
                // Only the exception message is recorded, and the method then returns normally.
                // Callers learn of the failure through msbStatus alone, and nothing here reverses
                // calls already made for earlier items.
                msbStatus.Append("<br>Preferences Error: ").Append(ex.Message);
            }
        }
        #endregion
    }
}
