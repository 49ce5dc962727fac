' Saves a purchasing voucher and everything attached to it in one request: header, several kinds
' of detail lines, prepayments, credits, a labor line and per-line sales taxes. updateData first
' copies the tax rows and time entries into the #tax and #labor session temp tables while the
' connection is held open. It then collects the projects touched by the voucher's current detail.
' Next it saves the header and each child set inside one transaction, committing only when no
' error has been recorded. Imported vouchers skip the order, receipt, prepayment, credit and labor
' saves, and may instead be approved and posted in the same transaction.
#Region " Imports "

Imports System.Data.SqlClient

Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Imports nsoftware.InEBank
Imports nsoftware.IPWorks

#End Region

Namespace Purchasing

	Partial Public Class Voucher
		Inherits TransactionEntryBase
		Implements IValidation
#Region " Public Methods "

#Region " Update Data "

		''' <summary>
		''' Returns the response object. Its "key" entry holds the saved voucher key, or 0 when
		''' recorded errors forced a rollback.
		''' </summary>
		Public Overrides Function updateData(ByVal request As ASObject) As ASObject

			' When initRequest fails, the response is returned without any further work by this
			' method.
			If initRequest(request, True, False) = False Then
				Return response
			End If

			' htProjectKeys lives on the instance and is cleared on every call, so project keys
			' from an earlier call never reach this call's rollup.
			If Me.htProjectKeys Is Nothing Then
				Me.htProjectKeys = New Hashtable
			End If
			Me.htProjectKeys.Clear()

			Dim sProcess As String = ""

			' Read in parameters 
			Dim aoHeader As ASObject
			Dim aoLaborLine As ASObject
			Dim aoLines As ASObject
			Dim aoERs As ASObject
			Dim aoPOs As ASObject
			Dim aoIOs As ASObject
			Dim aoBOs As ASObject
			Dim aoPrepayments As ASObject
			Dim aoCredits As ASObject
			Dim aTaxes As Array
			Dim aTaxesPO As Array
			Dim aTaxesIO As Array
			Dim aTaxesBO As Array
			Dim aTaxesER As Array
			Dim aLabor As Array
			Dim sSQL As String
			Dim oData As DataManager
			Dim oRow As Object

			Dim oVoucherKey As Int64
			Dim lClassKey As Int64
			Dim iPosted As Integer
			Dim bIsImport As Boolean
			Dim iApproved As Integer
			Dim bIsNew As Boolean

			' A failure while reading parameters is recorded, with sProcess naming the step
			' reached, and execution still continues to the steps below.
			Try
				sProcess = " - error setting header"
				aoHeader = parms.Item("header")
				aoLaborLine = parms.Item("laborline")

				sProcess = " - error setting lines"
				aoLines = parms.Item("lines")
				aoERs = parms.Item("ers")
				aoPOs = parms.Item("pos")
				aoIOs = parms.Item("ios")
				aoBOs = parms.Item("bos")
				aoPrepayments = parms.Item("prepayments")
				aoCredits = parms.Item("credits")

				sProcess = " - error setting taxes"
				aTaxes = CType(parms.Item("taxes"), Array)
				aTaxesPO = CType(parms.Item("taxesPO"), Array)
				aTaxesIO = CType(parms.Item("taxesIO"), Array)
				aTaxesBO = CType(parms.Item("taxesBO"), Array)
				aTaxesER = CType(parms.Item("taxesER"), Array)
				aLabor = CType(parms.Item("labor"), Array)

				sProcess = " - error setting header fields"

				oVoucherKey = oUtil.OverrideBlank(aoHeader.Item("VoucherKey"), 0, "")
				lClassKey = oUtil.OverrideBlank(aoHeader.Item("ClassKey"), 0, "")
				iPosted = oUtil.OverrideBlank(aoHeader.Item("Posted"), 0, "")
				bIsImport = oUtil.OverrideBlank(aoHeader.Item("Import"), False, "")
				iApproved = oUtil.OverrideBlank(aoHeader.Item("Approved"), 0, "")

				If oVoucherKey > 0 Then
					bIsNew = True
				End If

			Catch ex As Exception
				appendError(ex.Message & sProcess, "row", "", "")
			End Try

			' The temp tables filled below exist only for this connection's session, so automatic
			' closing stays off until the end. Every early return below switches it back on and
			' calls setEndTime.
			oDBFramework.AutoCloseConnection = False

			If updateDataCreateTables() = False Then
				oDBFramework.AutoCloseConnection = True
				setEndTime()
				Return response
			End If

			' An upper bound of -1 gives a zero-length array, so a missing tax or labor list makes
			' its loop run zero times instead of failing on Nothing.
			Dim aDefaultArray(-1) As String
			If aTaxes Is Nothing Then aTaxes = aDefaultArray
			If aTaxesPO Is Nothing Then aTaxesPO = aDefaultArray
			If aTaxesIO Is Nothing Then aTaxesIO = aDefaultArray
			If aTaxesBO Is Nothing Then aTaxesBO = aDefaultArray
			If aTaxesER Is Nothing Then aTaxesER = aDefaultArray
			If aLabor Is Nothing Then aLabor = aDefaultArray

			oDBFramework.RemoveParameters(False)

			' Each tax row becomes one #tax row tagged with the entity name of its list ('lines'
			' here, then 'pos', 'ios', 'bos' and 'ers'), with Action 'update' and UpdateFlag 0.
			' The first failed insert ends the whole call before any transaction has started.
			For Each oRow In aTaxes
				sSQL = "insert #tax (Entity, OldKey, NewKey, SalesTaxKey, SalesTaxAmount, Action, UpdateFlag)"
				sSQL = sSQL & " values ('lines' "
				sSQL = sSQL & " , @OldKey"
				sSQL = sSQL & " , @NewKey"
				sSQL = sSQL & " , @SalesTaxKey"
				sSQL = sSQL & " , @SalesTaxAmount"
				sSQL = sSQL & " , 'update', 0)"
				Try
					addTaxRowParameters(oRow)
					oDBFramework.ExecNonQuery(CommandType.Text, sSQL, True)
				Catch ex As Exception
					appendError("The vendor invoice could not be updated, inserting line taxes into #tax table failed", "row", "", "")
					oDBFramework.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			For Each oRow In aTaxesPO
				sSQL = "insert #tax (Entity, OldKey, NewKey, SalesTaxKey, SalesTaxAmount, Action, UpdateFlag)"
				sSQL = sSQL & " values ('pos' "
				sSQL = sSQL & " , @OldKey"
				sSQL = sSQL & " , @NewKey"
				sSQL = sSQL & " , @SalesTaxKey"
				sSQL = sSQL & " , @SalesTaxAmount"
				sSQL = sSQL & " , 'update', 0)"
				Try
					addTaxRowParameters(oRow)
					oDBFramework.ExecNonQuery(CommandType.Text, sSQL, True)
				Catch ex As Exception
					appendError("The vendor invoice could not be updated, inserting order taxes into #tax table failed", "row", "", "")
					oDBFramework.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			For Each oRow In aTaxesIO
				sSQL = "insert #tax (Entity, OldKey, NewKey, SalesTaxKey, SalesTaxAmount, Action, UpdateFlag)"
				sSQL = sSQL & " values ('ios' "
				sSQL = sSQL & " , @OldKey"
				sSQL = sSQL & " , @NewKey"
				sSQL = sSQL & " , @SalesTaxKey"
				sSQL = sSQL & " , @SalesTaxAmount"
				sSQL = sSQL & " , 'update', 0)"
				Try
					addTaxRowParameters(oRow)
					oDBFramework.ExecNonQuery(CommandType.Text, sSQL, True)
				Catch ex As Exception
					appendError("The vendor invoice could not be updated, inserting order taxes into #tax table failed", "row", "", "")
					oDBFramework.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			For Each oRow In aTaxesBO
				sSQL = "insert #tax (Entity, OldKey, NewKey, SalesTaxKey, SalesTaxAmount, Action, UpdateFlag)"
				sSQL = sSQL & " values ('bos' "
				sSQL = sSQL & " , @OldKey"
				sSQL = sSQL & " , @NewKey"
				sSQL = sSQL & " , @SalesTaxKey"
				sSQL = sSQL & " , @SalesTaxAmount"
				sSQL = sSQL & " , 'update', 0)"
				Try
					addTaxRowParameters(oRow)
					oDBFramework.ExecNonQuery(CommandType.Text, sSQL, True)
				Catch ex As Exception
					appendError("The vendor invoice could not be updated, inserting order taxes into #tax table failed", "row", "", "")
					oDBFramework.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			For Each oRow In aTaxesER
				sSQL = "insert #tax (Entity, OldKey, NewKey, SalesTaxKey, SalesTaxAmount, Action, UpdateFlag)"
				sSQL = sSQL & " values ('ers' "
				sSQL = sSQL & " , @OldKey"
				sSQL = sSQL & " , @NewKey"
				sSQL = sSQL & " , @SalesTaxKey"
				sSQL = sSQL & " , @SalesTaxAmount"
				sSQL = sSQL & " , 'update', 0)"
				Try
					addTaxRowParameters(oRow)
					oDBFramework.ExecNonQuery(CommandType.Text, sSQL, True)
				Catch ex As Exception
					appendError("The vendor invoice could not be updated, inserting order taxes into #tax table failed", "row", "", "")
					oDBFramework.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			' Time entries go into #labor, one row per entry. Parameters are cleared for each row
			' because each row supplies both values afresh.
			For Each oRow In aLabor
				sSQL = "insert #labor (TimeKey, CostRate) values ("
				sSQL = sSQL & "@TimeKey "
				sSQL = sSQL & ", @CostRate"
				sSQL = sSQL & " ) "
				Try
					oDBFramework.RemoveParameters(False)
					d.AddParameter("@TimeKey", u.OverrideBlank(oRow("TimeKey"), ""), Nothing, Nothing)
					d.AddParameter("@CostRate", u.OverrideBlank(oRow("CostRate"), 0.0, "", 4), Nothing, Nothing)
					oDBFramework.ExecNonQuery(CommandType.Text, sSQL, True)
				Catch ex As Exception
					appendError("The vendor invoice could not be updated, inserting time entry into #labor table failed", "row", "", "")
					oDBFramework.AutoCloseConnection = True
					setEndTime()
					Return response
				End Try
			Next

			'Figure out the affected projects from the voucher detail
			If oVoucherKey > 0 Then
				' Only an existing voucher has detail rows to read. The key is an Int64, so
				' concatenating it into the SQL yields plain digits. The rows are read before the
				' save, so projects of lines that the save later removes are still collected.
				sSQL = "select distinct vd.ProjectKey from tVoucherDetail vd (nolock) "
				sSQL &= " inner join tVoucher v (nolock) on vd.VoucherKey = v.VoucherKey "
				sSQL &= " where v.VoucherKey = " & oVoucherKey
				oDBFramework.RemoveParameters(False)
				Dim dv As DataView = oDBFramework.ExecuteDataView(CommandType.Text, sSQL)
				Dim lProjectKey As Int64
				If oDBFramework.Populated Then
					For i As Integer = 0 To dv.Count - 1
						lProjectKey = oUtil.OverrideNull(dv.Item(i).Item("ProjectKey"), 0)
						' Add into hashtable 
						If Not htProjectKeys.ContainsKey(lProjectKey) Then
							htProjectKeys.Add(lProjectKey, lProjectKey)
						End If
					Next
				End If
			End If


			' From here on, every write shares one transaction, which is committed or rolled back
			' at the end depending on errorsExist.
			oDBFramework.BeginTransaction()

			Try
				If oVoucherKey > 0 Then
					sProcess = " - error checking credits"

					' For an existing voucher, spGLPostCreditLogWarning receives the header's
					' exchange rate as @NewExchangeRate, along with the company, entity and user
					' keys, before the header is rewritten.
					oDBFramework.RemoveParameters(False)
					oDBFramework.AddParameter("@CompanyKey", companyKey, Nothing, Nothing)
					oDBFramework.AddParameter("@Entity", "VOUCHER", Nothing, Nothing)
					oDBFramework.AddParameter("@EntityKey", oVoucherKey, Nothing, Nothing)
					oDBFramework.AddParameter("@UserKey", userKey, Nothing, Nothing)
					d.AddParameter("@NewExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(aoHeader.Item("ExchangeRate"), 1.0, "", 6), 24, 7)
					oDBFramework.ExecNonQuery("spGLPostCreditLogWarning")

				End If

				sProcess = " - error saving header"

				' updateVoucherHeader returns the saved key. A result of 0 or less skips every
				' child save and falls through to the commit-or-rollback check.
				oVoucherKey = updateVoucherHeader(aoHeader)

				If oVoucherKey > 0 Then

					' The key, total and currency are stored in member fields before any child set
					' is saved.
					mlVoucherKey = oVoucherKey
					mcVoucherTotal = oUtil.OverrideBlank(aoHeader.Item("VoucherTotal"), 0.0, "", 2)
					msCurrencyID = oUtil.OverrideBlank(aoHeader.Item("CurrencyID"), "")

					' Each child save is guarded by errorsExist, so the first recorded error stops
					' all later saves and leads to a rollback.
					If errorsExist = False Then
						sProcess = " - error saving lines"
						oData = New DataManager(aoLines)
						sProcess = " - error saving lines."
						' Child rows are given the saved header key as their VoucherKey parent key
						' through setParentKey before updateDM processes them.
						oData.setParentKey("VoucherKey", 0, oVoucherKey)
						sProcess = " - error saving lines.."
						' The key map returned by updateDM goes back in the response under a
						' separate name per child set. Lines, POs, IOs, BOs and ERs all pass
						' updateLine for both insert and update, and deleteLine for removal.
						response.Item("keyMapLines") = updateDM(oData, "Lines", "VoucherDetailKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine, True)
					End If

					' Non-imported vouchers save every child set. Imported ones save only lines
					' and taxes, and may then be approved or posted.
					If bIsImport = False Then
						If errorsExist = False Then
							sProcess = " - error saving purchase orders"
							oData = New DataManager(aoPOs)
							oData.setParentKey("VoucherKey", 0, oVoucherKey)
							response.Item("keyMapPOs") = updateDM(oData, "POs", "VoucherDetailKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine, True)
						End If

						If errorsExist = False Then
							sProcess = " - error saving insertion orders"
							oData = New DataManager(aoIOs)
							oData.setParentKey("VoucherKey", 0, oVoucherKey)
							response.Item("keyMapIOs") = updateDM(oData, "IOs", "VoucherDetailKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine, True)
						End If

						If errorsExist = False Then
							sProcess = " - error saving broadcast orders"
							oData = New DataManager(aoBOs)
							oData.setParentKey("VoucherKey", 0, oVoucherKey)
							response.Item("keyMapBOs") = updateDM(oData, "BOs", "VoucherDetailKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine, True)
						End If

						If errorsExist = False Then
							sProcess = " - error saving expense receipts"
							oData = New DataManager(aoERs)
							oData.setParentKey("VoucherKey", 0, oVoucherKey)
							response.Item("keyMapERs") = updateDM(oData, "ERs", "VoucherDetailKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine, True)
						End If

						If errorsExist = False Then
							sProcess = " - error saving prepayments"
							oData = New DataManager(aoPrepayments)
							oData.setParentKey("VoucherKey", 0, oVoucherKey)
							response.Item("keyMapPrepayments") = updateDM(oData, "Prepayments", "PaymentDetailKey", AddressOf updatePayment, AddressOf updatePayment, AddressOf deletePayment, True)
						End If

						' With a currency ID, credits are saved only when the voucher total is
						' negative: a total of -50.00 saves them, while 100.00 skips them. Without
						' a currency ID, credits are saved whenever no error exists.
						If msCurrencyID.Length > 0 Then
							'Written to handle currency scenario only

							If mcVoucherTotal < 0 Then
								If errorsExist = False Then
									sProcess = " - error saving credits"
									' Unlike the other sets, credits get no parent key, and
									' updateDM is called with False.
									oData = New DataManager(aoCredits)
									response.Item("keyMapCredits") = updateDM(oData, "Credits", "VoucherCreditKey", AddressOf updateCredit, AddressOf updateCredit, AddressOf deleteCredit, False)
								End If
							End If
						Else
							If errorsExist = False Then
								sProcess = " - error saving credits"
								oData = New DataManager(aoCredits)
								response.Item("keyMapCredits") = updateDM(oData, "Credits", "VoucherCreditKey", AddressOf updateCredit, AddressOf updateCredit, AddressOf deleteCredit, False)
							End If
						End If

						If errorsExist = False Then
							sProcess = " - error saving labor"

							' The labor line's cost, account, class, office, department, client
							' and tax values go to sptVoucherUpdateTimes. This runs on the same
							' session whose #labor rows were filled earlier.
							oDBFramework.RemoveParameters(False)
							oDBFramework.AddParameter("@VoucherKey", oVoucherKey, Nothing, Nothing)
							d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("TotalCost"), 0.0, "", 2)), Nothing, Nothing)
							d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("ExpenseAccountKey"), 0, "")), Nothing, Nothing)
							d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("ClassKey"), 0, ""), 0), Nothing, Nothing)
							d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("OfficeKey"), 0, ""), 0), Nothing, Nothing)
							d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("DepartmentKey"), 0, ""), 0), Nothing, Nothing)
							d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("ClientKey"), 0, ""), 0), Nothing, Nothing)
							d.AddParameter("@Taxable", SqlDbType.TinyInt, 1, u.DBValue(u.OverrideBlank(aoLaborLine.Item("Taxable"), 0, ""), 0), Nothing, Nothing)
							d.AddParameter("@Taxable2", SqlDbType.TinyInt, 1, u.DBValue(u.OverrideBlank(aoLaborLine.Item("Taxable2"), 0, ""), 0), Nothing, Nothing)
							d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("SalesTaxAmount"), 0.0, "", 2)), Nothing, Nothing)
							d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("SalesTax1Amount"), 0.0, "", 2)), Nothing, Nothing)
							d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(aoLaborLine.Item("SalesTax2Amount"), 0.0, "", 2)), Nothing, Nothing)
							oDBFramework.ExecNonQuery("sptVoucherUpdateTimes")

						End If

						If errorsExist = False Then
							sProcess = " - error saving taxes"

							' Voucher taxes are inserted only after every detail set is saved, on
							' the same session that holds the #tax rows.
							oDBFramework.RemoveParameters(False)
							oDBFramework.AddParameter("@VoucherKey", oVoucherKey, Nothing, Nothing)
							oDBFramework.ExecNonQuery("sptVoucherDetailTaxInsertMultiple")
						End If

					Else

						If Me.errorsExist = False Then
							sProcess = " - error saving taxes."

							oDBFramework.RemoveParameters(False)
							oDBFramework.AddParameter("@VoucherKey", oVoucherKey, Nothing, Nothing)
							oDBFramework.ExecNonQuery("sptVoucherDetailTaxInsertMultiple")

							' A nonzero Posted flag approves and then posts the voucher; otherwise
							' an Approved value of 1 only approves it. For example, Posted 1 with
							' Approved 0 still approves and posts.
							If iPosted <> 0 Then
								approve(oVoucherKey)
								Dim sVendorID As String = CStr(f.GetCompanyRow(u.OverrideBlank(aoHeader.Item("VendorKey"), 0, ""))("VendorID"))
								post(oVoucherKey, oUtil.OverrideBlank(aoHeader.Item("InvoiceNumber")), oUtil.OverrideBlank(aoHeader.Item("GLCompanyKey"), 0, ""), "")
							ElseIf iApproved = 1 Then
								approve(oVoucherKey)
							End If

						End If

					End If

				End If

				' An error recorded anywhere above, including inside child saves, rolls back every
				' write and returns key 0.
				If errorsExist = False Then
					oDBFramework.CommitTransaction()
				Else
					oDBFramework.RollbackTransaction()
					oVoucherKey = 0
				End If

			Catch ex As Exception
				' An exception rolls back the transaction and records the message with the step
				' from sProcess. The returned key is cleared only when bIsNew is False.
				oDBFramework.RollbackTransaction()
				If bIsNew = False Then
					oVoucherKey = 0
				End If
				appendError(ex.Message & sProcess, "row", "", "")
			End Try

			' Automatic closing is restored on both outcomes, because nothing after the
			' transaction returns early.
			oDBFramework.AutoCloseConnection = True

			' Project rollup runs after the commit, and only when nothing failed.
			If Not errorsExist Then
				projectRollup()
			End If

			response.Item("key") = oVoucherKey

			Return setResponse()

		End Function

		''' <summary>
		''' Builds the four tax parameters for one incoming row after clearing any left from the
		''' previous insert. OldKey and NewKey both take the row's VoucherDetailKey, so a row with
		''' VoucherDetailKey 12, SalesTaxKey 3 and SalesTaxAmount 4.5 inserts OldKey 12 and NewKey
		''' 12.
		''' </summary>
		Private Sub addTaxRowParameters(ByVal oRow As Object)
			oDBFramework.RemoveParameters(False)
			d.AddParameter("@OldKey", u.OverrideBlank(oRow("VoucherDetailKey"), 0, ""), Nothing, Nothing)
			d.AddParameter("@NewKey", u.OverrideBlank(oRow("VoucherDetailKey"), 0, ""), Nothing, Nothing)
			d.AddParameter("@SalesTaxKey", u.OverrideBlank(oRow("SalesTaxKey"), 0, ""), Nothing, Nothing)
			d.AddParameter("@SalesTaxAmount", u.OverrideBlank(oRow("SalesTaxAmount"), 0.0, "", 2), Nothing, Nothing)
		End Sub

#End Region


#End Region

	End Class

End Namespace
