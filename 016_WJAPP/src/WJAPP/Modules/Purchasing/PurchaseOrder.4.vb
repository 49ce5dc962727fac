' Saves a purchase order header from the client request and, in the same database transaction,
' either adds one detail line from the request or turns a chosen set of estimate expenses into
' detail lines. The SingleExpense flag picks between those two paths. Stored procedures do every
' write, and their negative return values are mapped to numbered error codes. Any such error rolls
' the transaction back, and commit happens only when no error was appended. After commit the code
' saves custom fields, recalculates totals, logs the event, may attach budget warnings and may run
' the approver update, then returns the order key.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.SqlClient


Imports com.TheSilentGroup.Fluorine
Imports u = GALTEVIO.Framework.Util
Imports Ntk.Edi.Vics

Imports GALTEVIO.Framework
Imports WJAPP.Framework.Entity
Imports GALTEVIO.Framework.Reporting
Imports nsoftware.InEBank
Imports WJAPI_NET
Imports WJAPP.API.Internal
Imports System.Math
Imports GALTEVIO.Framework.Reports.PO
Imports GALTEVIO.Framework.Reports
Imports Aspose.Pdf.Plugins
Imports Aspose.Pdf
Imports System.Web
Imports WJAPP.Framework.Workflow

#End Region ' "Imports"

Namespace WJAPP.Modules.Purchasing

	Partial Public Class PurchaseOrder
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Implements GALTEVIO.Framework.IValidation

#Region " Insert   "

#End Region

#Region " Update   "


		''' <summary>
		''' Returns the response built by setResponse, with the saved purchase order key under
		''' "key"; a non-positive key means the header save failed, and -9999 means an exception was
		''' thrown. The order is temp table, transaction, header, address, detail or expense lines,
		''' commit, then post-commit work, with each later step guarded by key &gt; 0 and
		''' errorsExist. Other results go to Me.data, because the local variable data (the
		''' PurchaseOrder object from the request) hides that member.
		''' </summary>
		Function updateAddData(ByVal request As ASObject) As ASObject

			' Set only by the single-expense path; it stays 0 in the estimate path, which keeps
			' detail custom fields from being saved there.
			Dim detailKey As Long
			' initRequest fills parms; when it returns False the method stops and returns response
			' as it stands.
			If Not initRequest(request, True) Then Return response
			' Holds the header fields and, on the single-expense path, also the fields of the one
			' detail line.
			Dim data As ASObject = parms.Item("PurchaseOrder")
			' Read only when SingleExpense is false; each element must expose
			' EstimateTaskExpenseKey.
			Dim estimatedExpenses As Array = parms.Item("EstimatedExpenses")
			' True saves one detail line from the request fields; False converts the estimate
			' expenses listed in EstimatedExpenses.
			Dim singleExpense As Boolean = u.OverrideBlank(parms.Item("SingleExpense"), False)
			' Both rates start at 1, so the cost conversion below is neutral if they are never
			' replaced.
			Dim fromExchangeRate As Double = 1
			Dim toExchangeRate As Double = 1
			Dim purchasedBudget As Long = 0
			' Used as a flag: it becomes 1 only when the project budget check fails, and then the
			' detail line is not written.
			Dim noLinesInserted As Long = 0
			' Only existing orders, with a positive key, are access-checked; a key of 0 saves a
			' new order.
			Dim dataKey As Integer = u.OverrideBlank(data.Item("PurchaseOrderKey"), 0)
			If dataKey > 0 Then
				If Not checkAccess("tPurchaseOrder", dataKey) Then Return setResponseAccessDenied()
			End If

#Region "Insert and update Detail "
			Dim key As Long
			Dim comments As String = ""
			Dim sqlCreateTempTable As String
			Dim estimateName As String = ""
			' POCheckBudget from the preference row; a value of 1 turns on the over-budget check
			' before a single detail line is saved. With no preference row it stays 0.
			Dim prefRow As DataRow = f.GetPreferenceRow(companyKey)
			If prefRow IsNot Nothing Then
				purchasedBudget = u.OverrideNull(prefRow.Item("POCheckBudget"), 0)
			End If
			' Filled near the end from the POApproverLowerLimit parameter, not from the budget
			' check.
			Dim budgetWarning As Boolean
			Try

				' When both currency IDs match, PExchangeRate is forced to ExchangeRate so the
				' conversion ratio is exactly 1; with ExchangeRate 1.25 both rates become 1.25 and
				' PTotalCost equals TotalCost.
				If u.OverrideBlank(data.Item("CurrencyID"), "") = u.OverrideBlank(data.Item("PCurrencyID"), "") Then
					data.Item("PExchangeRate") = u.OverrideBlank(data.Item("ExchangeRate"), 1, "", 6)
				End If
				' These two rates are reused later to convert TotalCost and GrossAmount into the P
				' currency.
				fromExchangeRate = u.OverrideBlank(data.Item("ExchangeRate"), 1, "", 6)
				toExchangeRate = u.OverrideBlank(data.Item("PExchangeRate"), 1, "", 6)
				' Keeps the connection open across the following commands, because the local temp
				' table #tExpense lives only as long as the session that created it and is read
				' later by the expense conversion. It is set back to True after the commit.
				dataConnection.AutoCloseConnection = False

				' Created before BeginTransaction; the identity column numbers the expenses in the
				' order they are inserted later.
				If Not singleExpense Then
					sqlCreateTempTable = "CREATE TABLE #tExpense " _
					   + "(ExpenseKey int identity(1,1), " _
					   + "EstimateTaskExpenseKey int null, " _
					   + "EstimateKey int null) "

					' Clears the parameters of the previous command; the same call comes before
					' every command in this method.
					dataConnection.RemoveParameters(False)
					dataConnection.ExecNonQuery(CommandType.Text, sqlCreateTempTable, True)
				End If

				' Everything from the header save through the detail or expense lines runs in this
				' one transaction and is committed or rolled back together.
				dataConnection.BeginTransaction()

				dataConnection.RemoveParameters(False)
				' A PurchaseOrderKey of 0 is sent for a new order; the procedure's return value is
				' taken as the saved key.
				dataConnection.AddParameter("@PurchaseOrderKey", u.OverrideBlank(data.Item("PurchaseOrderKey"), 0))
				dataConnection.AddParameter("@POKind", u.OverrideBlank(data.Item("POKind"), 0))
				dataConnection.AddParameter("@PurchaseOrderTypeKey", u.OverrideBlank(data.Item("PurchaseOrderTypeKey"), 0))
				dataConnection.AddParameter("@CompanyKey", companyKey)
				dataConnection.AddParameter("@PurchaseOrderNumber", u.DBValue(data.Item("PurchaseOrderNumber")))
				dataConnection.AddParameter("@VendorKey", u.OverrideBlank(data.Item("VendorKey"), 0))
				dataConnection.AddParameter("@ProjectKey", u.OverrideBlank(data.Item("ProjectKey"), 0))
				dataConnection.AddParameter("@TaskKey", u.OverrideBlank(data.Item("TaskKey"), 0))
				dataConnection.AddParameter("@ItemKey", u.OverrideBlank(data.Item("ItemKey"), 0))
				dataConnection.AddParameter("@ClassKey", u.OverrideBlank(data.Item("ClassKey"), 0))
				dataConnection.AddParameter("@Contact", u.DBValue(data.Item("Contact")))
				dataConnection.AddParameter("@PODate", u.DBValue(data.Item("PODate")))
				dataConnection.AddParameter("@DueDate", u.DBValue(data.Item("DueDate")))
				dataConnection.AddParameter("@OrderedBy", u.DBValue(data.Item("OrderedBy")))
				dataConnection.AddParameter("@Printed", u.OverrideBlank(data.Item("Printed"), 0))
				dataConnection.AddParameter("@PrintOption", u.OverrideBlank(data.Item("PrintOption"), 1))
				dataConnection.AddParameter("@Downloaded", u.OverrideBlank(data.Item("Downloaded"), 0))
				dataConnection.AddParameter("@CustomFieldKey", u.OverrideBlank(data.Item("CustomFieldKey"), 0))
				dataConnection.AddParameter("@HeaderTextKey", u.OverrideBlank(data.Item("HeaderTextKey"), 0))
				dataConnection.AddParameter("@FooterTextKey", u.OverrideBlank(data.Item("FooterTextKey"), 0))
				dataConnection.AddParameter("@ApprovedByKey", u.DBValue(data.Item("ApprovedByKey")))
				dataConnection.AddParameter("@CreatedByKey", u.DBValue(data.Item("CreatedByKey")))
				dataConnection.AddParameter("@CompanyMediaKey", u.OverrideBlank(data.Item("CompanyMediaKey"), 0))
				dataConnection.AddParameter("@MediaEstimateKey", u.OverrideBlank(data.Item("MediaEstimateKey"), 0))
				dataConnection.AddParameter("@OrderDisplayMode", u.OverrideBlank(data.Item("OrderDisplayMode"), 0))
				dataConnection.AddParameter("@BillAt", u.OverrideBlank(data.Item("BillAt"), 0))
				dataConnection.AddParameter("@SalesTaxKey", u.OverrideBlank(data.Item("SalesTaxKey"), 0))
				dataConnection.AddParameter("@SalesTax2Key", u.OverrideBlank(data.Item("SalesTax2Key"), 0))
				dataConnection.AddParameter("@FlightStartDate", u.DBDateValue(data.Item("FlightStartDate")))
				dataConnection.AddParameter("@FlightEndDate", u.DBDateValue(data.Item("FlightEndDate")))
				dataConnection.AddParameter("@FlightInterval", u.OverrideBlank(data.Item("FlightInterval"), 0))
				dataConnection.AddParameter("@PrintClientOnOrder", u.OverrideBlank(data.Item("PrintClientOnOrder"), 0))
				dataConnection.AddParameter("@PrintTraffic", u.OverrideBlank(data.Item("PrintTraffic"), 0))
				dataConnection.AddParameter("@GLCompanyKey", u.OverrideBlank(data.Item("GLCompanyKey"), 0))
				' This value is replaced after the save by the GL company's address whenever
				' GLCompanyKey is positive.
				dataConnection.AddParameter("@CompanyAddressKey", u.DBValue(data.Item("CompanyAddressKey"), 0))


				'----------------------------------------
				' The property SkipLineValidation will be deleted at the final but
				' for now, we just need it. The existing Before Save validation makes problem 
				' when we have to run the MediaEstimateToPO macro.
				' This property will help Invoice Macro run without caring about the 
				' Before Save and raise some Error in the Before Save section.
				'----------------------------------------
				dataConnection.AddParameter("@SkipLineValidation", 1)

				dataConnection.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
				dataConnection.AddParameter("@Emailed", u.DBValue(u.OverrideBlank(data.Item("Emailed"), 0), 0))
				dataConnection.AddParameter("@MediaWorksheetKey", u.DBValue(u.OverrideBlank(data.Item("MediaWorksheetKey"), 0), 0))
				dataConnection.AddParameter("@InternalID", u.DBValue(u.OverrideBlank(data.Item("InternalID"), 0), 0))
				dataConnection.AddParameter("@MediaPrintSpaceKey", u.DBValue(u.OverrideBlank(data.Item("MediaPrintSpaceKey"), 0), 0))
				dataConnection.AddParameter("@MediaPrintPositionKey", u.DBValue(u.OverrideBlank(data.Item("MediaPrintPositionKey"), 0), 0))
				dataConnection.AddParameter("@CompanyMediaPrintContractKey", u.DBValue(u.OverrideBlank(data.Item("CompanyMediaPrintContractKey"), 0), 0))
				dataConnection.AddParameter("@MediaUnitTypeKey", u.DBValue(u.OverrideBlank(data.Item("MediaUnitTypeKey"), 0), 0))
				dataConnection.AddParameter("@CompanyMediaRateCardKey", u.DBValue(u.OverrideBlank(data.Item("CompanyMediaRateCardKey"), 0), 0))
				dataConnection.AddParameter("@MediaPrintSpaceID", u.DBValue(u.OverrideBlank(data.Item("MediaPrintSpaceID"))))
				dataConnection.AddParameter("@MediaMarketKey", u.DBValue(u.OverrideBlank(data.Item("MediaMarketKey"), 0), 0))
				dataConnection.AddParameter("@MediaPrintPositionID", u.DBValue(u.OverrideBlank(data.Item("MediaPrintPositionID"))))
				dataConnection.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(data.Item("CurrencyID"), "")))
				dataConnection.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(data.Item("ExchangeRate"), 1, "", 6), 24, 7)
				dataConnection.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(data.Item("PCurrencyID"), "")))
				dataConnection.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(data.Item("PExchangeRate"), 1, "", 6), 24, 7)
				dataConnection.AddParameter("@PlacementTag", u.DBValue(u.OverrideBlank(data.Item("PlacementTag"))))
				dataConnection.AddParameter("@Description", u.DBValue(u.OverrideBlank(data.Item("Description"), "")))

				dataConnection.AddParameter("@MediaAffiliateKey", u.DBValue(u.OverrideBlank(data.Item("MediaAffiliateKey"), 0)))
				dataConnection.AddParameter("@BillingBase", u.DBValue(u.OverrideBlank(data.Item("BillingBase"), 0), 0))
				dataConnection.AddParameter("@BillingAdjPercent", u.DBValue(u.OverrideBlank(data.Item("BillingAdjPercent"), 0, "", 2)))
				dataConnection.AddParameter("@BillingAdjBase", u.DBValue(u.OverrideBlank(data.Item("BillingAdjBase"), 0), 0))

				dataConnection.AddParameter("@MediaCategoryKey", u.DBValue(u.OverrideBlank(data.Item("MediaCategoryKey"), 0), 0))
				dataConnection.AddParameter("@MediaWorksheetDemoKey", u.DBValue(u.OverrideBlank(data.Item("MediaWorksheetDemoKey"), 0), 0))

				' Saves the header; a positive return is the order key, and zero or a negative
				' value is a failure code.
				dataConnection.ExecNonQuery("sptPurchaseOrderUpdate")

				key = dataConnection.ReturnValue
				' Failure codes -1 to -10 map to messages -321 to -330, and -11 maps to -335; any
				' other non-positive value adds no message here. In every case the transaction is
				' rolled back.
				If key <= 0 Then
					Select Case key
						Case -1 : appendError("-321", "row")
						Case -2 : appendError("-322", "row")
						Case -3 : appendError("-323", "row")
						Case -4 : appendError("-324", "row")
						Case -5 : appendError("-325", "row")
						Case -6 : appendError("-326", "row")
						Case -8 : appendError("-328", "row")
						Case -7 : appendError("-327", "row")
						Case -9 : appendError("-329", "row")
						Case -10 : appendError("-330", "row")
						Case -11 : appendError("-335", "row")
					End Select
					dataConnection.RollbackTransaction()

				Else
					' Runs only after a successful header save and uses the returned key, so a new
					' order gets its address in the same transaction.
					dataConnection.RemoveParameters(False)
					dataConnection.AddParameter("@PurchaseOrderKey", key)
					dataConnection.AddParameter("@Address1", u.DBValue(data.Item("Address1")))
					dataConnection.AddParameter("@Address2", u.DBValue(data.Item("Address2")))
					dataConnection.AddParameter("@Address3", u.DBValue(data.Item("Address3")))
					dataConnection.AddParameter("@City", u.DBValue(data.Item("City")))
					dataConnection.AddParameter("@State", u.DBValue(data.Item("State")))
					dataConnection.AddParameter("@PostalCode", u.DBValue(data.Item("PostalCode")))
					dataConnection.AddParameter("@Country", u.DBValue(data.Item("Country")))
					dataConnection.AddParameter("@DeliveryInstructions", u.DBValue(data.Item("DeliveryInstructions")))
					dataConnection.AddParameter("@SpecialInstructions", u.DBValue(data.Item("SpecialInstructions")))
					dataConnection.AddParameter("@DeliverTo1", u.DBValue(data.Item("DeliverTo1")))
					dataConnection.AddParameter("@DeliverTo2", u.DBValue(data.Item("DeliverTo2")))
					dataConnection.AddParameter("@DeliverTo3", u.DBValue(data.Item("DeliverTo3")))
					dataConnection.AddParameter("@DeliverTo4", u.DBValue(data.Item("DeliverTo4")))
					dataConnection.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
					dataConnection.ExecNonQuery("sptPurchaseOrderAddressUpdate")

					dataConnection.RemoveParameters(False)
					' Both parameters are added before the If, so they simply go unused when there
					' is no GL company.
					dataConnection.AddParameter("@glCompanyKey", u.OverrideBlank(data.Item("GLCompanyKey"), 0))
					dataConnection.AddParameter("@key", key)
					' With a GL company, the order's CompanyAddressKey is set to that company's
					' AddressKey, which replaces the value the header procedure saved. The command
					' text reuses the sqlCreateTempTable variable.
					If u.OverrideBlank(data.Item("GLCompanyKey"), 0) > 0 Then
						sqlCreateTempTable = "update tPurchaseOrder Set tPurchaseOrder.CompanyAddressKey = glc.AddressKey "
						sqlCreateTempTable &= " from tGLCompany glc (nolock) "
						sqlCreateTempTable &= " where glc.GLCompanyKey = @glCompanyKey"
						sqlCreateTempTable &= " And tPurchaseOrder.PurchaseOrderKey = @key"
						dataConnection.ExecNonQuery(CommandType.Text, sqlCreateTempTable, True)
					End If

				End If
			Catch ex As Exception
				' -9999 makes every key > 0 test below fail, so no detail, expense or post-commit
				' step runs and the response reports -9999.
				key = -9999
				appendError(ex.Message, "row")
				dataConnection.RollbackTransaction()
			End Try

			' Single-expense path: an optional budget check, then one detail line built from the
			' same request object that held the header.
			If key > 0 And singleExpense Then
				' The check sends the line's project, item, detail key and TotalCost; a negative
				' return adds -601, rolls back and sets the flag that skips the detail save.
				If purchasedBudget = 1 Then
					dataConnection.RemoveParameters(False)
					dataConnection.AddParameter("@ProjectKey", u.OverrideBlank(data.Item("ProjectKey"), 0))
					dataConnection.AddParameter("@ItemKey", u.OverrideBlank(data.Item("ItemKey"), 0))
					dataConnection.AddParameter("@PurchaseOrderDetailKey", u.OverrideBlank(data.Item("PurchaseOrderDetailKey"), 0))
					dataConnection.AddParameter("@PurchaseOrderKey", key)
					dataConnection.AddParameter("@TotalCost", u.OverrideBlank(data.Item("TotalCost"), 0, "", 2))
					dataConnection.ExecNonQuery("spProjectOverBudgetBeforeSave")
					If dataConnection.ReturnValue < 0 Then
						noLinesInserted = 1
						appendError("-601", "row")
						dataConnection.RollbackTransaction()
					End If
				End If
				If noLinesInserted = 0 Then
					Try
						'set the price as per toCurrency
						If toExchangeRate = 0 Then
							toExchangeRate = 1
						End If
						' Converts to the P currency: TotalCost 100 with ExchangeRate 1.2 and
						' PExchangeRate 1.5 gives 100 * 1.2 / 1.5 = 80, rounded to 80.00 below.
						' BillableCost is recomputed from GrossAmount in the same way and replaces
						' any BillableCost the request carried.
						data.Item("PTotalCost") = (data.Item("TotalCost") * fromExchangeRate) / toExchangeRate
						data.Item("BillableCost") = (data.Item("GrossAmount") * fromExchangeRate) / toExchangeRate
						data.Item("PTotalCost") = u.Round(data.Item("PTotalCost"), 2)
						data.Item("BillableCost") = u.Round(data.Item("BillableCost"), 2)

						dataConnection.RemoveParameters(False)
						' add detail record
						dataConnection.AddParameter("@PurchaseOrderDetailKey", u.DBValue(data.Item("PurchaseOrderDetailKey")))
						dataConnection.AddParameter("@PurchaseOrderKey", key)
						dataConnection.AddParameter("@LineNumber", u.DBValue(data.Item("LineNumber"), 0))
						dataConnection.AddParameter("@AdjustmentNumber", u.OverrideBlank(data.Item("AdjustmentNumber"), 0))
						dataConnection.AddParameter("@ProjectKey", u.DBValue(data.Item("ProjectKey"), 0))
						dataConnection.AddParameter("@TaskKey", u.DBValue(data.Item("TaskKey"), 0))
						dataConnection.AddParameter("@ItemKey", u.DBValue(data.Item("ItemKey"), 0))
						dataConnection.AddParameter("@ClassKey", u.DBValue(data.Item("ClassKey"), 0))
						dataConnection.AddParameter("@ShortDescription", u.DBValue(data.Item("ShortDescription")))
						dataConnection.AddParameter("@Quantity", u.OverrideBlank(data.Item("Quantity"), 0, "", 4))
						dataConnection.AddParameter("@UnitCost", u.OverrideBlank(data.Item("UnitCost"), 0, "", 4))
						dataConnection.AddParameter("@UnitDescription", u.DBValue(data.Item("UnitDescription")))
						dataConnection.AddParameter("@TotalCost", u.OverrideBlank(data.Item("TotalCost"), 0, "", 2))
						dataConnection.AddParameter("@UnitRate", u.OverrideBlank(data.Item("UnitRate"), 0, "", 4))
						dataConnection.AddParameter("@Billable", u.OverrideBlank(data.Item("Billable"), 0))
						dataConnection.AddParameter("@Markup", u.DBValue(data.Item("Markup")))
						dataConnection.AddParameter("@BillableCost", u.OverrideBlank(data.Item("BillableCost"), 0, "", 4))
						dataConnection.AddParameter("@LongDescription", u.DBValue(data.Item("LongDescription")))
						dataConnection.AddParameter("@CustomFieldKey", u.DBValue(data.Item("CustomFieldKey")))
						dataConnection.AddParameter("@DetailOrderDate", u.DBValue(data.Item("DetailOrderDate")))
						dataConnection.AddParameter("@DetailOrderEndDate", u.DBValue(data.Item("DetailOrderEndDate")))
						dataConnection.AddParameter("@UserDate1", u.DBValue(data.Item("UserDate1")))
						dataConnection.AddParameter("@UserDate2", u.DBValue(data.Item("UserDate2")))
						dataConnection.AddParameter("@UserDate3", u.DBValue(data.Item("UserDate3")))
						dataConnection.AddParameter("@UserDate4", u.DBValue(data.Item("UserDate4")))
						dataConnection.AddParameter("@UserDate5", u.DBValue(data.Item("UserDate5")))
						dataConnection.AddParameter("@UserDate6", u.DBValue(data.Item("UserDate6")))
						dataConnection.AddParameter("@OrderDays", u.DBValue(data.Item("OrderDays")))
						dataConnection.AddParameter("@OrderTime", u.DBValue(data.Item("OrderTime")))
						dataConnection.AddParameter("@OrderLength", u.DBValue(data.Item("OrderLength")))
						dataConnection.AddParameter("@Taxable", u.OverrideBlank(data.Item("Taxable"), 0))
						dataConnection.AddParameter("@Taxable2", u.OverrideBlank(data.Item("Taxable2"), 0))
						dataConnection.AddParameter("@OfficeKey", u.DBValue(data.Item("OfficeKey"), 0))
						dataConnection.AddParameter("@DepartmentKey", u.DBValue(data.Item("DepartmentKey"), 0))
						dataConnection.AddParameter("@Quantity1", u.DBValue(u.OverrideBlank(data.Item("Quantity1"), 0, "", 2)))
						dataConnection.AddParameter("@Quantity2", u.DBValue(u.OverrideBlank(data.Item("Quantity2"), 0, "", 2)))

						dataConnection.AddParameter("@LineType", u.DBValue(data.Item("LineType")))
						dataConnection.AddParameter("@MediaPremiumKey", u.DBValue(data.Item("MediaPremiumKey"), 0))
						dataConnection.AddParameter("@PremiumAmountType", u.DBValue(data.Item("PremiumAmountType")))
						dataConnection.AddParameter("@PremiumPct", u.DBValue(u.OverrideBlank(data.Item("PremiumPct"), 0, "", 2)))
						dataConnection.AddParameter("@GrossAmount", u.OverrideBlank(data.Item("GrossAmount"), 0, "", 2))
						dataConnection.AddParameter("@Commission", u.DBValue(u.OverrideBlank(data.Item("Commission"), 0, "", 2)))

						dataConnection.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(data.Item("PCurrencyID"), "")))
						dataConnection.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(data.Item("PExchangeRate"), 1, "", 6), 24, 7)
						' Sends the PTotalCost computed above, typed as Money.
						dataConnection.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.OverrideBlank(data.Item("PTotalCost"), 0, "", 2))
						dataConnection.AddParameter("@DetailVendorKey", u.DBValue(u.OverrideBlank(data.Item("DetailVendorKey"), 0), 0))
						dataConnection.AddParameter("@Bucket", u.DBValue(u.OverrideBlank(data.Item("Bucket"), 0), 0))
						dataConnection.AddParameter("@SalesTaxAmount", u.OverrideBlank(data.Item("SalesTaxAmount"), 0, "", 2))
						dataConnection.AddParameter("@SalesTax1Amount", u.OverrideBlank(data.Item("SalesTax1Amount"), 0, "", 2))
						dataConnection.AddParameter("@SalesTax2Amount", u.OverrideBlank(data.Item("SalesTax2Amount"), 0, "", 2))
						' Saves the single detail line under the header key returned above.
						dataConnection.ExecNonQuery("sptPurchaseOrderDetailUpdate")

						' Detail failures -1 to -5 map to -201 to -205; any other negative adds no
						' message but still rolls back.
						If dataConnection.ReturnValue < 0 Then
							Select Case dataConnection.ReturnValue
								Case -1 : appendError("-201", "row")
								Case -2 : appendError("-202", "row")
								Case -3 : appendError("-203", "row")
								Case -4 : appendError("-204", "row")
								Case -5 : appendError("-205", "row")
							End Select
							dataConnection.RollbackTransaction()
						Else
							' The new detail key goes back to the client in Me.data and later keys
							' the PO_Detail custom fields.
							detailKey = dataConnection.ReturnValue
							Me.data.Add("PurchaseOrderDetailKey", detailKey)
						End If

					Catch ex As Exception
						appendError(ex.Message & " ", "row")
						dataConnection.RollbackTransaction()
					End Try

				End If
			End If

			' Estimate path: stage the chosen expenses in #tExpense, then let
			' sptEstimateTaskExpenseToPOD create the lines.
			If key > 0 And Not singleExpense Then
				Try
					' Starting with "0" keeps the IN list from being empty: keys 12 and 15 give
					' "0,12,15", an empty list gives "0", and an element with a blank key adds
					' ",0".
					Dim estimates As String = "0"
					For Each row2 As Object In estimatedExpenses
						estimates &= "," & CStr(u.OverrideBlank(row2("EstimateTaskExpenseKey"), 0))
					Next

					' Only keys found in tEstimateTaskExpense that join to an estimate are
					' inserted; the ORDER BY makes the identity numbering follow estimate number
					' first, then display order within each estimate.
					sqlCreateTempTable = "INSERT #tExpense (EstimateTaskExpenseKey, EstimateKey) "
					sqlCreateTempTable &= " Select ete.EstimateTaskExpenseKey, ete.EstimateKey FROM tEstimateTaskExpense ete (NOLOCK) "
					sqlCreateTempTable &= " INNER JOIN tEstimate e (NOLOCK) On ete.EstimateKey = e.EstimateKey "
					sqlCreateTempTable &= " WHERE ete.EstimateTaskExpenseKey In (" & estimates & ") "
					sqlCreateTempTable &= " ORDER BY e.EstimateNumber, ete.DisplayOrder "


					dataConnection.RemoveParameters(False)
					dataConnection.ExecNonQuery(CommandType.Text, sqlCreateTempTable, True)

					Dim estimateKey As Long = 0

					dataConnection.RemoveParameters(False)
					' The estimate name is looked up only when every staged expense belongs to one
					' estimate. Expenses from estimates 3 and 7 give two rows, leave estimateName
					' empty, and the log later says "was inserted".
					Dim dvTemp As DataView = dataConnection.ExecuteDataView(CommandType.Text, "Select distinct EstimateKey from #tExpense")
					If dvTemp.ToTable.Rows.Count = 1 Then
						' The view has exactly one row here, so this loop runs once.
						For Each dr3 As Object In dvTemp
							estimateKey = u.OverrideNull(dr3("EstimateKey"), 0)
						Next
						Dim row As DataRow = f.GetEstimateRow(estimateKey)
						If row IsNot Nothing Then
							estimateName = u.OverrideNull(row.Item("EstimateName"), "")
						End If
					End If

					' The procedure receives only the order key, the user and CheckTaskPercComp =
					' 1; the expense list reaches it only through #tExpense on this same
					' connection.
					dataConnection.RemoveParameters(False)
					dataConnection.AddParameter("@PurchaseOrderKey", key)
					dataConnection.AddParameter("@UserKey", userKey)
					dataConnection.AddParameter("@CheckTaskPercComp", 1)

					dataConnection.ExecNonQuery("sptEstimateTaskExpenseToPOD")

					' Codes -6 to -13 map to -406 to -413; every other negative value, including
					' -1 to -5, becomes -499.
					If dataConnection.ReturnValue < 0 Then
						Select Case dataConnection.ReturnValue
							Case -6 : appendError(CStr(-406), "row")
							Case -7 : appendError(CStr(-407), "row")
							Case -8 : appendError(CStr(-408), "row")
							Case -9 : appendError(CStr(-409), "row")
							Case -10 : appendError(CStr(-410), "row")
							Case -11 : appendError(CStr(-411), "row")
							Case -12 : appendError(CStr(-412), "row")
							Case -13 : appendError(CStr(-413), "row")
							Case Else : appendError(CStr(-499), "row")
						End Select
						dataConnection.RollbackTransaction()
					End If

				Catch ex As Exception
					appendError(ex.Message & " ", "row")
					dataConnection.RollbackTransaction()
				End Try
			End If

			' Commits only when no step appended an error; any failure above has already rolled
			' back.
			If Not errorsExist Then
				dataConnection.CommitTransaction()
			End If

			' Restored once the transaction is over, since the temp table is no longer needed.
			dataConnection.AutoCloseConnection = True

#End Region
			' Custom fields are saved after the commit, outside the transaction that held the
			' order and its lines.
			If Not errorsExist Then

#Region " Update CF Fields  "

				' Header custom fields use the field set named by the order type's
				' HeaderFieldSetKey; with no type, or when the type row is not found, the set key
				' stays 0.
				If key > 0 And data.Item("CF") IsNot Nothing Then
					Dim ptKey As Long = u.OverrideBlank(data.Item("PurchaseOrderTypeKey"), 0)
					Dim hFSKey As Long = 0
					If ptKey > 0 Then
						dataConnection.RemoveParameters(False)
						dataConnection.AddParameter("@PurchaseOrderTypeKey", ptKey)
						Dim drPT As DataRow = dataConnection.ExecuteDataRow("sptPurchaseOrderTypeGet")
						If dataConnection.Populated Then
							hFSKey = u.OverrideNull(drPT.Item("HeaderFieldSetKey"), 0)
						End If
					End If
					Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
					Dim ObjCF As ASObject = cfm.loadCF(hFSKey, 0, False, CInt(userKey))
					' Loaded values fill only keys that are missing from the client's values. A
					' key the client sent, even with an empty value, keeps the client's value.
					For Each CFVal As System.Collections.DictionaryEntry In ObjCF.Item("values")
						Dim cfValues As ASObject = data.Item("CF")("values")
						If IsNothing(cfValues.Item(CFVal.Key)) And Not cfValues.Contains(CFVal.Key) Then
							data.Item("CF")("values").Add(CFVal.Key, CFVal.Value)
						End If
					Next
					' The field definitions always come from the server-side load and replace any
					' the client sent.
					data.Item("CF")("fields") = ObjCF.Item("fields")
					' When validation fails the save is skipped and no error is appended.
					If cfm.validate(data.Item("CF")) Then
						cfm.save(data.Item("CF"), "PO_Header", key, userKey)
					End If



				End If

				' Detail custom fields are saved only on the single-expense path, because
				' detailKey is set nowhere else.
				If detailKey > 0 And data.Item("CF_Detail") IsNot Nothing Then
					Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
					If cfm.validate(data.Item("CF_Detail")) Then
						cfm.save(data.Item("CF_Detail"), "PO_Detail", detailKey, userKey)
					End If
				End If

#End Region


			End If
			' Post-commit work; any exception in this block is caught and discarded, so the
			' response still returns the key.
			Try
				If Not errorsExist Then
					dataConnection.RemoveParameters(False)
					dataConnection.AddParameter("@PurchaseOrderKey", key)
					' Totals are recalculated after the lines are committed, so the header amounts
					' include the new detail lines.
					dataConnection.ExecNonQuery(CommandType.StoredProcedure, "sptPurchaseOrderRecalcAmounts", True)
					Dim poNum As String = ""

					dataConnection.RemoveParameters(False)
					dataConnection.AddParameter("@PurchaseOrderKey", key)
					' Reads the stored order number for the log text; the number from the request
					' is used only as a separate log argument.
					Dim prow As DataRow = dataConnection.ExecuteDataRow(CommandType.StoredProcedure, "sptPurchaseOrderGet")
					If dataConnection.Populated Then
						poNum = u.OverrideNull(prow.Item("PurchaseOrderNumber"), "")
					End If

					' With order number 1001 the text becomes the order type followed by "1001 was
					' inserted", or "was added To Estimate" plus the name when exactly one
					' estimate supplied the lines.
					If poNum.Length > 0 Then
						comments = getOrderType(u.OverrideBlank(data.Item("POKind"), 0)) & " " & poNum
					Else
						comments = getOrderType(u.OverrideBlank(data.Item("POKind"), 0))
					End If
					If estimateName.Length > 0 Then
						comments &= " was added To Estimate " & estimateName
					Else
						comments &= " was inserted"
					End If

					' The action is logged as "Inserted" on both the new-order and existing-order
					' paths.
					f.LogEvent(companyKey, userKey, getOrderType(u.OverrideBlank(data.Item("POKind"), 0)), key, "Inserted", u.OverrideBlank(data.Item("ProjectKey"), 0), comments, u.OverrideBlank(data.Item("PurchaseOrderNumber")), u.OverrideBlank(data.Item("VendorID"), ""), 0)
					POUpdatedRTN(key)
					' Budget warnings are attached only for orders that have a project.
					If u.OverrideBlank(data.Item("ProjectKey"), 0) > 0 Then
						Dim dtWarningsBack As DataTable = getBudgetWarnings(data)
						Me.data.Add("BudgetWarning", dtWarningsBack)
					End If
				End If
			Catch ex As Exception

			End Try

			' This step runs only when the order was saved without errors and the key is positive.
			budgetWarning = u.OverrideBlank(parms.Item("POApproverLowerLimit"), False)
			' Also needs POApproverLowerLimit sent as true by the client; without it the approver
			' update is skipped.
			If budgetWarning And key > 0 And Not errorsExist Then
				updateSelnorexApprover(key)
			End If
			' Set on failure too, so the client receives 0, a negative code or -9999 alongside the
			' appended errors.
			response.Item("key") = key
			Return setResponse()
		End Function

#End Region

	End Class

End Namespace
