' Closes or reopens purchase orders and their lines from the Accrued Order Detail report, runs an
' accrual fix for one order line, and converts between commission and markup percentages. Each
' public entry point calls initRequest, reads its values from parms, and reuses the shared data
' object d, clearing its parameters before each stored procedure call. It logs an event through
' goc for each order or line it changes, then returns setResponse(). A close can hand back a
' voucher key as an output parameter, and when autoPostReversal is 1 that voucher is posted with
' spGLPostVoucher. Closing whole orders ends with projectRollup, which updates the rollups of
' every project touched by the selected orders.
#Region " Imports "
Imports System
Imports System.Data
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Purchasing

	Partial Public Class Voucher
			Inherits TransactionEntryBase
			Implements IValidation


#Region " Voucher Docs "

		Public Function orderDetailChangeClose(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			Dim selectedItems As Array = CType(parms("selected"), Array)
			Dim closed As Integer = CType(parms("closed"), Integer)
			Dim postingDate As String = CType(parms("postingDate"), String)
			Dim autoPostReversal As Integer = CType(parms("autoPostReversal"), Integer)
			' processAllSpots goes through OverrideBlank with 1 as its override value and is
			' passed to every line call in both branches.
			Dim processAllSpots As Integer = OverrideBlank(parms("processAllSpots"), 1, "")

			If closed = 0 Then 'not closed, reopen
				For Each detail As Object In selectedItems
					Dim detailKey As Long = OverrideBlank(detail("PurchaseOrderDetailKey"))
					If detailKey > 0 Then
						' Clearing first keeps the previous iteration's parameters, including the
						' @VoucherKey output, from piling onto this call.
						d.RemoveParameters(False)
						d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, detailKey, 0, 0)
						d.AddParameter("@Closed", 0, 0, 0)
						d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
						d.AddParameter("@ProcessAllSpots", processAllSpots, 0, 0)
						d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
						d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

						' The row is read back after the procedure runs, so the log text uses the
						' stored POKind, order number and line number rather than values sent by
						' the client.
						Dim detailRow As DataRow = goc.GetPurchaseOrderDetailRow(detailKey)
						goc.LogEvent(companyKey, userKey, _
							goc.getOrderType(CType(detailRow("POKind"), Integer)), _
							CType(detailRow("PurchaseOrderKey"), Long), _
							"Line Reopened", 0, _
							goc.getOrderType(CType(detailRow("POKind"), Integer)) & " " & detailRow("PurchaseOrderNumber") & " line " _
							& detailRow("LineNumber") & " was reopened from the Accrued Order Detail report.", _
							CStr(detailRow("PurchaseOrderNumber")), "", 0)
					End If
				Next
			Else 'close
				' poKey is overwritten on each pass, so after the loop it holds the
				' PurchaseOrderKey of the last selected item, even when that item's detail key was
				' skipped. Only that one order gets the complete-accrual call.
				Dim poKey As Long = 0
				For Each detail As Object In selectedItems
					Dim detailKey As Long = OverrideBlank(detail("PurchaseOrderDetailKey"))
					poKey = OverrideBlank(detail("PurchaseOrderKey"))
					If detailKey > 0 Then
						d.RemoveParameters(False)
						d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, detailKey, 0, 0)
						d.AddParameter("@Closed", 1, 0, 0)
						d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
						d.AddParameter("@PostingDate", SqlDbType.DateTime, postingDate)
						' @CompleteAccrual is 0 here because the order is accrued as a whole by
						' the single sptPurchaseOrderCompleteAccrual call that follows the loop.
						d.AddParameter("@CompleteAccrual", SqlDbType.Int, 16, 0, 0, 0)
						d.AddParameter("@ProcessAllSpots", processAllSpots, 0, 0)
						d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
						d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

						Dim detailRow As DataRow = goc.GetPurchaseOrderDetailRow(detailKey)
						goc.LogEvent(companyKey, userKey, _
							goc.getOrderType(CType(detailRow("POKind"), Integer)), _
							CType(detailRow("PurchaseOrderKey"), Long), _
							"Line Closed", 0, _
							goc.getOrderType(CType(detailRow("POKind"), Integer)) & " " & detailRow("PurchaseOrderNumber") & " line " _
							& detailRow("LineNumber") & " was closed from the Accrued Order Detail report.", _
							CStr(detailRow("PurchaseOrderNumber")), "", 0)
					End If
				Next

				If poKey > 0 Then 'complete accrual
					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, poKey, 0, 0)
					' A DBNull detail key sends the accrual call for the whole order rather than
					' for one line.
					d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
					d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
					d.AddParameter("@PostingDate", SqlDbType.DateTime, postingDate)
					d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
					d.ExecNonQuery("sptPurchaseOrderCompleteAccrual")
					If autoPostReversal = 1 Then
						' The voucher key comes from the output parameter of the complete-accrual
						' call. A null becomes 0, which skips posting.
						Dim voucherKey As Long = OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
						If voucherKey > 0 Then
							Try
								d.RemoveParameters(False)
								d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
								d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
								d.AddParameter("@UserKey", userKey, 0, 0)
								d.AddParameter("@Prepost", SqlDbType.Int, 0)
								d.AddParameter("@CreateTemp", SqlDbType.Int, 1)
								d.AddParameter("@CheckClosedDate", SqlDbType.Int, 0)
								d.ExecNonQuery("spGLPostVoucher")
							Catch ex As Exception
								' A posting failure is only reported. The line closes and the
								' accrual already ran, and the method still returns through
								' setResponse.
								appendError("The reversal voucher could not be posted: " & ex.Message, "row", "", "")
							End Try
						End If
					End If
				End If
			End If

			Return setResponse()

		End Function


		''' <summary>
		''' Reopens or closes whole orders. Closing posts each order's reversal voucher straight
		''' after that order's close, then runs one project rollup over all selected items.
		''' </summary>
		Public Function orderChangeClose(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			Dim selectedItems As Array = CType(parms("selected"), Array)
			Dim closed As Integer = CType(parms("closed"), Integer)
			Dim postingDate As String = CType(parms("postingDate"), String)
			Dim autoPostReversal As Integer = CType(parms("autoPostReversal"), Integer)
			Dim prebilledOnly As Integer = CType(parms("prebilledOnly"), Integer)

			' io and bc act as switches. When nonzero, they add the matching begin and end dates
			' to the close call for orders of POKind 1 and POKind 2.
			Dim io As Long = OverrideBlank(parms("IODateRange"), 0, "")
			Dim ioBeginDate As String = OverrideBlank(parms("IOBeginDate"), "")
			Dim ioEndDate As String = OverrideBlank(parms("IOEndDate"), "")
			Dim bc As Long = OverrideBlank(parms("BCDateRange"), 0, "")
			Dim bcBeginDate As String = OverrideBlank(parms("BCBeginDate"), "")
			Dim bcEndDate As String = OverrideBlank(parms("BCEndDate"), "")


			If closed = 0 Then 'not closed, reopen
				For Each order As Object In selectedItems
					Dim orderKey As Long = OverrideBlank(order("PurchaseOrderKey"), 0, "")
					Dim poKind As Long = OverrideBlank(order("POKind"), 0, "")
					Dim poNumber As String = OverrideBlank(order("PurchaseOrderNumber"))
					If orderKey > 0 Then
						d.RemoveParameters(False)
						d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, orderKey, 0, 0)
						d.AddParameter("@Closed", 0, 0, 0)
						d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
						d.ExecNonQuery("sptPurchaseOrderChangeClose")
						goc.LogEvent(companyKey, userKey, _
							goc.getOrderType(CType(poKind, Integer)), _
							orderKey, _
							"Reopened", 0, _
							goc.getOrderType(CType(poKind, Integer)) & " " & poNumber & " was reopened from the Accrued Order Detail report", _
							poNumber, "", 0)
					End If
				Next
			Else 'close
				For Each order As Object In selectedItems
					Dim orderKey As Long = OverrideBlank(order("PurchaseOrderKey"), 0, "")
					Dim poKind As Long = OverrideBlank(order("POKind"), 0, "")
					Dim poNumber As String = OverrideBlank(order("PurchaseOrderNumber"))
					If orderKey > 0 Then
						d.RemoveParameters(False)
						d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, orderKey, 0, 0)
						d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
						d.AddParameter("@PostingDate", SqlDbType.DateTime, postingDate)
						d.AddParameter("@PrebilledOnly", SqlDbType.Int, 16, prebilledOnly, 0, 0)
						d.AddParameter("@ProjectRollup", SqlDbType.Int, 16, 0, 0, 0)


						' An order has only one POKind, so at most one date pair is added. For
						' example, with io=1, bc=0 and poKind=2, no dates are sent.
						If io <> 0 And poKind = 1 Then
							d.AddParameter("@BeginDate", DBValue(ioBeginDate), 0, 0)
							d.AddParameter("@EndDate", DBValue(ioEndDate), 0, 0)
						End If

						If bc <> 0 And poKind = 2 Then
							d.AddParameter("@BeginDate", DBValue(bcBeginDate), 0, 0)
							d.AddParameter("@EndDate", DBValue(bcEndDate), 0, 0)
						End If


						d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
						d.ExecNonQuery("sptPurchaseOrderClose")
						goc.LogEvent(companyKey, userKey, _
							goc.getOrderType(CType(poKind, Integer)), _
							orderKey, _
							"Closed", 0, _
							goc.getOrderType(CType(poKind, Integer)) & " " & poNumber & " was closed from the Accrued Order Detail report", _
							poNumber, "", 0)

						If autoPostReversal = 1 Then
							' The key is read before RemoveParameters runs, because clearing would
							' drop the output value returned by sptPurchaseOrderClose.
							Dim voucherKey As Long = OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
							If voucherKey > 0 Then
								Try
									d.RemoveParameters(False)
									d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
									d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
									d.AddParameter("@UserKey", userKey, 0, 0)
									d.AddParameter("@Prepost", SqlDbType.Int, 0)
									d.AddParameter("@CreateTemp", SqlDbType.Int, 1)
									d.AddParameter("@CheckClosedDate", SqlDbType.Int, 0)
									d.ExecNonQuery("spGLPostVoucher")
								Catch ex As Exception
									appendError("The reversal voucher could not be posted: " & ex.Message, "row", "", "")
								End Try
							End If
						End If

					End If
				Next
				' Every selected item is passed, including items skipped above because their key
				' was 0.
				projectRollup(selectedItems)
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Builds a comma list of the selected order keys, loads it into a #POKeys temp table, and
		''' selects the distinct non-null ProjectKey values of those orders' lines. It then calls
		''' sptProjectRollupUpdate once per project.
		''' </summary>
		Private Sub projectRollup(selectedItems As Array)
			' Seeding the list with "0" keeps it from being empty. For example, orders 12 and 15
			' give "0,12,15", which splits into three keys to insert.
			Dim poKeys As String = "0"
			For Each pv As Object In selectedItems
				poKeys = poKeys & "," & CStr(OverrideBlank(pv("PurchaseOrderKey"), 0, ""))
			Next

			Dim dt As New DataTable()

			' The connection is kept open so the session-scoped #POKeys table survives across the
			' CREATE, the INSERTs and the SELECT. It is set back to True once the query finishes.
			d.AutoCloseConnection = False
			d.RemoveParameters(False)

			Dim s As String = ""
			Dim projectKey As Long
			Dim poKeyArray() As String = poKeys.Split(","c)


			'create #POKeys table
			Try
				s = "CREATE TABLE #POKeys (PurchaseOrderKey int NULL)"
				d.ExecNonQuery(CommandType.Text, s, True)

				For Each key As Object In poKeyArray
					d.RemoveParameters(False)
					' Each key is inserted through its own parameterized statement rather than
					' being joined into the SQL text.
					d.AddParameter("@poKey", OverrideBlank(key, 0, ""), 0, 0)
					s = " INSERT #POKeys (PurchaseOrderKey) VALUES (@poKey)"
					d.ExecNonQuery(CommandType.Text, s, True)
				Next

				s = "select distinct ProjectKey"
				s &= " from tPurchaseOrderDetail pod (nolock)"
				s &= " INNER JOIN #POKeys (nolock) ON pod.PurchaseOrderKey = #POKeys.PurchaseOrderKey"
				s &= " where ProjectKey is not null"
				d.RemoveParameters(False)
				dt = d.ExecuteDataTable(CommandType.Text, s)
			Catch ex As Exception
				' On any failure dt keeps whatever it held at that moment, often the empty table,
				' so the rollup loop may have no rows to process.
				MyBase.appendError(ex.Message, "row", "", "")
			End Try

			d.AutoCloseConnection = True

			' The rollups run only when d.Populated is true. Each distinct project gets one call
			' with the same fixed flags.
			If d.Populated Then
				For Each row In dt.Rows
					projectKey = OverrideBlank(row("ProjectKey"), 0, "")
					d.RemoveParameters(False)
					d.AddParameter("@ProjectKey", projectKey, 0, 0)
					d.AddParameter("@TranType", 5, 0, 0) 'voucher
					d.AddParameter("@BaseRollup", 1, 0, 0) 'Voucher
					d.AddParameter("@Approved", 1, 0, 0)
					d.AddParameter("@Unbilled", 1, 0, 0)
					d.AddParameter("@WriteOff", 1, 0, 0)
					d.ExecNonQuery(CommandType.StoredProcedure, "sptProjectRollupUpdate", True)
				Next
			End If
		End Sub

		Public Function orderDetailFix(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			Dim purchaseOrderDetailKey As Long = OverrideBlank(parms("PurchaseOrderDetailKey"), 0, "")

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, purchaseOrderDetailKey, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
			d.AddParameter("@CheckClosed", 1, 0, 0)
			d.ExecNonQuery("sptTransactionOrderAccrualFix")

			Return setResponse()

		End Function


		''' <summary>
		''' Converts a commission percentage on price into a markup percentage on cost, rounded to 4
		''' places. For example, a commission of 20 gives 100*20/80 = 25. A commission of 100 would
		''' divide by zero, so it returns 0 instead.
		''' </summary>
		Private Function orderFromCommissionToMarkup(ByVal commission As Double) As Double
			Dim markup As Double = 0

			commission = OverrideBlank(commission, 0, "", 4)
			If commission = 100 Then
				markup = 0
			Else
				markup = 100 * commission / (100 - commission)
			End If

			Return Round(markup, 4)
		End Function

		''' <summary>
		''' Does the inverse of orderFromCommissionToMarkup, for example 25 gives 2500/125 = 20. A
		''' markup of -100 would divide by zero, so it returns 0.
		''' </summary>
		Private Function orderFromMarkupToCommission(ByVal markup As Double) As Double
			Dim commission As Double = 0

			markup = OverrideBlank(markup, 0, "", 4)
			If markup = -100 Then
				commission = 0
			Else
				commission = 100 * markup / (100 + markup)
			End If

			Return Round(commission, 4)
		End Function


#End Region

	End Class

End Namespace
