' Saves a broadcast order's header, and where needed its address, from a client request, and
' returns the refreshed order set. Access is checked first. The header and address writes then run
' in one transaction on a connection kept open, and they commit only when no error was recorded.
' After the commit, custom fields are saved and the stored order number is read back to build the
' event log text. The order is then refreshed and, for project orders, budget warnings are
' attached. The shared errorsExist state decides the commit and every step after it.
#Region " Imports "

Imports GALTEVIO.Framework
Imports com.thesilentgroup.fluorine

#End Region

Namespace WJAPP.Modules.Media

	Partial Public Class BroadcastOrder
		Inherits RemoteObjectHandler : Implements IValidation

#Region " Methods "

		''' <summary>
		''' Update/Inserts the purchase order details.
		''' </summary>
		''' <param name="request">Request from client.</param>
		''' <returns>Updated purchase order set.</returns>
		''' <remarks>
		''' About this Section:
		''' Stored Procedure - sptPurchaseOrderUpdate, sptPurchaseOrderGet
		''' Copying from:  PO
		''' Copying To: tPurchaseOrder
		''' </remarks>
		Function updateAddData(ByVal request As ASObject) As ASObject

			' When initRequest fails, the response it prepared is returned unchanged and nothing
			' is written.
			If initRequest(request) = False Then Return response

			Dim POHash As ASObject = parms.Item("PurchaseOrder")
			' A missing or blank key becomes 0, and that value goes unchanged to both checkAccess
			' and sptPurchaseOrderUpdate.
			Dim PurchaseOrderKey As Long = OverrideBlank(POHash.Item("PurchaseOrderKey"), 0)

			If Not (checkAccess("tPurchaseOrder", PurchaseOrderKey)) Then
				Return setResponseAccessDenied()
			Else

				'// Get SingleExpense
				Dim SingleExpense As Boolean = OverrideBlank(parms.Item("SingleExpense"), False)

				'// For storing in variable for used called out to method and stored in the database
				Dim ExchangeRate As Double = 1
				Dim PExchangeRate As Double = 1
				Dim PurchaseOrderKeyRTN As Long
				Dim simpleName As String = ""
				Dim strSQL As String
				Dim dr As DataRow
				Dim estimateNumber As String = ""

				Try
					' When both currency IDs match, including when both are blank and so both read
					' as "", the PO rate is overwritten with the order rate inside POHash. For
					' example, USD/USD with ExchangeRate 1.25 makes PExchangeRate 1.25, and the
					' @PExchangeRate parameter below reads that value.
					If OverrideBlank(POHash.Item("CurrencyID"), "") = OverrideBlank(POHash.Item("PCurrencyID"), "") Then
						POHash.Item("PExchangeRate") = OverrideBlank(POHash.Item("ExchangeRate"), 1, "", 6)
					End If
					ExchangeRate = OverrideBlank(POHash.Item("ExchangeRate"), 1, "", 6)
					PExchangeRate = OverrideBlank(POHash.Item("PExchangeRate"), 1, "", 6)

					' The connection must stay open between commands, because a #temp table lasts
					' only for its session and the transaction spans several calls.
					db.AutoCloseConnection = False

					'// Cannot rollback a temp table, so create it outside the transaction
					If Not SingleExpense Then
						' Only built when SingleExpense is false; it lives for this connection's
						' session.
						strSQL = "CREATE TABLE #tExpense (ExpenseKey int identity(1, 1), EstimateTaskExpenseKey int null, EstimateKey int null) "
						db.RemoveParameters()
						db.ExecNonQuery(CommandType.Text, strSQL)
					End If

					' The transaction starts after the temp table exists, so a rollback here does
					' not try to undo the CREATE TABLE.
					db.BeginTransaction()
					'// --------------------------------------------------------------------------------
					'// Update tPurchaseOrder
					'// --------------------------------------------------------------------------------
					db.RemoveParameters()
					db.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
					db.AddParameter("@POKind", OverrideBlank(POHash.Item("POKind"), 0))
					db.AddParameter("@PurchaseOrderTypeKey", OverrideBlank(POHash.Item("PurchaseOrderTypeKey"), 0))
					db.AddParameter("@CompanyKey", companyKey)
					db.AddParameter("@PurchaseOrderNumber", DBValue(POHash.Item("PurchaseOrderNumber")))
					db.AddParameter("@VendorKey", OverrideBlank(POHash.Item("VendorKey"), 0))
					db.AddParameter("@ProjectKey", OverrideBlank(POHash.Item("ProjectKey"), 0))
					db.AddParameter("@TaskKey", OverrideBlank(POHash.Item("TaskKey"), 0))
					db.AddParameter("@ItemKey", OverrideBlank(POHash.Item("ItemKey"), 0))
					db.AddParameter("@ClassKey", OverrideBlank(POHash.Item("ClassKey"), 0))
					db.AddParameter("@Contact", DBValue(POHash.Item("Contact")))
					db.AddParameter("@PODate", DBValue(POHash.Item("PODate")))
					db.AddParameter("@DueDate", DBValue(POHash.Item("DueDate")))
					db.AddParameter("@OrderedBy", DBValue(POHash.Item("OrderedBy")))
					db.AddParameter("@Printed", OverrideBlank(POHash.Item("Printed"), 0))
					'// Setting the Print Option for MM or CO
					db.AddParameter("@PrintOption", OverrideBlank(POHash.Item("PrintOption"), 1))
					db.AddParameter("@Downloaded", OverrideBlank(POHash.Item("Downloaded"), 0))
					db.AddParameter("@CustomFieldKey", OverrideBlank(POHash.Item("CustomFieldKey"), 0))
					db.AddParameter("@HeaderTextKey", OverrideBlank(POHash.Item("HeaderTextKey"), 0))
					db.AddParameter("@FooterTextKey", OverrideBlank(POHash.Item("FooterTextKey"), 0))
					db.AddParameter("@ApprovedByKey", DBValue(POHash.Item("ApprovedByKey")))
					db.AddParameter("@CreatedByKey", DBValue(POHash.Item("CreatedByKey")))
					db.AddParameter("@CompanyMediaKey", OverrideBlank(POHash.Item("CompanyMediaKey"), 0))
					db.AddParameter("@MediaEstimateKey", OverrideBlank(POHash.Item("MediaEstimateKey"), 0))
					db.AddParameter("@OrderDisplayMode", OverrideBlank(POHash.Item("OrderDisplayMode"), 0))
					db.AddParameter("@BillAt", OverrideBlank(POHash.Item("BillAt"), 0))
					db.AddParameter("@SalesTaxKey", OverrideBlank(POHash.Item("SalesTaxKey"), 0))
					db.AddParameter("@SalesTax2Key", OverrideBlank(POHash.Item("SalesTax2Key"), 0))
					db.AddParameter("@FlightStartDate", DBDateValue(POHash.Item("FlightStartDate"), False))
					db.AddParameter("@FlightEndDate", DBDateValue(POHash.Item("FlightEndDate"), False))
					db.AddParameter("@FlightInterval", OverrideBlank(POHash.Item("FlightInterval"), 0))
					db.AddParameter("@PrintClientOnOrder", OverrideBlank(POHash.Item("PrintClientOnOrder"), 0))
					db.AddParameter("@PrintTraffic", OverrideBlank(POHash.Item("PrintTraffic"), 0))
					db.AddParameter("@GLCompanyKey", OverrideBlank(POHash.Item("GLCompanyKey"), 0))
					db.AddParameter("@CompanyAddressKey", DBValue(POHash.Item("CompanyAddressKey"), 0))
					' Line validation is always skipped for this save.
					db.AddParameter("@SkipLineValidation", 1)
					db.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
					db.AddParameter("@Emailed", DBValue(OverrideBlank(POHash.Item("Emailed"), 0)))
					db.AddParameter("@MediaWorksheetKey", DBValue(OverrideBlank(POHash.Item("MediaWorksheetKey"), 0)))
					db.AddParameter("@InternalID", DBValue(OverrideBlank(POHash.Item("InternalID"), 0)))
					db.AddParameter("@MediaPrintSpaceKey", DBValue(OverrideBlank(POHash.Item("MediaPrintSpaceKey"), 0)))
					db.AddParameter("@MediaPrintPositionKey", DBValue(OverrideBlank(POHash.Item("MediaPrintPositionKey"), 0)))
					db.AddParameter("@CompanyMediaPrintContractKey", DBValue(OverrideBlank(POHash.Item("CompanyMediaPrintContractKey"), 0)))
					db.AddParameter("@MediaUnitTypeKey", DBValue(OverrideBlank(POHash.Item("MediaUnitTypeKey"), 0)))
					db.AddParameter("@CompanyMediaRateCardKey", DBValue(OverrideBlank(POHash.Item("CompanyMediaRateCardKey"), 0)))
					db.AddParameter("@MediaPrintSpaceID", DBValue(OverrideBlank(POHash.Item("MediaPrintSpaceID"))))
					db.AddParameter("@MediaMarketKey", DBValue(OverrideBlank(POHash.Item("MediaMarketKey"), 0)))
					db.AddParameter("@MediaPrintPositionID", DBValue(OverrideBlank(POHash.Item("MediaPrintPositionID"))))
					db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(POHash.Item("CurrencyID"), "")))
					db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(POHash.Item("ExchangeRate"), 1, "", 6), 24, 7)
					db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(POHash.Item("PCurrencyID"), "")))
					db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(POHash.Item("PExchangeRate"), 1, "", 6), 24, 7)
					db.AddParameter("@PlacementTag", DBValue(OverrideBlank(POHash.Item("PlacementTag"))))
					db.AddParameter("@Description", DBValue(OverrideBlank(POHash.Item("Description"), "")))
					db.AddParameter("@MediaAffiliateKey", DBValue(CObj(OverrideBlank(POHash.Item("MediaAffiliateKey"), 0))))
					db.AddParameter("@BillingBase", DBValue(OverrideBlank(POHash.Item("BillingBase"), 0)))
					db.AddParameter("@BillingAdjPercent", DBValue(OverrideBlank(POHash.Item("BillingAdjPercent"), 0, "", 2)))
					db.AddParameter("@BillingAdjBase", DBValue(OverrideBlank(POHash.Item("BillingAdjBase"), 0)))
					db.AddParameter("@MediaCategoryKey", DBValue(OverrideBlank(POHash.Item("MediaCategoryKey"), 0)))
					db.AddParameter("@MediaWorksheetDemoKey", DBValue(OverrideBlank(POHash.Item("MediaWorksheetDemoKey"), 0)))
					db.AddParameter("@MaterialsSent", OverrideBlank(POHash.Item("MaterialsSent"), 0))
					' The stored procedure reports its result through its return value rather than
					' an output parameter.
					db.ExecNonQuery("sptPurchaseOrderUpdate")

					' A positive value is the saved order's key; zero or a negative value is
					' treated as failure.
					PurchaseOrderKeyRTN = db.ReturnValue

					If PurchaseOrderKeyRTN <= 0 Then
						' Codes -1 through -10 map to error IDs -321 through -330 by subtracting
						' 320, so -3 becomes "-323". Any other non-positive value adds no message.
						Select Case PurchaseOrderKeyRTN
							Case -1
								appendError("-321", "row")
							Case -2
								appendError("-322", "row")
							Case -3
								appendError("-323", "row")
							Case -4
								appendError("-324", "row")
							Case -5
								appendError("-325", "row")
							Case -6
								appendError("-326", "row")
							Case -8
								appendError("-328", "row")
							Case -7
								appendError("-327", "row")
							Case -9
								appendError("-329", "row")
							Case -10
								appendError("-330", "row")
							Case Else
						End Select

						' The transaction is rolled back on every non-positive result, whether or
						' not a message was added.
						db.RollbackTransaction()
					Else

						' The address is written only when no media company key is set, or when
						' the call comes through the API.
						If OverrideBlank(POHash.Item("CompanyMediaKey"), 0) = 0 Or _forAPI Then
							'// ------------------------------------------------------------------------------
							'// Update tPurchaseOrderAddress
							'// ------------------------------------------------------------------------------
							db.RemoveParameters()
							' Uses the key returned by the update, not the request's key, so the
							' address attaches to the row just saved.
							db.AddParameter("@PurchaseOrderKey", PurchaseOrderKeyRTN)
							db.AddParameter("@Address1", DBValue(POHash.Item("Address1")))
							db.AddParameter("@Address2", DBValue(POHash.Item("Address2")))
							db.AddParameter("@Address3", DBValue(POHash.Item("Address3")))
							db.AddParameter("@City", DBValue(POHash.Item("City")))
							db.AddParameter("@State", DBValue(POHash.Item("State")))
							db.AddParameter("@PostalCode", DBValue(POHash.Item("PostalCode")))
							db.AddParameter("@Country", DBValue(POHash.Item("Country")))
							db.AddParameter("@DeliveryInstructions", DBValue(POHash.Item("DeliveryInstructions")))
							db.AddParameter("@SpecialInstructions", DBValue(POHash.Item("SpecialInstructions")))
							db.AddParameter("@DeliverTo1", DBValue(POHash.Item("DeliverTo1")))
							db.AddParameter("@DeliverTo2", DBValue(POHash.Item("DeliverTo2")))
							db.AddParameter("@DeliverTo3", DBValue(POHash.Item("DeliverTo3")))
							db.AddParameter("@DeliverTo4", DBValue(POHash.Item("DeliverTo4")))
							db.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
							db.ExecNonQuery("sptPurchaseOrderAddressUpdate")
						End If

						If OverrideBlank(POHash.Item("GLCompanyKey"), 0) > 0 Then
							' Overwrites the order's CompanyAddressKey with the GL company's
							' address, replacing the @CompanyAddressKey value sent earlier. The
							' key values are concatenated into the SQL text.
							strSQL = "update tPurchaseOrder " & "Set tPurchaseOrder.CompanyAddressKey = glc.AddressKey "
							strSQL = strSQL & " from tGLCompany glc (nolock) "
							strSQL = strSQL & " where glc.GLCompanyKey = " & OverrideBlank(POHash.Item("GLCompanyKey"), 0)
							strSQL = strSQL & " And tPurchaseOrder.PurchaseOrderKey = " & PurchaseOrderKeyRTN
							db.RemoveParameters()
							db.ExecNonQuery(CommandType.Text, strSQL)
						End If

					End If

				Catch ex As Exception
					' -9999 marks an unexpected exception, and it is the key sent back to the
					' client in that case.
					PurchaseOrderKeyRTN = -9999
					appendError(ex.Message, "row")
					db.RollbackTransaction()
				End Try

				' The commit depends only on whether an error was recorded. Auto-close is restored
				' on both paths so later calls close their own connections.
				If Not errorsExist Then db.CommitTransaction()
				db.AutoCloseConnection = True

				If Not errorsExist Then
					' Custom fields are saved after the commit, outside the transaction, and only
					' for a positive key. If validate returns false they are skipped without
					' adding an error.
					If PurchaseOrderKeyRTN > 0 And POHash.Item("CF") IsNot Nothing Then
						Dim CFMgr As New CFManager
						If CFMgr.validate(POHash.Item("CF")) Then
							Call CFMgr.save(POHash.Item("CF"), "PO_Header", PurchaseOrderKeyRTN, userKey)
						End If
					End If
				End If

				Try
					If Not errorsExist Then
						Dim rPONumber As String = ""
						db.RemoveParameters()
						db.AddParameter("@PurchaseOrderKey", PurchaseOrderKeyRTN)
						' The order number is read back from the database instead of taken from
						' the request, so the log text shows what was stored.
						dr = db.ExecuteDataRow(CommandType.StoredProcedure, "sptPurchaseOrderGet")
						If db.Populated Then
							rPONumber = OverrideNull(dr.Item("PurchaseOrderNumber"), "")
						End If
						' For example, a stored number "1001" gives "Broadcast Order 1001 was
						' inserted"; with no number it gives "Broadcast Order was inserted".
						If rPONumber.Length > 0 Then
							simpleName = "Broadcast Order " & rPONumber
						Else
							simpleName = "Broadcast Order"
						End If
						If estimateNumber.Length > 0 Then
							simpleName = simpleName & " was added To Estimate " & estimateNumber
						Else
							simpleName &= " was inserted"
						End If
						' The event is always logged with the action "Inserted", even when an
						' existing key was updated.
						log.LogEvent(companyKey, userKey, "Broadcast Order", PurchaseOrderKeyRTN, "Inserted", OverrideBlank(POHash.Item("ProjectKey"), 0), simpleName, OverrideBlank(POHash.Item("PurchaseOrderNumber"), ""), OverrideBlank(POHash.Item("VendorID"), ""))

						' Runs after the commit, so its work is not part of the saved transaction.
						Call POUpdatedRTN(PurchaseOrderKeyRTN, False)

						' Budget warnings are added to the response data only when the order
						' belongs to a project.
						If OverrideBlank(POHash.Item("ProjectKey"), 0) > 0 Then
							Dim dtWarn As DataTable = getBudgetWarnings(POHash)
							data.Add("BudgetWarning", dtWarn)
						End If
					End If
				Catch ex As Exception
					'// Continue
				End Try

				' The returned key is the saved key, the procedure's non-positive code, or -9999.
				' An exception in the block above is swallowed, so it does not change this key.
				response.Item("key") = PurchaseOrderKeyRTN
				Return setResponse() '// Needs to be refreshed for all new data
			End If
		End Function

#End Region

	End Class

End Namespace
