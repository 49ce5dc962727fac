/*
 * Seeds a company's default setup records (project status codes, time options, sales tax rates,
 * invoice templates and estimate templates) by calling stored procedures through the shared data
 * helper d, with every call scoped by the class's companyKey. The status, invoice-template and
 * estimate-template methods first look up an existing row by ID or name and write only when the
 * lookup returns no rows, so running them again leaves existing records untouched. The
 * time-options and sales-tax methods skip that lookup and call their procedure every time. Each
 * method clears d's parameters before building its own list, because d is shared across all these
 * calls and leftover parameters would otherwise be sent with the next procedure.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data;
using System.Data.SqlClient;
using System.Xml.Xsl;

using MELVOTRO;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.Admin
{
	public partial class LoadSettings : RemoteObjectHandler
	{
		/// <summary>
		/// Adds one project status for the company only when sptProjectStatusGetByID finds no row
		/// for the given ID; an existing status keeps its stored values and is not overwritten. The
		/// lookup sends the ID through u.OverrideBlank with an empty-string fallback, while the
		/// write sends msProjectStatusID as passed in. mlDisplayOrder is a long but is sent as an
		/// Int parameter.
		/// </summary>
		protected void InsertProjectStatusCode
			(string msProjectStatusID
			, string msProjectStatus
			, long mlDisplayOrder
			, int miStatusCategory
			, int miIsActive
			, int iTimeActive
			, int iExpenseActive
			, int iIncludeInForecast
			, int iLocked
			, int iOnHold)
		{
			// Clears whatever the previous call left in d, so the lookup carries only the company
			// and ID parameters.
			d.RemoveParameters(false);
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@ProjectStatusID", u.OverrideBlank(msProjectStatusID, ""));

			// The returned table is used only for its row count; no column of it is read.
			DataTable dt = d.ExecuteDataTable("sptProjectStatusGetByID");

			// An empty result means the ID is not yet defined for this company, which is the only
			// case in which anything is written.
			if ((dt.Rows.Count == 0))
			{
				// The lookup parameters must be dropped before the full parameter set for
				// sptProjectStatusUpdate is built.
				d.RemoveParameters();
				// No row exists yet, so the key is sent as d.ZeroValue and the creation goes
				// through the update procedure.
				d.AddParameter("@ProjectStatusKey", d.ZeroValue);
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
				d.AddParameter("@ProjectStatusID", msProjectStatusID);
				d.AddParameter("@ProjectStatus", msProjectStatus);
				d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, mlDisplayOrder);
				d.AddParameter("@StatusCategory", SqlDbType.Int, 16, miStatusCategory);
				d.AddParameter("@IsActive", SqlDbType.TinyInt, 16, miIsActive);
				// @Active is always 1 here, separate from @IsActive, which comes from the caller's
				// miIsActive.
				d.AddParameter("@Active", 1);
				d.AddParameter("@TimeActive", SqlDbType.TinyInt, 16, iTimeActive);
				d.AddParameter("@ExpenseActive", SqlDbType.TinyInt, 16, iExpenseActive);
				d.AddParameter("@Locked", SqlDbType.TinyInt, 16, iLocked);
				d.AddParameter("@OnHold", SqlDbType.TinyInt, 16, iOnHold);
				d.AddParameter("@IncludeInForecast", SqlDbType.TinyInt, 16, iIncludeInForecast);
				d.ExecNonQuery("sptProjectStatusUpdate");
			}
		}

		/// <summary>
		/// Sends the company's time-entry options in one call to sptTimeOptionUpdate with no
		/// existence check, so every call reaches the procedure. The caller supplies six of the
		/// values, and PrintAsGrid and AllowCustomDates are always sent as d.ZeroValue.
		/// </summary>
		protected void InsertTimeOptions
			(int iShowServicesOnGrid
			, int iReqProjectOnTime
			, int iReqServiceOnTime
			, int iTimeSheetPeriod
			, int iStartTimeOn
			, int iAllowOverlap)
		{
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
			d.AddParameter("@ShowServicesOnGrid", SqlDbType.TinyInt, 16, iShowServicesOnGrid);
			d.AddParameter("@ReqProjectOnTime", SqlDbType.TinyInt, 16, iReqProjectOnTime);
			d.AddParameter("@ReqServiceOnTime", SqlDbType.TinyInt, 16, iReqServiceOnTime);
			d.AddParameter("@TimeSheetPeriod", SqlDbType.Int, 16, iTimeSheetPeriod);
			d.AddParameter("@StartTimeOn", SqlDbType.Int, 16, iStartTimeOn);
			d.AddParameter("@AllowOverlap", SqlDbType.TinyInt, 16, iAllowOverlap);
			// These two options have no matching method parameter, so every call sends zero for
			// them.
			d.AddParameter("@PrintAsGrid", d.ZeroValue);
			d.AddParameter("@AllowCustomDates", d.ZeroValue);

			d.ExecNonQuery("sptTimeOptionUpdate");
		}

		/// <summary>
		/// Calls spLoadStandardSalesTax for one tax rate on every invocation, with no lookup first.
		/// Each text value goes through u.DBValue before being bound to a VarChar parameter, and
		/// the rate is bound through AddParameterDec.
		/// </summary>
		protected void InsertSalesTaxRate
			(string sSalesTaxID
			, string sSalesTaxName
			, string sDescription
			, string sPayTo
			, string sPayableGLAccount
			, decimal dTaxRate)
		{
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
			d.AddParameter("@SalesTaxID", SqlDbType.VarChar, 100, u.DBValue(sSalesTaxID));
			d.AddParameter("@SalesTaxName", SqlDbType.VarChar, 100, u.DBValue(sSalesTaxName));
			d.AddParameter("@Description", SqlDbType.VarChar, 300, u.DBValue(sDescription));
			d.AddParameter("@PayTo", SqlDbType.VarChar, 50, u.DBValue(sPayTo));
			d.AddParameter("@PayableGLAccount", SqlDbType.VarChar, 100, u.DBValue(sPayableGLAccount));
			// The same sPayableGLAccount value fills both @PayableGLAccount and
			// @APPayableGLAccount, so the two accounts always match.
			d.AddParameter("@APPayableGLAccount", SqlDbType.VarChar, 100, u.DBValue(sPayableGLAccount));
			d.AddParameterDec("@TaxRate", dTaxRate);
			// Every rate loaded here is sent as active, because @Active is 1 regardless of the
			// arguments.
			d.AddParameter("@Active", 1);
			d.ExecNonQuery("spLoadStandardSalesTax");
		}

		/// <summary>
		/// Adds an invoice template under msTemplateName only when sptInvoiceTemplateByTemplateName
		/// returns no rows for the company, so an existing template with that name is left
		/// unchanged. The caller's flags and labels are bound in the same order as the method
		/// parameters, followed by a block of fixed defaults, an identity output, and the insert
		/// call.
		/// </summary>
		protected void InsertInvoiceTemplate
			(string msTemplateName
			, int miShowAmountsAtSummary
			, int miShowDetailLines
			, int miShowTime
			, int miTimeSummaryLevel
			, int miShowComments
			, int miShowExpenses
			, int miShowProjectCustFields
			, int miShowProjectNumber
			, int miShowClientProjectNumber
			, int miShowProjectDescription
			, int miQtyDescription
			, string msClientProjectNumberLabel
			, string msLabelUserDefined1
			, string msLabelUserDefined2
			, string msLabelUserDefined3
			, string msLabelUserDefined4
			, string msLabelUserDefined5
			, string msLabelUserDefined6
			, string msLabelUserDefined7
			, string msLabelUserDefined8
			, string msLabelUserDefined9
			, string msLabelUserDefined10
			, string msFooterMessage
			, int miShowAE
			, int miShowPM
			, int miShowClientUserDefined
			, int miRepeatHeader
			, int miHidePageNumbers
			, int miHideZeroReceipts
			, int miShowLaborHrs
			, int miShowLaborRate
			, int miShowTitle
			, int miGroupLaborDetailBy
			, int miShowExpDate
			, int miShowExpDescription
			, int miShowExpItemDesc
			, int miShowExpQty
			, int miShowExpRate
			, int miShowExpNet
			, int miShowExpMarkup
			, int miShowExpGross
			, int miSortExpBy
			, int miGroupExpByItem
		)
		{
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey);
			// The lookup sends the name through u.OverrideBlank, while the insert sends it through
			// u.DBValue.
			d.AddParameter("@TemplateName", u.OverrideBlank(msTemplateName, ""));
			DataTable dt = d.ExecuteDataTable("sptInvoiceTemplateByTemplateName");

			if ((dt.Rows.Count == 0))
			{
				// The lookup's parameters are cleared so the insert gets only its own named list.
				d.RemoveParameters();
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
				d.AddParameter("@TemplateName", SqlDbType.VarChar, 200, u.DBValue(msTemplateName));
				d.AddParameter("@ShowAmountsAtSummary", SqlDbType.TinyInt, 16, u.DBValue(miShowAmountsAtSummary));
				d.AddParameter("@ShowDetailLines", SqlDbType.TinyInt, 16, u.DBValue(miShowDetailLines));
				d.AddParameter("@ShowTime", SqlDbType.TinyInt, 16, u.DBValue(miShowTime));
				// TimeSummaryLevel is bound as SmallInt rather than TinyInt, so it can carry
				// values beyond a simple on/off flag; GroupLaborDetailBy and SortExpBy are also
				// SmallInt.
				d.AddParameter("@TimeSummaryLevel", SqlDbType.SmallInt, 16, u.DBValue(miTimeSummaryLevel));
				d.AddParameter("@ShowComments", SqlDbType.TinyInt, 16, u.DBValue(miShowComments));
				d.AddParameter("@ShowExpenses", SqlDbType.TinyInt, 16, u.DBValue(miShowExpenses));
				d.AddParameter("@ShowProjectCustFields", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectCustFields));
				d.AddParameter("@ShowProjectNumber", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectNumber));
				d.AddParameter("@ShowClientProjectNumber", SqlDbType.TinyInt, 16, u.DBValue(miShowClientProjectNumber));
				d.AddParameter("@ShowProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectDescription));
				d.AddParameter("@QtyDescription", SqlDbType.TinyInt, 16, u.DBValue(miQtyDescription));
				d.AddParameter("@ClientProjectNumberLabel", SqlDbType.VarChar, 100, u.DBValue(msClientProjectNumberLabel));
				d.AddParameter("@LabelUserDefined1", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined1));
				d.AddParameter("@LabelUserDefined2", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined2));
				d.AddParameter("@LabelUserDefined3", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined3));
				d.AddParameter("@LabelUserDefined4", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined4));
				d.AddParameter("@LabelUserDefined5", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined5));
				d.AddParameter("@LabelUserDefined6", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined6));
				d.AddParameter("@LabelUserDefined7", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined7));
				d.AddParameter("@LabelUserDefined8", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined8));
				d.AddParameter("@LabelUserDefined9", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined9));
				d.AddParameter("@LabelUserDefined10", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined10));
				// The footer message gets a 2000-character VarChar, larger than the 100-character
				// label fields above it.
				d.AddParameter("@FooterMessage", SqlDbType.VarChar, 2000, u.DBValue(msFooterMessage));
				// From here on the caller's integers are bound directly, without u.DBValue.
				d.AddParameter("@ShowAE", SqlDbType.TinyInt, 16, miShowAE);
				d.AddParameter("@ShowPM", SqlDbType.TinyInt, 16, miShowPM);
				d.AddParameter("@ShowClientUserDefined", SqlDbType.TinyInt, 16, miShowClientUserDefined);
				d.AddParameter("@RepeatHeader", SqlDbType.TinyInt, 16, miRepeatHeader);
				d.AddParameter("@HidePageNumbers", SqlDbType.TinyInt, 16, miHidePageNumbers);
				d.AddParameter("@HideZeroReceipts", SqlDbType.TinyInt, 16, miHideZeroReceipts);
				d.AddParameter("@ShowLaborHrs", SqlDbType.TinyInt, 16, miShowLaborHrs);
				d.AddParameter("@ShowLaborRate", SqlDbType.TinyInt, 16, miShowLaborRate);
				d.AddParameter("@ShowTitle", SqlDbType.TinyInt, 16, miShowTitle);
				d.AddParameter("@GroupLaborDetailBy", SqlDbType.SmallInt, 16, miGroupLaborDetailBy);
				d.AddParameter("@ShowExpDate", SqlDbType.TinyInt, 16, miShowExpDate);
				d.AddParameter("@ShowExpDescription", SqlDbType.TinyInt, 16, miShowExpDescription);
				d.AddParameter("@ShowExpItemDesc", SqlDbType.TinyInt, 16, miShowExpItemDesc);
				d.AddParameter("@ShowExpQty", SqlDbType.TinyInt, 16, miShowExpQty);
				d.AddParameter("@ShowExpRate", SqlDbType.TinyInt, 16, miShowExpRate);
				d.AddParameter("@ShowExpNet", SqlDbType.TinyInt, 16, miShowExpNet);
				d.AddParameter("@ShowExpMarkup", SqlDbType.TinyInt, 16, miShowExpMarkup);
				d.AddParameter("@ShowExpGross", SqlDbType.TinyInt, 16, miShowExpGross);
				d.AddParameter("@SortExpBy", SqlDbType.SmallInt, 16, miSortExpBy);
				d.AddParameter("@GroupExpByItem", SqlDbType.TinyInt, 16, miGroupExpByItem);
				// These options have no method parameter: ShowZeroTaxes and Active are fixed at 1,
				// and the rest in this block are fixed at d.ZeroValue.
				d.AddParameter("@ShowZeroTaxes", 1);
				d.AddParameter("@ShowLineQuantityRate", d.ZeroValue);
				d.AddParameter("@HideCompanyName", d.ZeroValue);
				d.AddParameter("@HideClientName", d.ZeroValue);
				d.AddParameter("@ShowProduct", d.ZeroValue);
				d.AddParameter("@ShowDivision", d.ZeroValue);
				d.AddParameter("@ShowBillingSummary", d.ZeroValue);
				d.AddParameter("@ShowExpComments", d.ZeroValue);
				d.AddParameter("@ShowCampaign", d.ZeroValue);
				d.AddParameter("@Active", 1);
				// Registers the @oIdentity output parameter for the insert; nothing in this method
				// reads it afterwards.
				d.AddIdentity("@oIdentity");
				d.ExecNonQuery("sptInvoiceTemplateInsert");
			}
		}
		/// <summary>
		/// Adds an estimate template under msTemplateName only when
		/// sptEstimateTemplateGetByTemplateName returns no rows for the company. Parameters are
		/// bound by name, so the insert list may follow a different order from the method's
		/// parameters; for example, the rate flags are added right after EstShowQuantity.
		/// </summary>
		protected void InsertEstimateTemplate
			(string msTemplateName
			, int miEstDisplayMode
			, int miEstShowQuantity
			, int miEstShowSubTasks
			, int miEstShowZeroAmounts
			, int miEstShowDetail
			, int miEstShowQuantityText
			, int miEstBreakoutExpenses
			, int miEstShowRate
			, int miEstShowExpRate
			, int miEstShowExpQuantity
			, int miShowProjectDescription
			, int miGroupByBillingItem
			, int miShowAmountOnSummary
			, string msFooterText
			, string msContingencyText)
		{
			d.RemoveParameters();
			d.AddParameter("@CompanyKey", companyKey);
			d.AddParameter("@TemplateName", u.OverrideBlank(msTemplateName, ""));
			// The square brackets quote the procedure name as a T-SQL identifier and do not change
			// which procedure runs.
			DataTable dt = d.ExecuteDataTable("[sptEstimateTemplateGetByTemplateName]");
			if ((dt.Rows.Count == 0))
			{
				d.RemoveParameters();
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey);
				d.AddParameter("@TemplateName", SqlDbType.VarChar, 200, u.DBValue(msTemplateName));
				d.AddParameter("@EstDisplayMode", SqlDbType.SmallInt, 16, u.DBValue(miEstDisplayMode));
				d.AddParameter("@EstShowQuantity", SqlDbType.TinyInt, 16, u.DBValue(miEstShowQuantity));
				d.AddParameter("@EstShowRate", SqlDbType.TinyInt, 16, u.DBValue(miEstShowRate));
				d.AddParameter("@EstShowExpQuantity", SqlDbType.TinyInt, 16, u.DBValue(miEstShowExpQuantity));
				d.AddParameter("@EstShowExpRate", SqlDbType.TinyInt, 16, u.DBValue(miEstShowExpRate));
				d.AddParameter("@EstShowSubTasks", SqlDbType.TinyInt, 16, u.DBValue(miEstShowSubTasks));
				d.AddParameter("@EstShowZeroAmounts", SqlDbType.TinyInt, 16, u.DBValue(miEstShowZeroAmounts));
				// EstShowZeroTaxes, RepeatHeader and ShowApproverName are constants (1, 0 and 1)
				// but still go through u.DBValue like the caller's values.
				d.AddParameter("@EstShowZeroTaxes", SqlDbType.TinyInt, 16, u.DBValue(1));
				d.AddParameter("@EstShowDetail", SqlDbType.TinyInt, 16, u.DBValue(miEstShowDetail));
				d.AddParameter("@EstShowQuantityText", SqlDbType.TinyInt, 16, u.DBValue(miEstShowQuantityText));
				d.AddParameter("@EstBreakoutExpenses", SqlDbType.TinyInt, 16, u.DBValue(miEstBreakoutExpenses));
				// The footer is bound as Text with int.MaxValue as its size, so this method
				// applies no length cap, unlike the 1000-character VarChar used for the
				// contingency text.
				d.AddParameter("@FooterText", SqlDbType.Text, int.MaxValue, u.DBValue(msFooterText));
				d.AddParameter("@ShowProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectDescription));
				d.AddParameter("@GroupByBillingItem", SqlDbType.TinyInt, 16, u.DBValue(miGroupByBillingItem));
				d.AddParameter("@ShowAmountOnSummary", SqlDbType.TinyInt, 16, u.DBValue(miShowAmountOnSummary));
				d.AddParameter("@ContingencyText", SqlDbType.VarChar, 1000, u.DBValue(msContingencyText));
				d.AddParameter("@RepeatHeader", SqlDbType.TinyInt, 16, u.DBValue(0));
				d.AddParameter("@ShowApproverName", SqlDbType.TinyInt, 16, u.DBValue(1));
				// The ten user-defined labels are always sent as DBNull.Value, unlike the invoice
				// template, where the caller supplies them.
				d.AddParameter("@LabelUserDefined1", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined2", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined3", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined4", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined5", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined6", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined7", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined8", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined9", SqlDbType.VarChar, 100, DBNull.Value);
				d.AddParameter("@LabelUserDefined10", SqlDbType.VarChar, 100, DBNull.Value);
				// The remaining display options have no method parameter and are always sent as
				// zero.
				d.AddParameter("@HideCompanyName", d.ZeroValue); 
				d.AddParameter("@HideClientName", d.ZeroValue);
				d.AddParameter("@ShowEstimateNumber", d.ZeroValue); 
				d.AddParameter("@EstShowProduct", d.ZeroValue); 
				d.AddParameter("@EstShowDivision", d.ZeroValue); 
				d.AddParameter("@KeepFooterTogether", d.ZeroValue);
				d.AddParameter("@ShowLaborExpenseSubtotals", d.ZeroValue);
				d.AddParameter("@HidePageNumbers", d.ZeroValue);
				d.AddParameter("@CompareToOriginal", d.ZeroValue);
				d.AddParameter("@HideEstimateApprovalLine", d.ZeroValue);
				// New estimate templates are always created active.
				d.AddParameter("@Active", 1);
				d.AddIdentity("@oIdentity");
				d.ExecNonQuery("sptEstimateTemplateInsert");
			}
		}
	}
}
