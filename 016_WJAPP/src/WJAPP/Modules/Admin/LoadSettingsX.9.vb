' Writes one company's reference data rows by running one stored procedure per call: write-off
' reasons, project billing and project status codes, time-sheet options, sales tax rates, and
' invoice and estimate templates. All seven Protected subs follow the same order:
' RemoveParameters(False) on d, then a run of AddParameter calls that includes @CompanyKey from
' companyKey, then ExecNonQuery with a procedure name. The four subs that use insert procedures
' also call AddIdentity("@oIdentity") just before executing. The project status, time option and
' sales tax subs do not. Every value that is not taken from an argument is a fixed literal.
#Region " Imports "

Imports System.Data.SqlClient

Imports GALTEVIO.Framework
Imports WJ.Database

Imports System.Web
Imports System.Web.HttpContext
Imports System.Math

Imports FluorineFx
Imports WJAPI.Modules


#End Region

Namespace WJAPP.Modules.Admin

	Partial Public Class LoadSettingsX
			Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Variables "

#End Region


#Region " Methods "

		Protected Sub InsertWriteOffReason(ByVal msReasonName As String,
		  ByVal msDescription As String)
			' Runs before the first AddParameter here and in every other sub of this file, so each
			' parameter run starts from the same call.
			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			d.AddParameter("@ReasonName", SqlDbType.VarChar, 100, msReasonName)
			' Of the two text arguments, only the description goes through u.DBValue. msReasonName
			' is bound as given.
			d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(msDescription))
			d.AddParameter("@Active", SqlDbType.Int, 16, 1)
			' @oIdentity is registered after the inputs and just before ExecNonQuery. The billing
			' status, invoice template and estimate template subs place it the same way.
			d.AddIdentity("@oIdentity")

			d.ExecNonQuery("sptWriteOffReasonInsert")
		End Sub

		Protected Sub InsertBillingStatusCode(ByVal msProjectBillingStatusID As String,
			   ByVal msProjectBillingStatus As String, ByVal mlDisplayOrder As String)

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			' The ID and status text use the AddParameter overload without a SqlDbType or size,
			' unlike the typed CompanyKey and DisplayOrder parameters around them.
			d.AddParameter("@ProjectBillingStatusID", msProjectBillingStatusID)
			d.AddParameter("@ProjectBillingStatus", msProjectBillingStatus)
			d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, mlDisplayOrder)
			d.AddParameter("@Active", SqlDbType.Int, 16, 1)
			d.AddIdentity("@oIdentity")

			d.ExecNonQuery("sptProjectBillingStatusInsert")

		End Sub

		''' <summary>
		''' Runs sptProjectStatusUpdate rather than an insert procedure, with no AddIdentity call,
		''' so no key comes back to the caller. The Integer switches go to TinyInt parameters, and
		''' the Long display order goes to an Int parameter.
		''' </summary>
		Protected Sub InsertProjectStatusCode(ByVal msProjectStatusID As String,
			   ByVal msProjectStatus As String, ByVal mlDisplayOrder As Long, ByVal miStatusCategory As Integer,
			   ByVal miIsActive As Integer, ByVal iTimeActive As Integer, ByVal iExpenseActive As Integer,
			   ByVal iIncludeInForecast As Integer, ByVal iLocked As Integer, ByVal iOnHold As Integer)

			d.RemoveParameters(False)

			' @ProjectStatusKey is sent as 0 every time. It is bound before @CompanyKey, which
			' makes this the only sub where CompanyKey is not the first parameter.
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, 16, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			d.AddParameter("@ProjectStatusID", msProjectStatusID)
			d.AddParameter("@ProjectStatus", msProjectStatus)
			d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, mlDisplayOrder)
			d.AddParameter("@StatusCategory", SqlDbType.Int, 16, miStatusCategory)
			' @IsActive takes the caller's miIsActive, while @Active on the next line is fixed at
			' 1. The two are separate, so miIsActive = 0 still sends @Active = 1.
			d.AddParameter("@IsActive", SqlDbType.TinyInt, 16, miIsActive)
			d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@TimeActive", SqlDbType.TinyInt, 16, iTimeActive)
			d.AddParameter("@ExpenseActive", SqlDbType.TinyInt, 16, iExpenseActive)
			d.AddParameter("@Locked", SqlDbType.TinyInt, 16, iLocked)
			d.AddParameter("@OnHold", SqlDbType.TinyInt, 16, iOnHold)
			' @IncludeInForecast is bound last, yet its argument comes before iLocked and iOnHold
			' in the signature. A caller passing arguments by position must follow the signature
			' order, not this binding order.
			d.AddParameter("@IncludeInForecast", SqlDbType.TinyInt, 16, iIncludeInForecast)
			d.ExecNonQuery("sptProjectStatusUpdate")

		End Sub

		Protected Sub InsertTimeOptions(ByVal iShowServicesOnGrid As Integer, ByVal iReqProjectOnTime As Integer,
			   ByVal iReqServiceOnTime As Integer,
			   ByVal iTimeSheetPeriod As Integer, ByVal iStartTimeOn As Integer,
			   ByVal iAllowOverlap As Integer)

			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			d.AddParameter("@ShowServicesOnGrid", SqlDbType.TinyInt, 16, iShowServicesOnGrid)
			d.AddParameter("@ReqProjectOnTime", SqlDbType.TinyInt, 16, iReqProjectOnTime)
			d.AddParameter("@ReqServiceOnTime", SqlDbType.TinyInt, 16, iReqServiceOnTime)
			' @TimeSheetPeriod and @StartTimeOn are Int, while the other caller flags are TinyInt.
			' Only these two can carry values outside the TinyInt range of 0 to 255.
			d.AddParameter("@TimeSheetPeriod", SqlDbType.Int, 16, iTimeSheetPeriod)
            d.AddParameter("@StartTimeOn", SqlDbType.Int, 16, iStartTimeOn)
            d.AddParameter("@AllowOverlap", SqlDbType.TinyInt, 16, iAllowOverlap)
            d.AddParameter("@PrintAsGrid", SqlDbType.TinyInt, 16, 0)
            d.AddParameter("@AllowCustomDates", SqlDbType.TinyInt, 16, 0)
            
			d.ExecNonQuery("sptTimeOptionUpdate")

		End Sub

        Protected Sub InsertSalesTaxRate(ByVal sSalesTaxID As String, ByVal sSalesTaxName As String,
         ByVal sDescription As String, ByVal sPayTo As String, ByVal sPayableGLAccount As String,
         ByVal dTaxRate As Decimal)

            d.RemoveParameters(False)

            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            d.AddParameter("@SalesTaxID", SqlDbType.VarChar, 100, u.DBValue(sSalesTaxID))
            d.AddParameter("@SalesTaxName", SqlDbType.VarChar, 100, u.DBValue(sSalesTaxName))
            d.AddParameter("@Description", SqlDbType.VarChar, 300, u.DBValue(sDescription))
            d.AddParameter("@PayTo", SqlDbType.VarChar, 50, u.DBValue(sPayTo))
            d.AddParameter("@PayableGLAccount", SqlDbType.VarChar, 100, u.DBValue(sPayableGLAccount))
            ' The same sPayableGLAccount fills both @PayableGLAccount and @APPayableGLAccount, so
            ' the two can never differ. For example, passing "2100" sends "2100" for both.
            d.AddParameter("@APPayableGLAccount", SqlDbType.VarChar, 100, u.DBValue(sPayableGLAccount))
            d.AddParameterDec("@TaxRate", dTaxRate)
            d.AddParameter("@Active", SqlDbType.Int, 16, 1)

            d.ExecNonQuery("spLoadStandardSalesTax")

        End Sub

		''' <summary>
		''' Adds one invoice template through sptInvoiceTemplateInsert. Many neighbouring arguments
		''' share the Integer type, so callers must match the signature order exactly; a swapped
		''' pair still compiles and silently sets the wrong switch.
		''' </summary>
		Protected Sub InsertInvoiceTemplate(
		ByVal msTemplateName As String,
		ByVal miShowAmountsAtSummary As Integer,
		ByVal miShowDetailLines As Integer,
		ByVal miShowTime As Integer,
		ByVal miTimeSummaryLevel As Integer,
		ByVal miShowComments As Integer,
		ByVal miShowExpenses As Integer,
		ByVal miShowProjectCustFields As Integer,
		ByVal miShowProjectNumber As Integer,
		ByVal miShowClientProjectNumber As Integer,
		ByVal miShowProjectDescription As Integer,
		ByVal miQtyDescription As Integer,
		ByVal msClientProjectNumberLabel As String,
		ByVal msLabelUserDefined1 As String,
		ByVal msLabelUserDefined2 As String,
		ByVal msLabelUserDefined3 As String,
		ByVal msLabelUserDefined4 As String,
		ByVal msLabelUserDefined5 As String,
		ByVal msLabelUserDefined6 As String,
		ByVal msLabelUserDefined7 As String,
		ByVal msLabelUserDefined8 As String,
		ByVal msLabelUserDefined9 As String,
		ByVal msLabelUserDefined10 As String,
		ByVal msFooterMessage As String,
		ByVal miShowAE As Integer,
		ByVal miShowPM As Integer,
		ByVal miShowClientUserDefined As Integer,
		ByVal miRepeatHeader As Integer,
		ByVal miHidePageNumbers As Integer,
		ByVal miHideZeroReceipts As Integer,
		ByVal miShowLaborHrs As Integer,
		ByVal miShowLaborRate As Integer,
		ByVal miShowTitle As Integer,
		ByVal miGroupLaborDetailBy As Integer,
		ByVal miShowExpDate As Integer,
		ByVal miShowExpDescription As Integer,
		ByVal miShowExpItemDesc As Integer,
		ByVal miShowExpQty As Integer,
		ByVal miShowExpRate As Integer,
		ByVal miShowExpNet As Integer,
		ByVal miShowExpMarkup As Integer,
		ByVal miShowExpGross As Integer,
		ByVal miSortExpBy As Integer,
		ByVal miGroupExpByItem As Integer)

			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			' From TemplateName through FooterMessage, every value goes through u.DBValue. From
			' ShowAE onward, the caller's Integers are bound directly.
			d.AddParameter("@TemplateName", SqlDbType.VarChar, 200, u.DBValue(msTemplateName))
			d.AddParameter("@ShowAmountsAtSummary", SqlDbType.TinyInt, 16, u.DBValue(miShowAmountsAtSummary))
			d.AddParameter("@ShowDetailLines", SqlDbType.TinyInt, 16, u.DBValue(miShowDetailLines))
			d.AddParameter("@ShowTime", SqlDbType.TinyInt, 16, u.DBValue(miShowTime))
			' TimeSummaryLevel, GroupLaborDetailBy and SortExpBy use SmallInt while the other
			' switches use TinyInt. These three are therefore the ones that can carry values above
			' 255 or below 0.
			d.AddParameter("@TimeSummaryLevel", SqlDbType.SmallInt, 16, u.DBValue(miTimeSummaryLevel))
			d.AddParameter("@ShowComments", SqlDbType.TinyInt, 16, u.DBValue(miShowComments))
			d.AddParameter("@ShowExpenses", SqlDbType.TinyInt, 16, u.DBValue(miShowExpenses))
			d.AddParameter("@ShowProjectCustFields", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectCustFields))
			d.AddParameter("@ShowProjectNumber", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectNumber))
			d.AddParameter("@ShowClientProjectNumber", SqlDbType.TinyInt, 16, u.DBValue(miShowClientProjectNumber))
			d.AddParameter("@ShowProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectDescription))
			d.AddParameter("@QtyDescription", SqlDbType.TinyInt, 16, u.DBValue(miQtyDescription))
			d.AddParameter("@ClientProjectNumberLabel", SqlDbType.VarChar, 100, u.DBValue(msClientProjectNumberLabel))
			d.AddParameter("@LabelUserDefined1", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined1))
			d.AddParameter("@LabelUserDefined2", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined2))
			d.AddParameter("@LabelUserDefined3", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined3))
			d.AddParameter("@LabelUserDefined4", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined4))
			d.AddParameter("@LabelUserDefined5", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined5))
			d.AddParameter("@LabelUserDefined6", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined6))
			d.AddParameter("@LabelUserDefined7", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined7))
			d.AddParameter("@LabelUserDefined8", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined8))
			d.AddParameter("@LabelUserDefined9", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined9))
			d.AddParameter("@LabelUserDefined10", SqlDbType.VarChar, 100, u.DBValue(msLabelUserDefined10))
			' The footer is sized 2000, twenty times the 100 allowed for each label above.
			d.AddParameter("@FooterMessage", SqlDbType.VarChar, 2000, u.DBValue(msFooterMessage))

			d.AddParameter("@ShowAE", SqlDbType.TinyInt, 16, miShowAE)
			d.AddParameter("@ShowPM", SqlDbType.TinyInt, 16, miShowPM)
			d.AddParameter("@ShowClientUserDefined", SqlDbType.TinyInt, 16, miShowClientUserDefined)
			d.AddParameter("@RepeatHeader", SqlDbType.TinyInt, 16, miRepeatHeader)

			d.AddParameter("@HidePageNumbers", SqlDbType.TinyInt, 16, miHidePageNumbers)
			d.AddParameter("@HideZeroReceipts", SqlDbType.TinyInt, 16, miHideZeroReceipts)

			d.AddParameter("@ShowLaborHrs", SqlDbType.TinyInt, 16, miShowLaborHrs)
			d.AddParameter("@ShowLaborRate", SqlDbType.TinyInt, 16, miShowLaborRate)
			d.AddParameter("@ShowTitle", SqlDbType.TinyInt, 16, miShowTitle)
			d.AddParameter("@GroupLaborDetailBy", SqlDbType.SmallInt, 16, miGroupLaborDetailBy)

			d.AddParameter("@ShowExpDate", SqlDbType.TinyInt, 16, miShowExpDate)
			d.AddParameter("@ShowExpDescription", SqlDbType.TinyInt, 16, miShowExpDescription)
			d.AddParameter("@ShowExpItemDesc", SqlDbType.TinyInt, 16, miShowExpItemDesc)
			d.AddParameter("@ShowExpQty", SqlDbType.TinyInt, 16, miShowExpQty)
			d.AddParameter("@ShowExpRate", SqlDbType.TinyInt, 16, miShowExpRate)
			d.AddParameter("@ShowExpNet", SqlDbType.TinyInt, 16, miShowExpNet)
			d.AddParameter("@ShowExpMarkup", SqlDbType.TinyInt, 16, miShowExpMarkup)
			d.AddParameter("@ShowExpGross", SqlDbType.TinyInt, 16, miShowExpGross)
			d.AddParameter("@SortExpBy", SqlDbType.SmallInt, 16, miSortExpBy)
			d.AddParameter("@GroupExpByItem", SqlDbType.TinyInt, 16, miGroupExpByItem)

			' From here through @ShowCampaign the values are fixed: @ShowZeroTaxes is 1 and the
			' rest are 0, so templates added by this sub cannot set them. @Active then sends 1.
			d.AddParameter("@ShowZeroTaxes", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@ShowLineQuantityRate", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@HideCompanyName", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@HideClientName", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@ShowProduct", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@ShowDivision", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@ShowBillingSummary", SqlDbType.TinyInt, 16, 0)

			d.AddParameter("@ShowExpComments", SqlDbType.TinyInt, 16, 0)
            d.AddParameter("@ShowCampaign", SqlDbType.TinyInt, 16, 0)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)

			d.AddIdentity("@oIdentity")

            d.ExecNonQuery("sptInvoiceTemplateInsert")

		End Sub

		''' <summary>
		''' Adds one estimate template through sptEstimateTemplateInsert. Caller values cover the
		''' display mode, the quantity, rate and detail switches, and the footer and contingency
		''' text. Every other setting is a fixed literal below.
		''' </summary>
		Protected Sub InsertEstimateTemplate(
		ByVal msTemplateName As String,
		ByVal miEstDisplayMode As Integer,
		ByVal miEstShowQuantity As Integer,
		ByVal miEstShowSubTasks As Integer,
		ByVal miEstShowZeroAmounts As Integer,
		ByVal miEstShowDetail As Integer,
		ByVal miEstShowQuantityText As Integer,
		ByVal miEstBreakoutExpenses As Integer,
		ByVal miEstShowRate As Integer,
		ByVal miEstShowExpRate As Integer,
		ByVal miEstShowExpQuantity As Integer,
		ByVal miShowProjectDescription As Integer, _
		ByVal miGroupByBillingItem As Integer, _
		ByVal miShowAmountOnSummary As Integer, _
		ByVal msFooterText As String, _
		ByVal msContingencyText As String)

			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			d.AddParameter("@TemplateName", SqlDbType.VarChar, 200, u.DBValue(msTemplateName))
			' EstDisplayMode is the only SmallInt among the estimate switches; the others are
			' TinyInt.
			d.AddParameter("@EstDisplayMode", SqlDbType.SmallInt, 16, u.DBValue(miEstDisplayMode))
			d.AddParameter("@EstShowQuantity", SqlDbType.TinyInt, 16, u.DBValue(miEstShowQuantity))
			' The binding order differs from the signature order. EstShowRate, EstShowExpQuantity
			' and EstShowExpRate are bound right after EstShowQuantity, although they come later
			' in the parameter list.
			d.AddParameter("@EstShowRate", SqlDbType.TinyInt, 16, u.DBValue(miEstShowRate))
			d.AddParameter("@EstShowExpQuantity", SqlDbType.TinyInt, 16, u.DBValue(miEstShowExpQuantity))
			d.AddParameter("@EstShowExpRate", SqlDbType.TinyInt, 16, u.DBValue(miEstShowExpRate))

			d.AddParameter("@EstShowSubTasks", SqlDbType.TinyInt, 16, u.DBValue(miEstShowSubTasks))
			d.AddParameter("@EstShowZeroAmounts", SqlDbType.TinyInt, 16, u.DBValue(miEstShowZeroAmounts))
			' @EstShowZeroTaxes has no matching argument and is sent as 1 on every call.
			d.AddParameter("@EstShowZeroTaxes", SqlDbType.TinyInt, 16, 1)

			d.AddParameter("@EstShowDetail", SqlDbType.TinyInt, 16, u.DBValue(miEstShowDetail))
			d.AddParameter("@EstShowQuantityText", SqlDbType.TinyInt, 16, u.DBValue(miEstShowQuantityText))
			d.AddParameter("@EstBreakoutExpenses", SqlDbType.TinyInt, 16, u.DBValue(miEstBreakoutExpenses))

			' FooterText is the only Text parameter in this file and is sized Integer.MaxValue, so
			' it is not bounded like the 1000-character ContingencyText.
			d.AddParameter("@FooterText", SqlDbType.Text, Integer.MaxValue, u.DBValue(msFooterText))
			d.AddParameter("@ShowProjectDescription", SqlDbType.TinyInt, 16, u.DBValue(miShowProjectDescription))
			d.AddParameter("@GroupByBillingItem", SqlDbType.TinyInt, 16, u.DBValue(miGroupByBillingItem))
			d.AddParameter("@ShowAmountOnSummary", SqlDbType.TinyInt, 16, u.DBValue(miShowAmountOnSummary))
			d.AddParameter("@ContingencyText", SqlDbType.VarChar, 1000, u.DBValue(msContingencyText))
			d.AddParameter("@RepeatHeader", SqlDbType.TinyInt, 16, 0)
			' @ShowApproverName is fixed at 1 and @RepeatHeader at 0; callers of this sub cannot
			' change either.
			d.AddParameter("@ShowApproverName", SqlDbType.TinyInt, 16, 1)

			' Unlike InsertInvoiceTemplate, the ten user-defined labels are sent as DBNull.Value
			' rather than taken from arguments, so no label text is passed for estimates.
			d.AddParameter("@LabelUserDefined1", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined2", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined3", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined4", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined5", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined6", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined7", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined8", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined9", SqlDbType.VarChar, 100, DBNull.Value)
			d.AddParameter("@LabelUserDefined10", SqlDbType.VarChar, 100, DBNull.Value)

			' The remaining switches through @HideEstimateApprovalLine are fixed at 0, and @Active
			' follows as 1.
			d.AddParameter("@HideCompanyName", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@HideClientName", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@ShowEstimateNumber", SqlDbType.TinyInt, 16, 0)

			d.AddParameter("@EstShowProduct", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@EstShowDivision", SqlDbType.TinyInt, 16, 0)

			d.AddParameter("@KeepFooterTogether", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@ShowLaborExpenseSubtotals", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@HidePageNumbers", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@CompareToOriginal", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@HideEstimateApprovalLine", SqlDbType.TinyInt, 16, 0)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)

			d.AddIdentity("@oIdentity")

			d.ExecNonQuery("sptEstimateTemplateInsert")

		End Sub

#End Region

	End Class


End Namespace
