/*
 * Saves a client record and a vendor record for tool calls. Each handler reads string arguments
 * from an ASObject and converts them into typed procedure parameters with the converters at the
 * end of the class. It then runs one stored procedure and turns the returned DataSet into a
 * success or error result string. Both handlers use the shared handler members d, u,
 * this.companyKey and userKey, and both expect the same result layout: table 0 holds errors or
 * warnings and table 1 holds the saved row. Every path, including exceptions, ends in
 * ToolSuccessResult or ToolErrorResult, so callers always get a result string back.
 */
using System;
using System.Data;
using System.Web;
using com.TheSilentGroup.Fluorine;
using MELVOTRO;

namespace WJAPI.API
{
	public partial class MCPHandler : APIBase
	{
		/// <summary>
		/// Builds a parameter for each client argument and runs spApiAIClientUpdate. It returns a
		/// result holding the first saved row under "client", plus "warnings" when table 0 has rows
		/// that AItableErrorsExist did not treat as errors.
		/// </summary>
		private string ToolUpdateClient(object id, ASObject args)
		{
			// The try covers argument reading, the database call and the result casts, so any
			// exception becomes an "Internal error" result instead of escaping to the caller.
			try
			{
				writeToLog("ToolUpdateClient: Method started");
				// The code calls .Length on these values, so it relies on u.OverrideBlank
				// returning a non-null string for a missing argument.
				string companyName = u.OverrideBlank(args["companyName"]);
				string companyKeyStr = u.OverrideBlank(args["companyKey"]);
				// Either identifier is enough. With only a name, the procedure receives key 0 and
				// must work from the name alone.
				if (companyName.Length == 0 && companyKeyStr.Length == 0) { writeToLog("ToolUpdateClient: companyName or companyKey is required"); return ToolErrorResult(id, "companyName or companyKey is required."); }
				int companyKey = 0;
				int CompanyKeyTemp;
				// A key that doesn't parse does not stop the call. For example, "abc" leaves
				// companyKey at 0 and the call goes on as if only a name were given, while "42"
				// sends 42.
				if (companyKeyStr.Length > 0 && int.TryParse(companyKeyStr, out CompanyKeyTemp)) { companyKey = CompanyKeyTemp; }
				// RemoveParameters comes before every AddParameter call in this method, so the
				// parameter list below is built from that starting point on each call.
				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey", companyKey, 0, 0);
				d.AddParameter("@CompanyName", u.DBValue(companyName), 0, 0);
				// this.companyKey is the handler's own field, not the local companyKey parsed
				// above. The local is the record being saved and the field is sent as the owner,
				// so renaming either one changes which value goes where.
				d.AddParameter("@OwnerCompanyKey", this.companyKey, 0, 0);
				d.AddParameter("@UserKey", userKey, 0, 0);
				d.AddParameter("@CustomerID", u.DBValue(u.OverrideBlank(args["customerID"])), 0, 0);
				// ToIntBit sends 1 for "1", "true" or "yes" (any case), 0 for any other non-blank
				// text such as "Y" or "2", and NULL for blank.
				d.AddParameter("@BillableClient", ToIntBit(u.OverrideBlank(args["billableClient"])), 0, 0);
				d.AddParameter("@Phone", u.DBValue(u.OverrideBlank(args["phone"])), 0, 0);
				d.AddParameter("@Fax", u.DBValue(u.OverrideBlank(args["fax"])), 0, 0);
				d.AddParameter("@WebSite", u.DBValue(u.OverrideBlank(args["webSite"])), 0, 0);
				d.AddParameter("@TwitterID", u.DBValue(u.OverrideBlank(args["twitterID"])), 0, 0);
				d.AddParameter("@Comments", u.DBValue(u.OverrideBlank(args["comments"])), 0, 0);
				d.AddParameter("@CurrencyID", u.DBValue(u.OverrideBlank(args["currencyID"])), 0, 0);
				d.AddParameter("@EINNumber", u.DBValue(u.OverrideBlank(args["einNumber"])), 0, 0);
				d.AddParameter("@BillingName", u.DBValue(u.OverrideBlank(args["billingName"])), 0, 0);
				d.AddParameter("@AddressName", u.DBValue(u.OverrideBlank(args["addressName"])), 0, 0);
				d.AddParameter("@Address1", u.DBValue(u.OverrideBlank(args["address1"])), 0, 0);
				d.AddParameter("@Address2", u.DBValue(u.OverrideBlank(args["address2"])), 0, 0);
				d.AddParameter("@Address3", u.DBValue(u.OverrideBlank(args["address3"])), 0, 0);
				d.AddParameter("@City", u.DBValue(u.OverrideBlank(args["city"])), 0, 0);
				d.AddParameter("@State", u.DBValue(u.OverrideBlank(args["state"])), 0, 0);
				d.AddParameter("@PostalCode", u.DBValue(u.OverrideBlank(args["postalCode"])), 0, 0);
				d.AddParameter("@Country", u.DBValue(u.OverrideBlank(args["country"])), 0, 0);
				// ToIntKey drops non-positive keys, so "0" or "-5" reaches the procedure as NULL
				// while "15" goes through as 15.
				d.AddParameter("@DefaultAddressKey", ToIntKey(u.OverrideBlank(args["defaultAddressKey"])), 0, 0);
				d.AddParameter("@BillingAddressKey", ToIntKey(u.OverrideBlank(args["billingAddressKey"])), 0, 0);
				// From here on, people and lookup fields are sent as text names rather than keys.
				// The same parameter style applies to each of them.
				d.AddParameter("@PrimaryContactName", u.DBValue(u.OverrideBlank(args["primaryContact"])), 0, 0);
				d.AddParameter("@AccountManagerName", u.DBValue(u.OverrideBlank(args["accountManager"])), 0, 0);
				d.AddParameter("@SalesPersonName", u.DBValue(u.OverrideBlank(args["salesPerson"])), 0, 0);
				d.AddParameter("@ContactOwnerName", u.DBValue(u.OverrideBlank(args["companyOwner"])), 0, 0);
				d.AddParameter("@ProjectManagerName", u.DBValue(u.OverrideBlank(args["projectManager"])), 0, 0);
				d.AddParameter("@BillingManagerName", u.DBValue(u.OverrideBlank(args["billingManager"])), 0, 0);
				d.AddParameter("@PaymentTermsName", u.DBValue(u.OverrideBlank(args["paymentTerms"])), 0, 0);
				d.AddParameter("@GLCompanyName", u.DBValue(u.OverrideBlank(args["glCompany"])), 0, 0);
				d.AddParameter("@OfficeName", u.DBValue(u.OverrideBlank(args["office"])), 0, 0);
				d.AddParameter("@ParentCompanyName", u.DBValue(u.OverrideBlank(args["parentCompany"])), 0, 0);
				// ToShort limits values to -32768..32767, so an out-of-range "70000" is sent as
				// NULL rather than raising an error.
				d.AddParameter("@GetRateFrom", ToShort(u.OverrideBlank(args["getRateFrom"])), 0, 0);
				d.AddParameter("@TimeRateSheetKey", ToIntKey(u.OverrideBlank(args["timeRateSheetKey"])), 0, 0);
				// Decimals parse with invariant culture and NumberStyles.Any. "1,250.50" gives
				// 1250.50, "(5)" gives -5, and a comma used as a decimal point, as in "12,5", is
				// read as a group separator and gives 125.
				d.AddParameter("@HourlyRate", ToDecimal(u.OverrideBlank(args["hourlyRate"])), 0, 0);
				d.AddParameter("@GetMarkupFrom", ToShort(u.OverrideBlank(args["getMarkupFrom"])), 0, 0);
				d.AddParameter("@ItemRateSheetKey", ToIntKey(u.OverrideBlank(args["itemRateSheetKey"])), 0, 0);
				d.AddParameter("@ItemMarkup", ToDecimal(u.OverrideBlank(args["itemMarkup"])), 0, 0);
				d.AddParameter("@IOCommission", ToDecimal(u.OverrideBlank(args["ioCommission"])), 0, 0);
				d.AddParameter("@BCCommission", ToDecimal(u.OverrideBlank(args["bcCommission"])), 0, 0);
				d.AddParameter("@IOBillAt", ToShort(u.OverrideBlank(args["ioBillAt"])), 0, 0);
				d.AddParameter("@BCBillAt", ToShort(u.OverrideBlank(args["bcBillAt"])), 0, 0);
				d.AddParameter("@DefaultBillingMethod", ToShort(u.OverrideBlank(args["defaultBillingMethod"])), 0, 0);
				d.AddParameter("@DefaultARLineFormat", ToShort(u.OverrideBlank(args["defaultARLineFormat"])), 0, 0);
				d.AddParameter("@DefaultFFLineFormat", ToShort(u.OverrideBlank(args["defaultFFLineFormat"])), 0, 0);
				d.AddParameter("@DefaultRetainerKey", ToIntKey(u.OverrideBlank(args["defaultRetainerKey"])), 0, 0);
				d.AddParameter("@OneInvoicePer", ToShort(u.OverrideBlank(args["oneInvoicePer"])), 0, 0);
				d.AddParameter("@DefaultExpensesNotIncluded", ToIntBit(u.OverrideBlank(args["defaultExpensesNotIncluded"])), 0, 0);
				d.AddParameter("@DefaultSalesAccountKey", ToIntKey(u.OverrideBlank(args["defaultSalesAccountKey"])), 0, 0);
				d.AddParameter("@DefaultARAccountKey", ToIntKey(u.OverrideBlank(args["defaultARAccountKey"])), 0, 0);
				d.AddParameter("@SalesTaxKey", ToIntKey(u.OverrideBlank(args["salesTaxKey"])), 0, 0);
				d.AddParameter("@SalesTax2Key", ToIntKey(u.OverrideBlank(args["salesTax2Key"])), 0, 0);
				d.AddParameter("@InvoiceTemplateKey", ToIntKey(u.OverrideBlank(args["invoiceTemplateKey"])), 0, 0);
				d.AddParameter("@EstimateTemplateKey", ToIntKey(u.OverrideBlank(args["estimateTemplateKey"])), 0, 0);
				d.AddParameter("@EstimateLaborTaxable", ToShort(u.OverrideBlank(args["estimateLaborTaxable"])), 0, 0);
				d.AddParameter("@TitleRateSheetKey", ToIntKey(u.OverrideBlank(args["titleRateSheetKey"])), 0, 0);
				d.AddParameter("@DefaultTeamKey", ToIntKey(u.OverrideBlank(args["defaultTeamKey"])), 0, 0);
				d.AddParameter("@NextProjectNum", ToIntKey(u.OverrideBlank(args["nextProjectNum"])), 0, 0);
				d.AddParameter("@NextCampaignNum", ToIntKey(u.OverrideBlank(args["nextCampaignNum"])), 0, 0);
				d.AddParameter("@IncludeRetainerOnClientWorksheet", ToIntBit(u.OverrideBlank(args["includeRetainerOnClientWorksheet"])), 0, 0);
				d.AddParameter("@Overhead", ToIntBit(u.OverrideBlank(args["overhead"])), 0, 0);
				d.AddParameter("@ActiveClient", ToIntBit(u.OverrideBlank(args["activeClient"])), 0, 0);
				d.AddParameter("@DoNotUse", ToIntBit(u.OverrideBlank(args["doNotUse"])), 0, 0);
				d.AddParameter("@CCReceipts", ToIntBit(u.OverrideBlank(args["ccReceipts"])), 0, 0);
				d.AddParameter("@DefaultProjectsNonBillable", ToIntBit(u.OverrideBlank(args["defaultProjectsNonBillable"])), 0, 0);
				d.AddParameter("@FixedFeeAddProjectLine", ToIntBit(u.OverrideBlank(args["fixedFeeAddProjectLine"])), 0, 0);
				d.AddParameter("@ForecastForceToFF", ToIntBit(u.OverrideBlank(args["forecastForceToFF"])), 0, 0);
				d.AddParameter("@AllTrackBudgetTasksOnInvoice", ToIntBit(u.OverrideBlank(args["allTrackBudgetTasksOnInvoice"])), 0, 0);
				d.AddParameter("@LockLaborRate", ToIntBit(u.OverrideBlank(args["lockLaborRate"])), 0, 0);
				d.AddParameter("@LockMarkupFrom", ToIntBit(u.OverrideBlank(args["lockMarkupFrom"])), 0, 0);
				d.AddParameter("@RequireCommentsOnTime", ToIntBit(u.OverrideBlank(args["requireCommentsOnTime"])), 0, 0);
				d.AddParameter("@BillingEmailContactKey", ToIntKey(u.OverrideBlank(args["billingEmailContactKey"])), 0, 0);
				d.AddParameter("@ProjectColor", u.DBValue(u.OverrideBlank(args["projectColor"])), 0, 0);
				d.AddParameter("@LayoutKey", ToIntKey(u.OverrideBlank(args["layoutKey"])), 0, 0);
				d.AddParameter("@AvalaraTaxExempt", ToIntBit(u.OverrideBlank(args["avalaraTaxExempt"])), 0, 0);
				d.AddParameter("@AvalaraTaxExemptReason", u.DBValue(u.OverrideBlank(args["avalaraTaxExemptReason"])), 0, 0);
				d.AddParameter("@AvalaraTaxCodeKey", ToIntKey(u.OverrideBlank(args["avalaraTaxCodeKey"])), 0, 0);
				d.AddParameter("@KeyPeople1", ToIntKey(u.OverrideBlank(args["keyPeople1"])), 0, 0);
				d.AddParameter("@KeyPeople2", ToIntKey(u.OverrideBlank(args["keyPeople2"])), 0, 0);
				d.AddParameter("@KeyPeople3", ToIntKey(u.OverrideBlank(args["keyPeople3"])), 0, 0);
				d.AddParameter("@KeyPeople4", ToIntKey(u.OverrideBlank(args["keyPeople4"])), 0, 0);
				d.AddParameter("@KeyPeople5", ToIntKey(u.OverrideBlank(args["keyPeople5"])), 0, 0);
				d.AddParameter("@KeyPeople6", ToIntKey(u.OverrideBlank(args["keyPeople6"])), 0, 0);
				// Dates parse with invariant culture, so slash forms are read month first. Text
				// that doesn't parse is sent as NULL.
				d.AddParameter("@DateConverted", ToDate(u.OverrideBlank(args["dateConverted"])), 0, 0);
				d.AddParameter("@ParentCompanyDivisionKey", ToIntKey(u.OverrideBlank(args["parentCompanyDivisionKey"])), 0, 0);
				writeToLog("ToolUpdateClient: Executing spApiAIClientUpdate");
				// Every check below reads the DataSet positionally: table 0 and then table 1.
				DataSet ds = d.ExecuteDataset("spApiAIClientUpdate");
				// A null DataSet and a DataSet with no tables are handled the same way. The
				// d.ErrorsHTML detail goes only to the log, and the caller sees a generic message.
				if (ds == null || ds.Tables.Count == 0) { writeToLog("ToolUpdateClient: No response from database - DAL errors: " + d.ErrorsHTML()); return ToolErrorResult(id, "No response from database."); }
				DataTable tE = ds.Tables[0];
				// The error text comes from getCombinedErrorMessage, called with only the fallback
				// wording. It is logged and also returned to the caller.
				if (AItableErrorsExist(tE)) { string err = getCombinedErrorMessage("Client update failed."); writeToLog("ToolUpdateClient: Error - " + err); return ToolErrorResult(id, err); }
				// A missing second table is handled the same as an empty one. When several rows
				// come back, only the first is used.
				if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0) { writeToLog("ToolUpdateClient: No result row returned"); return ToolErrorResult(id, "Client update failed — no result returned."); }
				// If the first row from McpGetRows is not an ASObject, the cast throws and the
				// catch block turns it into an error result.
				ASObject client = (ASObject)McpGetRows(ds.Tables[1])[0];
				ASObject editorData = new ASObject();
				editorData.Add("client", client);
				// Rows in table 0 that passed the error check are returned as warnings, so a save
				// can succeed and still carry messages.
				if (tE.Rows.Count > 0) { writeToLog("ToolUpdateClient: Saved with " + tE.Rows.Count + " warnings"); editorData.Add("warnings", McpGetRows(tE)); }
				// The display lists four fields from the saved row under a "Client Updated"
				// section, along with an instruction string for showing it. It is passed to
				// ToolSuccessResult together with editorData.
				ASObject display = makeDetailDisplay(new object[] {
					makeSection("Client Updated", new object[] {
						makeField("companyName", "Name"),
						makeField("clientId", "Client ID"),
						makeField("billableClient", "Billable Client"),
						makeField("activeClient", "Active Client")
					})
				}, "Show as a confirmation card summarizing the updated client fields.");
				writeToLog("ToolUpdateClient: Updated successfully");
				// Reaching this line means table 0 raised no errors and table 1 had at least one
				// row.
				return ToolSuccessResult(id, editorData, "Client updated.", display);
			}
			catch (Exception ex) { writeToLog("ToolUpdateClient: Exception - " + ex.GetType().Name + ": " + ex.Message); writeToLog("ToolUpdateClient: StackTrace - " + ex.StackTrace); return ToolErrorResult(id, "Internal error: " + ex.Message); }
		}

		/// <summary>
		/// Follows the same steps as ToolUpdateClient but calls spApiAIVendorUpdate with vendor
		/// fields and returns the row under "vendor". It converts flags and keys differently, as
		/// noted below.
		/// </summary>
		private string ToolUpdateVendor(object id, ASObject args)
		{
			// As in the client tool, any failure inside the try becomes an error result carrying
			// the exception message.
			try
			{
				writeToLog("ToolUpdateVendor: Method started");
				string companyName = u.OverrideBlank(args["companyName"]);
				string companyKeyStr = u.OverrideBlank(args["companyKey"]);
				// Either a name or a key must be present; a name alone sends key 0.
				if (companyName.Length == 0 && companyKeyStr.Length == 0) { writeToLog("ToolUpdateVendor: companyName or companyKey is required"); return ToolErrorResult(id, "companyName or companyKey is required."); }
				int companyKey = 0;
				int CompanyKeyTemp;
				// A key that doesn't parse, like "x1", silently stays 0 rather than failing the
				// call.
				if (companyKeyStr.Length > 0 && int.TryParse(companyKeyStr, out CompanyKeyTemp)) { companyKey = CompanyKeyTemp; }
				// Parameters are reset before the first AddParameter call, the same as in the
				// client tool.
				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey", companyKey, 0, 0);
				d.AddParameter("@CompanyName", u.DBValue(companyName), 0, 0);
				// The field this.companyKey goes in as the owner, and the local parsed key goes in
				// as the record key.
				d.AddParameter("@OwnerCompanyKey", this.companyKey, 0, 0);
				d.AddParameter("@UserKey", userKey, 0, 0);
				d.AddParameter("@VendorID", u.DBValue(u.OverrideBlank(args["vendorID"])), 0, 0);
				// Vendor flags use ToBit, which sends a boolean: "yes" gives true, "no" gives
				// false and blank gives NULL. The client tool sends 1/0 integers instead.
				d.AddParameter("@Vendor", ToBit(u.OverrideBlank(args["vendor"])), 0, 0);
				d.AddParameter("@Active", ToBit(u.OverrideBlank(args["active"])), 0, 0);
				d.AddParameter("@ActiveVendor", ToBit(u.OverrideBlank(args["activeVendor"])), 0, 0);
				d.AddParameter("@OverheadVendor", ToBit(u.OverrideBlank(args["overheadVendor"])), 0, 0);
				d.AddParameter("@OnHold", ToBit(u.OverrideBlank(args["onHold"])), 0, 0);
				d.AddParameter("@VendorDownloaded", ToBit(u.OverrideBlank(args["vendorDownloaded"])), 0, 0);
				d.AddParameter("@WebSite", u.DBValue(u.OverrideBlank(args["webSite"])), 0, 0);
				d.AddParameter("@Phone", u.DBValue(u.OverrideBlank(args["phone"])), 0, 0);
				d.AddParameter("@Fax", u.DBValue(u.OverrideBlank(args["fax"])), 0, 0);
				d.AddParameter("@EINNumber", u.DBValue(u.OverrideBlank(args["einNumber"])), 0, 0);
				d.AddParameter("@DBA", u.DBValue(u.OverrideBlank(args["dba"])), 0, 0);
				d.AddParameter("@UseDBAForPayment", ToBit(u.OverrideBlank(args["useDBAForPayment"])), 0, 0);
				d.AddParameter("@UseDBAForPayment1099", ToBit(u.OverrideBlank(args["useDBAForPayment1099"])), 0, 0);
				d.AddParameter("@UseAltAddress", ToBit(u.OverrideBlank(args["useAltAddress"])), 0, 0);
				d.AddParameter("@CurrencyID", u.DBValue(u.OverrideBlank(args["currencyID"])), 0, 0);
				d.AddParameter("@AddressName", u.DBValue(u.OverrideBlank(args["addressName"])), 0, 0);
				d.AddParameter("@Address1", u.DBValue(u.OverrideBlank(args["address1"])), 0, 0);
				d.AddParameter("@Address2", u.DBValue(u.OverrideBlank(args["address2"])), 0, 0);
				d.AddParameter("@Address3", u.DBValue(u.OverrideBlank(args["address3"])), 0, 0);
				d.AddParameter("@City", u.DBValue(u.OverrideBlank(args["city"])), 0, 0);
				d.AddParameter("@State", u.DBValue(u.OverrideBlank(args["state"])), 0, 0);
				d.AddParameter("@PostalCode", u.DBValue(u.OverrideBlank(args["postalCode"])), 0, 0);
				d.AddParameter("@Country", u.DBValue(u.OverrideBlank(args["country"])), 0, 0);
				// Vendor keys use ToInt, not ToIntKey, so "0" and "-1" reach the procedure as
				// numbers instead of NULL.
				d.AddParameter("@PaymentAddressKey", ToInt(u.OverrideBlank(args["paymentAddressKey"])), 0, 0);
				d.AddParameter("@ContactOwnerName", u.DBValue(u.OverrideBlank(args["companyOwner"])), 0, 0);
				d.AddParameter("@DefaultAPApproverName", u.DBValue(u.OverrideBlank(args["defaultAPApprover"])), 0, 0);
				d.AddParameter("@DefaultExpenseAccountKey", ToInt(u.OverrideBlank(args["defaultExpenseAccountKey"])), 0, 0);
				d.AddParameter("@DefaultAPAccountKey", ToInt(u.OverrideBlank(args["defaultAPAccountKey"])), 0, 0);
				d.AddParameter("@VendorSalesTaxKey", ToInt(u.OverrideBlank(args["vendorSalesTaxKey"])), 0, 0);
				d.AddParameter("@VendorSalesTax2Key", ToInt(u.OverrideBlank(args["vendorSalesTax2Key"])), 0, 0);
				d.AddParameter("@DefaultMemo", u.DBValue(u.OverrideBlank(args["defaultMemo"])), 0, 0);
				d.AddParameter("@TermsDays", ToInt(u.OverrideBlank(args["termsDays"])), 0, 0);
				// The percentage is a double, parsed with invariant culture and NumberStyles.Any,
				// so "2.5" gives 2.5 and "1e1" gives 10.
				d.AddParameter("@TermsPercent", ToDouble(u.OverrideBlank(args["termsPercent"])), 0, 0);
				d.AddParameter("@TermsNet", ToInt(u.OverrideBlank(args["termsNet"])), 0, 0);
				// ToByte accepts only 0..255, so "-1" or "300" is sent as NULL.
				d.AddParameter("@Type1099", ToByte(u.OverrideBlank(args["type1099"])), 0, 0);
				// Box1099 is sent as text, unlike Type1099, which is converted to a byte.
				d.AddParameter("@Box1099", u.DBValue(u.OverrideBlank(args["box1099"])), 0, 0);
				d.AddParameter("@FATCAFilingRequirement", ToBit(u.OverrideBlank(args["fatcaFilingRequirement"])), 0, 0);
				d.AddParameter("@AvalaraTaxCodeKey", ToInt(u.OverrideBlank(args["avalaraTaxCodeKey"])), 0, 0);
				d.AddParameter("@POHeaderStandardTextKey", ToInt(u.OverrideBlank(args["poHeaderStandardTextKey"])), 0, 0);
				d.AddParameter("@POFooterStandardTextKey", ToInt(u.OverrideBlank(args["poFooterStandardTextKey"])), 0, 0);
				d.AddParameter("@CCAccepted", ToBit(u.OverrideBlank(args["ccAccepted"])), 0, 0);
				d.AddParameter("@CCAccountKey", ToInt(u.OverrideBlank(args["ccAccountKey"])), 0, 0);
				d.AddParameter("@EmailCCToAddress", u.DBValue(u.OverrideBlank(args["emailCCToAddress"])), 0, 0);
				d.AddParameter("@VCardAccepted", ToBit(u.OverrideBlank(args["vCardAccepted"])), 0, 0);
				d.AddParameter("@OnePaymentPerVoucher", ToBit(u.OverrideBlank(args["onePaymentPerVoucher"])), 0, 0);
				d.AddParameter("@CCPayeeName", u.DBValue(u.OverrideBlank(args["ccPayeeName"])), 0, 0);
				writeToLog("ToolUpdateVendor: Executing spApiAIVendorUpdate");
				// The vendor procedure must return the same two-table layout as the client one,
				// because the checks below read it the same way.
				DataSet ds = d.ExecuteDataset("spApiAIVendorUpdate");
				// An empty DataSet is logged with d.ErrorsHTML, and only a generic message goes to
				// the caller.
				if (ds == null || ds.Tables.Count == 0) { writeToLog("ToolUpdateVendor: No response from database - DAL errors: " + d.ErrorsHTML()); return ToolErrorResult(id, "No response from database."); }
				DataTable tE = ds.Tables[0];
				// Errors detected in table 0 stop the tool before table 1 is read.
				if (AItableErrorsExist(tE)) { string err = getCombinedErrorMessage("Vendor update failed."); writeToLog("ToolUpdateVendor: Error - " + err); return ToolErrorResult(id, err); }
				// The call fails when table 1 is missing or has no rows.
				if (ds.Tables.Count < 2 || ds.Tables[1].Rows.Count == 0) { writeToLog("ToolUpdateVendor: No result row returned"); return ToolErrorResult(id, "Vendor update failed — no result returned."); }
				// Only the first row is used, and a failed cast falls through to the catch block.
				ASObject vendor = (ASObject)McpGetRows(ds.Tables[1])[0];
				ASObject editorData = new ASObject();
				editorData.Add("vendor", vendor);
				// Non-error rows in table 0 are returned as warnings next to the saved vendor.
				if (tE.Rows.Count > 0) { writeToLog("ToolUpdateVendor: Saved with " + tE.Rows.Count + " warnings"); editorData.Add("warnings", McpGetRows(tE)); }
				// This builds a confirmation card like the client one, showing name, vendor ID and
				// the two vendor flags from the saved row.
				ASObject display = makeDetailDisplay(new object[] {
					makeSection("Vendor Updated", new object[] {
						makeField("companyName", "Name"),
						makeField("vendorId", "Vendor ID"),
						makeField("vendor", "Vendor"),
						makeField("activeVendor", "Active Vendor")
					})
				}, "Show as a confirmation card summarizing the updated vendor fields.");
				writeToLog("ToolUpdateVendor: Updated successfully");
				// The vendor row, any warnings and the card are returned in one success result.
				return ToolSuccessResult(id, editorData, "Vendor updated.", display);
			}
			catch (Exception ex) { writeToLog("ToolUpdateVendor: Exception - " + ex.GetType().Name + ": " + ex.Message); writeToLog("ToolUpdateVendor: StackTrace - " + ex.StackTrace); return ToolErrorResult(id, "Internal error: " + ex.Message); }
		}
		// Argument converters for the update tools: a blank or unreadable value goes to the
		// procedure as NULL. Keys of 0 (ToIntKey) mean none; ToIntBit gives 1/0, ToBit true/false.
		private static bool IsTrue(string v) { return v == "1" || v.Equals("true", StringComparison.OrdinalIgnoreCase) || v.Equals("yes", StringComparison.OrdinalIgnoreCase); }
		/// <summary>
		/// The value goes straight to .Length, so the converters expect a non-null string, which
		/// the callers pass from u.OverrideBlank. For example, "TRUE" gives 1 and "nope" gives 0.
		/// </summary>
		private static object ToIntBit(string v) { return v.Length == 0 ? DBNull.Value : (object)(IsTrue(v) ? 1 : 0); }
		/// <summary>
		/// Uses the same truth test as ToIntBit but sends a bool, so "1" gives true and "0" gives
		/// false.
		/// </summary>
		private static object ToBit(string v) { return v.Length == 0 ? DBNull.Value : (object)IsTrue(v); }
		/// <summary>
		/// No blank check is needed here, because int.TryParse fails on an empty string and that
		/// falls through to NULL.
		/// </summary>
		private static object ToIntKey(string v) { int n; return int.TryParse(v, out n) && n > 0 ? (object)n : DBNull.Value; }
		/// <summary>
		/// Default integer parsing allows surrounding spaces, so " 7 " gives 7, but "1,000" and
		/// "7.0" both fail and give NULL.
		/// </summary>
		private static object ToInt(string v) { int n; return int.TryParse(v, out n) ? (object)n : DBNull.Value; }
		/// <summary>
		/// Parsing fails outside -32768..32767, so large codes become NULL rather than being
		/// clipped.
		/// </summary>
		private static object ToShort(string v) { short n; return short.TryParse(v, out n) ? (object)n : DBNull.Value; }
		/// <summary>
		/// Byte parsing rejects negatives and anything above 255, sending NULL in those cases.
		/// </summary>
		private static object ToByte(string v) { byte n; return byte.TryParse(v, out n) ? (object)n : DBNull.Value; }
		/// <summary>
		/// NumberStyles.Any also allows a leading currency symbol, thousands separators and
		/// exponents, which is why "1,250" parses here while ToInt rejects it.
		/// </summary>
		private static object ToDecimal(string v) { decimal n; return decimal.TryParse(v, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out n) ? (object)n : DBNull.Value; }
		/// <summary>
		/// Uses the same style and culture as ToDecimal but returns a double, so very large or very
		/// precise inputs can be rounded where ToDecimal would keep them exact.
		/// </summary>
		private static object ToDouble(string v) { double n; return double.TryParse(v, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out n) ? (object)n : DBNull.Value; }
		/// <summary>
		/// With DateTimeStyles.None, a value without a time parses as midnight, and no time-zone
		/// adjustment is applied.
		/// </summary>
		private static object ToDate(string v) { DateTime n; return DateTime.TryParse(v, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out n) ? (object)n : DBNull.Value; }
	}
}
