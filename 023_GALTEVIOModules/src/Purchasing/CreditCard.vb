' Serves the client screens for credit card charges: loading a charge with its lines, applied
' vendor invoices, payments, prepayments and attachments; saving it; moving it through submit,
' approve, reject, unapprove, post, unpost, void and delete; paying vendor invoices by card;
' emailing card details to a vendor; and validating imported rows through IValidation. Each public
' entry point calls initRequest first and ends with setResponse, so messages added along the way
' reach the client. During a save, htProjectKeys gathers every project the charge touches, and
' projectRollup reads it at the end. addRowErrors decides whether line handlers report errors per
' line or for the whole row. updateData has a fixed order: the connection is held open, the
' #tApply temp table is created, and only then does the transaction begin.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Purchasing
	''' <summary>
	''' Supplies the getData, updateData and deleteData overrides for the transaction-entry base and
	''' the prepImport and validateData pair for imports. Every other public function is an extra
	''' remote call that follows the same initRequest and setResponse pattern.
	''' </summary>
	Public Class CreditCard
		Inherits TransactionEntryBase
		Implements IValidation

		''' <summary>
		''' Used as a set: each project key is stored as both key and value, so adding the same
		''' project twice is skipped. Both update entry points create and clear it. Pre-existing,
		''' inserted and updated lines add to it, and projectRollup sends the result. getData and
		''' the other read calls never touch it.
		''' </summary>
		Private htProjectKeys As Hashtable
		''' <summary>
		''' Read from the request only in updateData. When it is 1, the line handlers report each
		''' failure against its line's VoucherDetailKey under "line". Otherwise they report one
		''' message under "row". updateDataForAddScreen does not reset it, so it keeps whatever the
		''' last updateData on this instance set, or 0.
		''' </summary>
		Private addRowErrors As Integer = 0
		''' <summary>
		''' Used by updateData for the vendor lookup and the event log. Most other methods declare a
		''' local f of the same type, which hides this field inside them.
		''' </summary>
		Private f As Functions = New Functions()

		''' <summary>
		''' Get the information about the credit card charge.
		''' </summary>
		''' <param name="request">
		''' Parameters:<br/>
		''' VoucherKey -- int<br/>
		''' isAdmin -- int (0 or 1) (Optional) -- If the user has the rights to view credit card information or not.<br/>
		''' </param>
		''' <returns>
		''' tx -- int<br/>
		''' </returns>
		''' <remarks>None.</remarks>
		Public Overrides Function getData(request As ASObject) As ASObject
			' When initRequest returns False, the unchanged response goes back without any data
			' calls. Every public entry point in the class opens the same way.
			If Not initRequest(request) Then
				Return response
			End If

			' A missing VoucherKey becomes 0. If sptVoucherGet then returns no row, o is Nothing,
			' the header sent back is Nothing, and boughtByKey below falls back to the current
			' user.
			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)
			' Only non-admin callers have CCNumber and CCV rewritten through maskCCData, with 4
			' for the number and 0 for the code. Admins receive the stored values unchanged.
			Dim isAdmin As Boolean = u.OverrideBlank(parms("isAdmin"), False)

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			Dim o As ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptVoucherGet"))
			If Not IsNothing(o) Then
				If Not isAdmin Then
					o.Item("CCNumber") = u.maskCCData(u.OverrideBlank(o.Item("CCNumber")), 4)
					o.Item("CCV") = u.maskCCData(u.OverrideBlank(o.Item("CCV")), 0)
				End If
			End If
			response.Item("header") = o

			' The same single @VoucherKey parameter serves the details, applied-vouchers and
			' payments queries, so the parameters are not rebuilt between these three calls.
			addTable(d.ExecuteDataTable("sptVoucherDetailGetList"), "details")
			addTable(d.ExecuteDataTable("sptVoucherCCGetList"), "vouchers")
			addTable(d.ExecuteDataTable("sptVoucherGetPayments"), "payments")

			' The prepayment query also needs @Restrict = 1, so the parameter set is rebuilt
			' before it runs.
			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			d.AddParameter("@Restrict", 1)
			addTable(d.ExecuteDataTable("sptVoucherGetPrePayments"), "prepayments")

			' The buyer and the card's GL account come from the loaded header. With no header (a
			' new charge), the buyer is the calling user and the account stays 0.
			Dim boughtByKey As Long = 0
			Dim apAccountKey As Long = 0
			If Not IsNothing(o) Then
				boughtByKey = u.OverrideBlank(o.Item("BoughtByKey"), 0)
				apAccountKey = u.OverrideBlank(o.Item("APAccountKey"), 0)
			Else
				boughtByKey = userKey
			End If

			' The card list is filtered by the caller, the buyer, active status and the charge's
			' current account key. The client can then offer the cards this buyer may use on this
			' charge.
			d.RemoveParameters()
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@BoughtByKey", boughtByKey)
			d.AddParameter("@Active", 1)
			d.AddParameter("@GLAccountKey", apAccountKey)

			' The result is fetched as a DataView and turned back into a table, because addTable
			' takes a DataTable.
			Dim dvCreditCards As DataView = d.ExecuteDataView("sptGLAccountGetUserCCList")
			addTable(dvCreditCards.ToTable, "creditCards")

			d.RemoveParameters()
			d.AddParameter("@UserKey", userKey)

			addTable(d.ExecuteDataTable("sptUserGet"), "user")

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			addTable(d.ExecuteDataTable("sptVoucherGetAttachments"), "attachments")

			' @CreditCardKey is fixed at 0 here, while getDataForAddScreen forwards the client's
			' value to the same procedure.
			d.RemoveParameters()
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@CreditCardKey", 0)
			d.AddParameter("@BoughtByKey", boughtByKey)
			addTable(d.ExecuteDataTable("sptVoucherGetCCDetail"), "ccdetail")

			Return setResponse()
		End Function

		''' <summary>
		''' Get information about who can have charges made on their credit card.
		''' </summary>
		''' <param name="request">
		''' Parameters:<br/>
		''' CreditCardKey -- int (Optional)<br/>
		''' BoughtByKey -- int (Optional)<br/>
		''' </param>
		''' <returns>
		''' tx -- int<br/>
		''' header (table) -- Contains information about the credit card<br/>
		''' - CreditCardKey<br/>
		''' - CardNumber (masked)<br/>
		''' - NameOnCard<br/>
		''' - ExpMonth<br/>
		''' - ExpYear<br/>
		''' </returns>
		''' <remarks>None.</remarks>
		Public Function getDataForAddScreen(request As ASObject) As ASObject

			' Loads only what the quick-add screen needs: the card details available to the caller
			' for the given card and buyer.
			If Not initRequest(request) Then
				Return response
			End If

			d.RemoveParameters()
			d.AddParameter("@UserKey", userKey)
			' Both keys are optional. They are passed through u.DBValue rather than defaulted to
			' 0, so a missing value is handled by that call.
			d.AddParameter("@CreditCardKey", SqlDbType.Int, 16, u.DBValue(parms("CreditCardKey")))
			d.AddParameter("@BoughtByKey", SqlDbType.Int, 16, u.DBValue(parms("BoughtByKey")))
			Dim ds As DataSet = d.ExecuteDataset("sptVoucherGetCCDetail")

			' A negative return means no card can be offered. -1 means the caller has no card and
			' may not use anyone else's. -2 means no other card users exist. Any other negative
			' code adds no message and also sends no header.
			If 0 > d.ReturnValue Then
				Select Case d.ReturnValue
					Case -1
						appendError("You have no credit cards and are not allowed to use other people's credit cards", "row")
					Case -2
						appendError("There are no available people who are credit card users", "row")
				End Select
			Else
				'Check the sptVoucherGetCCDetail proc
				addTable(ds.Tables(0), "header")
			End If

			Return setResponse()
		End Function

		Public Overrides Function updateData(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' The session is loaded for the current user only so that LogEvent can record who
			' updated the charge.
			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			' The field outlives a single call on the same instance. It is created once and then
			' cleared, so projects from an earlier save are not rolled up again.
			If htProjectKeys Is Nothing Then
				htProjectKeys = New Hashtable
			End If

			htProjectKeys.Clear()

			' One shared empty array stands in for every collection the simple form leaves out.
			Dim errors() As String = {}
			' approvePost is read from the top level first, then from the header, and otherwise is
			' 0. An imported row sets it when prepImport finds Approved.
			Dim approvePost As Integer = u.OverrideBlank(parms("approvePost"), u.OverrideBlank(parms("header")("approvePost"), 0), "")
			Dim submitApproval As Integer = u.OverrideBlank(parms("submitForApproval"), 0)
			Dim ccCharge As ASObject = parms("header")
			Dim lines As ASObject = parms("lines")
			Dim vouchers As Array = parms("vouchers")
			Dim prepayments As ASObject = parms("prepayments")
			' With no lines collection the request came from a single-line form. The header is
			' turned into one inserted line, and the applied vouchers, prepayments and deleted or
			' updated lines all become empty, so the rest of the save runs exactly as for a full
			' grid.
			If lines Is Nothing Then
				vouchers = errors
				prepayments = New ASObject
				prepayments("deletedItems") = errors
				prepayments("insertedItems") = errors
				prepayments("updatedItems") = errors

				lines = New ASObject
				lines("deletedItems") = errors
				lines("updatedItems") = errors

				' Copy the top level items down to the first line
				Dim line As ASObject = New ASObject()
				Dim linesInserted As ArrayList = New ArrayList()

				' A key of -1 marks the line as new. Its project, task, coding, tax and amount
				' fields are copied from the header, with the same fallbacks the header itself
				' would use.
				line("VoucherDetailKey") = -1
				line("ProjectKey") = u.OverrideBlank(ccCharge("ProjectKey"), 0, "")
				line("TaskKey") = u.OverrideBlank(ccCharge("TaskKey"), 0, "")
				line("ClientKey") = u.OverrideBlank(ccCharge("ClientKey"), 0, "")
				line("ItemKey") = u.OverrideBlank(ccCharge("ItemKey"), 0, "")
				line("ClassKey") = u.OverrideBlank(ccCharge("ClassKey"), 0, "")
				line("OfficeKey") = u.OverrideBlank(ccCharge("OfficeKey"), 0, "")
				line("DepartmentKey") = u.OverrideBlank(ccCharge("DepartmentKey"), 0, "")
				line("ExpenseAccountKey") = u.OverrideBlank(ccCharge("ExpenseAccountKey"), 0, "")
				line("Taxable") = u.OverrideBlank(ccCharge("Taxable"), 0, "")
				line("Taxable2") = u.OverrideBlank(ccCharge("Taxable2"), 0, "")
				line("SalesTax1Amount") = u.OverrideBlank(ccCharge("SalesTax1Amount"), 0.0, "", 2)
				line("SalesTax2Amount") = u.OverrideBlank(ccCharge("SalesTax2Amount"), 0.0, "", 2)
				line("Quantity") = u.OverrideBlank(ccCharge("Quantity"), 0, "")

				line("UnitCost") = u.OverrideBlank(ccCharge("UnitCost"), 0.0, "", 2)
				line("TotalCost") = u.OverrideBlank(ccCharge("TotalCost"), 0.0, "", 2)
				line("Billable") = u.OverrideBlank(ccCharge("Billable"), 0, "")
				line("Markup") = u.OverrideBlank(ccCharge("Markup"), 0.0, "", 2)
				line("UnitRate") = u.OverrideBlank(ccCharge("UnitRate"), 0.0, "", 2)
				line("BillableCost") = u.OverrideBlank(ccCharge("BillableCost"), 0.0, "", 2)

				line("UnitDescription") = u.OverrideBlank(ccCharge("UnitDescription"), "")
				line("ShortDescription") = u.OverrideBlank(ccCharge("ShortDescription"), "")

				linesInserted.Add(line)
				lines("insertedItems") = linesInserted.ToArray()

				' Copy some top level items into CC charge
				ccCharge("VoucherTotal") = u.OverrideBlank(ccCharge("TotalCost"), 0.0, "", 2)

				ccCharge("PostingDate") = u.OverrideBlank(ccCharge("PostingDate"), "")
				' DateReceived is taken from the invoice date. DueDate keeps its own value when
				' present and otherwise falls back to InvoiceDate.
				ccCharge("DateReceived") = u.OverrideBlank(ccCharge("InvoiceDate"), "")
				ccCharge("DueDate") = u.OverrideBlank(ccCharge("DueDate"), u.OverrideBlank(ccCharge("InvoiceDate"), ""))
				' Once copied to the line, the project is cleared from the header, so on this path
				' the project is carried only by the line.
				ccCharge("ProjectKey") = 0
			End If

			' The DataManager is built after the optional synthetic line, so both paths hand it
			' the same shape of insertedItems, updatedItems and deletedItems.
			Dim dm As DataManager = New DataManager(lines)
			' 0 means the charge is new. sptVoucherUpdateCC then returns the new key, which
			' replaces this value.
			Dim key As Long = u.OverrideBlank(ccCharge("VoucherKey"), 0)

			addRowErrors = u.OverrideBlank(parms("addRowErrors"), 0)

			' For an existing charge, the projects on its current lines are gathered before any
			' change. A project that loses its last line is still rolled up. Example: a line moved
			' from project 10 to project 12 adds 10 here and 12 in updateLine, and the rollup gets
			' both.
			If key > 0 Then
				Dim sSQL As String = "select distinct vd.ProjectKey from tVoucherDetail vd (nolock) "
				sSQL &= " inner join tVoucher v (nolock) on vd.VoucherKey = v.VoucherKey "
				sSQL &= " where v.VoucherKey = " & key

				d.RemoveParameters()
				Dim dvProjetKey As DataView = d.ExecuteDataView(CommandType.Text, sSQL)

				If d.Populated() Then
					Dim c As Integer
					Dim pk As Long

					For c = 0 To dvProjetKey.Count - 1
						' A line without a project maps to 0, and unlike the line handlers this
						' loop adds 0 to the set as well.
						pk = u.OverrideNull((dvProjetKey(c)("ProjectKey")), 0)

						If htProjectKeys.ContainsKey(pk) = False Then
							htProjectKeys.Add(pk, pk)
						End If
					Next
				End If
			End If

			' Keeping the connection open makes the temp table, the transaction and every later
			' call share one database session. Temp tables whose names start with # exist only in
			' the session that created them.
			d.AutoCloseConnection = False

			' This must run after the connection is held open and before BeginTransaction, so that
			' #tApply lives on the same session the transaction uses.
			updateDataCreateCashBasisTempTables()

			d.BeginTransaction()

			Try
				d.RemoveParameters()
				' The parameters follow the header fields one for one. Keys and amounts pass
				' through the same fallbacks used above, so a blank value never reaches the
				' procedure as an empty string.
				d.AddParameter("@VoucherKey", SqlDbType.Int, 16, key)
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@CreatedByKey", userKey)
				d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.OverrideBlank(ccCharge("VendorKey"), 0, ""))
				d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(ccCharge("InvoiceDate"), True))
				d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(ccCharge("PostingDate"), True))
				d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(ccCharge("InvoiceNumber"))))
				d.AddParameter("@DateReceived", SqlDbType.SmallDateTime, 16, u.DBValue(ccCharge("DateReceived")))
				d.AddParameterDec("@TermsPercent", u.DBValue(u.OverrideBlank(ccCharge("TermsPercent"), 0.0, "", 2)))
				d.AddParameter("@TermsDays", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("TermsDays"), 0, "")))
				d.AddParameter("@TermsNet", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("TermsNet"), 0, "")))
				d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(ccCharge("DueDate"), True))
				' @Description is sized by the description's own length, so the Text parameter is
				' exactly as long as the value sent.
				d.AddParameter("@Description", SqlDbType.Text, u.OverrideBlank(ccCharge("Description"), "").Length, u.DBValue(u.OverrideBlank(ccCharge("Description"), "")))
				d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ApprovedByKey"), 0, ""), 0))
				d.AddParameter("@APAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("APAccountKey"), 0, ""), 0))
				d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ClassKey"), 0, ""), 0))
				d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ProjectKey"), 0, ""), 0))
				d.AddParameter("@Downloaded", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(ccCharge("Downloaded"), 0, "")))
				d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("SalesTaxKey"), 0, "")))
				d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("SalesTax2Key"), 0, "")))
				d.AddParameter("@SalesTax1Amount", SqlDbType.Money, u.OverrideBlank(ccCharge("SalesTax1Amount"), 0.0, "", 2))
				d.AddParameter("@SalesTax2Amount", SqlDbType.Money, u.OverrideBlank(ccCharge("SalesTax2Amount"), 0.0, "", 2))
				d.AddParameter("@VoucherTotal", SqlDbType.Money, u.OverrideBlank(ccCharge("VoucherTotal"), 0.0, "", 2))
				d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(ccCharge("GLCompanyKey"), 0, ""), 0))
				d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(ccCharge("OfficeKey"), 0, ""), 0))
				d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, u.OverrideBlank(ccCharge("OpeningTransaction"), 0, ""))
				d.AddParameter("@BoughtFromKey", SqlDbType.Int, 16, u.OverrideBlank(ccCharge("BoughtFromKey"), 0, ""))
				d.AddParameter("@BoughtFrom", SqlDbType.VarChar, 250, u.OverrideBlank(ccCharge("BoughtFrom"), ""))
				d.AddParameter("@BoughtByKey", SqlDbType.Int, 16, u.OverrideBlank(ccCharge("BoughtByKey"), 0, ""))
				d.AddParameter("@VoucherType", SqlDbType.Int, 16, u.OverrideBlank(ccCharge("VoucherType"), 0, ""))
				d.AddParameter("@Receipt", SqlDbType.Int, 16, u.OverrideBlank(ccCharge("Receipt"), 0, ""))
				d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(ccCharge("CurrencyID"), "")))
				' The exchange rate falls back to 1.0 rounded to 6 places and is sent with
				' precision 24 and scale 7.
				d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(ccCharge("ExchangeRate"), 1.0, "", 6), 24, 7)

				d.ExecNonQuery("sptVoucherUpdateCC")

				' A negative return is a refusal code. -1 is a duplicate invoice number for the
				' vendor, -2 a project status that blocks expenses, -3 an already posted charge,
				' and -4 projects from another company. Other negative values add no message.
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						appendError("This invoice number already exists for this vendor", "row")
					ElseIf d.ReturnValue = -2 Then
						' There was a project status change resulting in expenses not being allowed on the project
						' Check if there are lines changed on the project with the bad status and if user can still edit
						d.RemoveParameters()
						d.AddParameter("@VoucherKey", key)
						Dim dvCurrVouchers As DataView = d.ExecuteDataView("sptVoucherCCGetList")

						' The array length converts to Boolean, so any non-empty list gives True
						' and an empty one False.
						Dim bLinesAdded As Boolean = vouchers.Length
						Dim bAtLeastOneSuccessful As Boolean = False

						For i As Integer = 0 To vouchers.Length - 1
							Dim dbl1099Amt As Double = u.OverrideBlank(vouchers(i)("Exclude1099"), 0.0, "", 2)
							' The view is narrowed to the current row for this voucher. For
							' example, VoucherKey 57 gives the filter "VoucherKey = 57". A voucher
							' not yet applied has no row, so its stored amount counts as 0 and any
							' non-zero Exclude1099 counts as a change.
							dvCurrVouchers.RowFilter = "VoucherKey = " & u.OverrideBlank(vouchers(i)("VoucherKey"), 0, "")

							Dim dblOrgInvoice1099Amt As Double = 0
							If dvCurrVouchers.Count = 1 Then
								dblOrgInvoice1099Amt = u.OverrideBlank(dvCurrVouchers(0)("Exclude1099"), 0.0, "", 2)
							End If

							' Amounts are different or checkbox status changed
							If dblOrgInvoice1099Amt <> dbl1099Amt Then
								' The whole vouchers array is passed each time an entry differs,
								' not just the changed one.
								updateVoucherCC(key, vouchers)
								bAtLeastOneSuccessful = True
							End If
						Next

						' The status message appears only when vouchers were sent and none of them
						' had a changed Exclude1099 amount.
						If bAtLeastOneSuccessful = False And bLinesAdded = True Then
							appendError("The Project Status on the selected project does not allow Expenses to be added", "row")
						End If
					ElseIf d.ReturnValue = -3 Then
						appendError("This invoice has been posted", "row")
					ElseIf d.ReturnValue = -4 Then
						appendError("Projects on lines belong to a different Company.", "row")
					End If
				Else
					' A non-negative return is the charge's key: new for an insert, unchanged for
					' an update. Lines and prepayments are attached to it.
					key = d.ReturnValue

					' The vendor row is read only to put its VendorID into the event log entry.
					Dim dr As DataRow = f.GetCompanyRow(u.OverrideBlank(ccCharge("VendorKey"), 0, ""))
					f.LogEvent(dbAdmin, "Credit Card Charge", key, "Update", 0, "Credit Card Charge " & u.OverrideBlank(ccCharge("InvoiceNumber")) & " was updated", u.OverrideBlank(ccCharge("InvoiceNumber")), u.OverrideNull(dr("VendorID"), ""))

					' Insert lines that are new. Update lines that have changed
					dm.setParentKey("VoucherKey", 0, key)
					' insertLine, updateLine and deleteLine each report failures through
					' appendError and do not throw, so errorsExist afterwards tells whether any
					' line failed.
					response("keyMapLines") = updateDM(dm, "Lines", "VoucherDetailKey", AddressOf insertLine, AddressOf updateLine, AddressOf deleteLine, False)

					' If we have any errors we should not update the vouchers
					If Not errorsExist() Then
						updateVoucherCC(key, vouchers)
					End If

					If Not errorsExist() Then
						' Save prepayment data
						dm = New DataManager(prepayments)
						dm.setParentKey("VoucherKey", 0, key)
						response("keyMapPrepayments") = updateDM(dm, "Prepayments", "PaymentDetailKey", AddressOf updatePayment, AddressOf updatePayment, AddressOf deletePayment, False)
					End If
				End If

				' All the writes succeed or fail together. On rollback the key sent back is 0, so
				' the client does not treat the charge as saved.
				If errorsExist() Then
					d.RollbackTransaction()
					key = 0
				Else
					d.CommitTransaction()
				End If
				d.AutoCloseConnection = True

				' Approval, posting and submission run after the commit, outside the transaction.
				' A failure there leaves the saved charge in place. When both flags are 1,
				' approvePost takes precedence over submitForApproval.
				If Not errorsExist() Then
					If (approvePost = 1) Then
						approveAndPost(key)
					ElseIf (submitApproval = 1) Then
						submitForApproval(key)
					End If

					' The rollup covers every project gathered from the existing, inserted and
					' updated lines.
					projectRollup()
				End If

			Catch ex As Exception
				' Any exception during the save rolls back all writes and reports key 0 together
				' with the exception message.
				appendError(ex.Message, "row")
				d.RollbackTransaction()
				key = 0
			End Try

			response.Item("key") = key
			Return setResponse()
		End Function

		''' <summary>
		''' Creates a charge and its single line in one sptVoucherInsertCC call, with no explicit
		''' transaction and no separate line handlers.
		''' </summary>
		Public Function updateDataForAddScreen(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			Dim ccCharge As ASObject = parms("header")
			' The header's project is the only project this path can touch, so the rollup set
			' holds just that key, or nothing when the key is 0 or missing.
			Dim projectKey As Long = u.OverrideBlank(ccCharge.Item("ProjectKey"), 0)
			Dim key As Long = 0
			Dim errorMessage As String = ""


			If htProjectKeys Is Nothing Then
				htProjectKeys = New Hashtable
			End If

			htProjectKeys.Clear()

			If projectKey > 0 Then
				If htProjectKeys.ContainsKey(projectKey) = False Then
					htProjectKeys.Add(projectKey, projectKey)
				End If
			End If


			Try
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ClientKey"), 0, ""), 0))
				d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("GLCompanyKey"), 0, ""), 0))
				d.AddParameter("@CreatedByKey", userKey)
				d.AddParameter("@APAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("APAccountKey"), 0, ""), 0))
				d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(ccCharge("InvoiceNumber"))))
				d.AddParameter("@BoughtByKey", SqlDbType.Int, 16, u.OverrideBlank(ccCharge("BoughtByKey"), 0, ""))
				d.AddParameter("@BoughtFromKey", SqlDbType.Int, 16, u.OverrideBlank(ccCharge("BoughtFromKey"), 0, ""))
				d.AddParameter("@BoughtFrom", SqlDbType.VarChar, 250, u.OverrideBlank(ccCharge("BoughtFrom"), ""))
				d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(ccCharge("InvoiceDate"), True))
				d.AddParameter("@VoucherType", SqlDbType.Int, 16, u.OverrideBlank(ccCharge("VoucherType"), 0, ""))
				d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("SalesTaxKey"), 0, "")))
				d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("SalesTax2Key"), 0, "")))
				d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ItemKey"), 0, ""), 0))
				d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(u.OverrideBlank(ccCharge("Quantity"), 0.0, "", 2)))
				d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("UnitCost"), 0.0, "", 2)))
				d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("TotalCost"), 0.0, "", 2)))
				d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(ccCharge("Billable"), 0, "")))
				d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(u.OverrideBlank(ccCharge("Markup"), 0.0, "", 2)))
				d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("UnitRate"), 0.0, "", 2)))
				d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("BillableCost"), 0.0, "", 2)))
				d.AddParameter("@ShortDescription", SqlDbType.VarChar, 500, u.DBValue(u.OverrideBlank(ccCharge("ShortDescription"))))
				d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ProjectKey"), 0, ""), 0))
				d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("TaskKey"), 0, ""), 0))
				d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ClassKey"), 0, ""), 0))
				d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(ccCharge("OfficeKey"), 0, ""), 0))
				d.AddParameter("@DepartmentKey", u.DBValue(u.OverrideBlank(ccCharge("DepartmentKey"), 0, ""), 0))
				d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ExpenseAccountKey"), 0, ""), 0))
				d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("SalesTax1Amount"), 0.0, "", 2)))
				d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("SalesTax2Amount"), 0.0, "", 2)))
				d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(ccCharge("Taxable"), 0, "")))
				d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(ccCharge("Taxable2"), 0, "")))
				d.AddParameter("@Receipt", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(ccCharge("Receipt"), 0, "")))
				d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(ccCharge("ApprovedByKey"), 0, ""), 0))
				d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(ccCharge("CurrencyID"), "")))
				d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(ccCharge("ExchangeRate"), 1.0, "", 6), 24, 7)
				d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(ccCharge("PCurrencyID"), "")))
				d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(ccCharge("PExchangeRate"), 1.0, "", 6), 24, 7)
				d.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("PTotalCost"), 0.0, "", 2)))
				d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("Exclude1099"), 0.0, "", 2)))
				' A gross amount of 0 falls back to the billable cost. For example, with
				' GrossAmount blank and BillableCost 110.00, @GrossAmount is 110.00.
				If u.OverrideBlank(ccCharge("GrossAmount"), 0.0, "", 2) = 0.0 Then
					d.AddParameter("@GrossAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("BillableCost"), 0.0, "", 2)))
				Else
					d.AddParameter("@GrossAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(ccCharge("GrossAmount"), 0.0, "", 2)))
				End If

				d.ExecNonQuery("sptVoucherInsertCC")

				' The procedure uses -1 for a bad task, the -100x range for header refusals and
				' the -200x range for line refusals. Any other negative value gets the generic
				' insert message.
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						appendError("The task is invalid or does not track budgets and expenses", "row")
					ElseIf d.ReturnValue = -1001 Then
						appendError("This invoice number already exists for this vendor", "row")
					ElseIf d.ReturnValue = -1002 Then
						appendError("The Project Status on the selected project does not allow Expenses to be added", "row")
					ElseIf d.ReturnValue = -1003 Then
						appendError("This invoice has been posted", "row")
					ElseIf d.ReturnValue = -1004 Then
						appendError("Projects on lines belong to a different Company.", "row")
					ElseIf d.ReturnValue = -2001 Then
						appendError("An error occurred while inserting the vendor invoice line", "row")
					ElseIf d.ReturnValue = -2002 Then
						appendError("The Project Status on the selected project does not allow Expenses to be added", "row")
					ElseIf d.ReturnValue = -2003 Then
						appendError("The invoice is already posted", "row")
					Else
						appendError("An error occurred while inserting the vendor invoice", "row")
					End If
				Else
					key = d.ReturnValue
					' On success the log entry takes VendorID straight from the header sent by the
					' client, not from a lookup.
					f.LogEvent(dbAdmin, "Credit Card Charge", key, "Insert", 0, "Credit Card Charge " & u.OverrideBlank(ccCharge("InvoiceNumber")) & " was inserted", u.OverrideBlank(ccCharge("InvoiceNumber")), u.OverrideBlank(ccCharge("VendorID")), 0)
				End If

				' The rollup runs whether or not the insert succeeded, using only the header's
				' project key.
				projectRollup()

			Catch ex As Exception
				appendError(ex.Message, "row")
			End Try

			' key stays 0 when the insert was refused or threw, so the client can tell failure by
			' the key alone.
			response.Item("key") = key
			Return setResponse()
		End Function

		Private Sub updateDataCreateCashBasisTempTables()
			' Builds #tApply with line key, line amount, already applied, amount to apply and a
			' do-not-apply flag. This class never reads the table itself; it only creates it on
			' the held connection before updateData's transaction.
			Dim sSQL As String = " CREATE TABLE #tApply ("
			sSQL &= " LineKey int null"
			sSQL &= " ,LineAmount money null"
			sSQL &= " ,AlreadyApplied money null"
			sSQL &= " ,ToApply money null"
			sSQL &= " ,DoNotApply int null"
			sSQL &= " )" & vbTab

			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		End Sub

		Private Function insertLine(item As ASObject) As Long
			' Returns the new VoucherDetailKey on success and 0 on any refusal. The caller tells
			' failure apart through errorsExist, not through this value.
			Dim Key As Long = 0
			Dim voucherKey As Long = u.OverrideBlank(item("VoucherKey"), 0)
			Dim projectKey As Long = u.OverrideBlank(item("ProjectKey"), 0)

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.OverrideBlank(item("VoucherKey"), 0))
			d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClientKey"), 0, ""), 0))
			d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(projectKey, 0))
			d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("TaskKey"), 0, ""), 0))
			d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ItemKey"), 0, ""), 0))
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClassKey"), 0, ""), 0))
			d.AddParameter("@ShortDescription", SqlDbType.VarChar, 2000, u.DBValue(u.OverrideBlank(item("ShortDescription"))))
			d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(u.OverrideBlank(item("Quantity"), 0.0, "", 2)))
			d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("UnitCost"), 0.0, "", 2)))
			d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription"))))
			d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("TotalCost"), 0.0, "", 2)))
			d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("UnitRate"), 0.0, "", 2)))
			d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Billable"), 0, "")))
			d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(u.OverrideBlank(item("Markup"), 0.0, "", 2)))
			d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("BillableCost"), 0.0, "", 2)))
			d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ExpenseAccountKey"), 0, ""), 0))
			d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable"), 0, "")))
			d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable2"), 0, "")))
			d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2)))
			d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2)))
			d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(item("OfficeKey"), 0, ""), 0))
			d.AddParameter("@DepartmentKey", u.DBValue(u.OverrideBlank(item("DepartmentKey"), 0, ""), 0))
			' @CheckProject is always 0 from this path.
			d.AddParameter("@CheckProject", 0)
			d.AddParameter("@TargetGLCompanyKey", u.DBValue(u.OverrideBlank(item("TargetGLCompanyKey"), 0, ""), 0))
			d.AddParameter("@GrossAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("GrossAmount"), 0.0, "", 2)))
			d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(item("PCurrencyID"), "")))
			d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(item("PExchangeRate"), 1.0, "", 6), 24, 7)
			d.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("PTotalCost"), 0.0, "", 2)))
			d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("Exclude1099"), 0.0, "", 2)))
			' The new row's identity comes back through the @oIdentity output parameter and is
			' read with GetIdentity only after a non-negative return.
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptVoucherDetailInsertCC")
			'Call the add voucher detail proc to insert it into the table
			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					'Add error message
					If d.ReturnValue = -1 Then
						' In line mode the error carries the item's own VoucherDetailKey, which
						' for a new client row can be non-positive, such as the -1 given to the
						' synthetic line.
						If (addRowErrors = 1) Then
							appendError("This value could not be added", "line", u.OverrideBlank(item("VoucherDetailKey"), 0, ""))
						Else
							appendError("An expense line could not be added", "row")
						End If
					ElseIf d.ReturnValue = -2 Then
						If (addRowErrors = 1) Then
							appendError("The Project Status on the selected project does not allow Expenses to be added", "line", u.OverrideBlank(item("VoucherDetailKey"), 0, ""))
						Else
							appendError("The Project Status on a project selected on an expense line does not allow Expenses to be added", "row")
						End If
					ElseIf d.ReturnValue = -3 Then
						If (addRowErrors = 1) Then
							appendError("An expense line could not be added because the card charge is posted", "line", u.OverrideBlank(item("VoucherDetailKey"), 0, ""))
						Else
							appendError("An expense line could not be added because the card charge is posted", "row")
						End If
					End If
				Else
					Key = d.GetIdentity("@oIdentity")

					' Only projects of lines that were actually inserted join the rollup set, and
					' project 0 is skipped.
					If projectKey > 0 Then
						If htProjectKeys.ContainsKey(projectKey) = False Then
							htProjectKeys.Add(projectKey, projectKey)
						End If
					End If

				End If
			End If

			Return (Key)
		End Function

		Private Function updateLine(item As ASObject) As Long
			' Only a positive VoucherDetailKey is treated as an update. Any other key goes to
			' insertLine. Both branches return 0, so an identity created through insertLine here
			' is not returned.
			If u.OverrideBlank(item("VoucherDetailKey"), 0, "") > 0 Then

				Dim voucherKey As Long = u.OverrideBlank(item("VoucherKey"), 0, "")
				Dim projectKey As Long = u.OverrideBlank(item("ProjectKey"), 0, "")

				d.RemoveParameters()
				d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, u.OverrideBlank(item("VoucherDetailKey"), 0, ""))
				d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.OverrideBlank(item("VoucherKey"), 0, ""))
				d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClientKey"), 0, ""), 0))
				d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(projectKey, 0))
				d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("TaskKey"), 0, ""), 0))
				d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ItemKey"), 0, ""), 0))
				d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ClassKey"), 0, ""), 0))
				d.AddParameter("@ShortDescription", SqlDbType.VarChar, 2000, u.DBValue(u.OverrideBlank(item("ShortDescription"))))
				d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(u.OverrideBlank(item("Quantity"), 0.0, "", 2)))
				d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("UnitCost"), 0.0, "", 2)))
				d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(u.OverrideBlank(item("UnitDescription"))))
				d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("TotalCost"), 0.0, "", 2)))
				d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("UnitRate"), 0.0, "", 2)))
				d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Billable"), 0, "")))
				d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(u.OverrideBlank(item("Markup"), 0.0, "", 2)))
				d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("BillableCost"), 0.0, "", 2)))
				d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(item("ExpenseAccountKey"), 0, ""), 0))
				d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable"), 0, "")))
				d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(u.OverrideBlank(item("Taxable2"), 0, "")))
				d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("SalesTax1Amount"), 0.0, "", 2)))
				d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("SalesTax2Amount"), 0.0, "", 2)))
				d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(item("OfficeKey"), 0, ""), 0))
				d.AddParameter("@DepartmentKey", u.DBValue(u.OverrideBlank(item("DepartmentKey"), 0, ""), 0))
				d.AddParameter("@TargetGLCompanyKey", u.DBValue(u.OverrideBlank(item("TargetGLCompanyKey"), 0, ""), 0))
				d.AddParameter("@GrossAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("GrossAmount"), 0.0, "", 2)))
				d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(item("PCurrencyID"), "")))
				d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(item("PExchangeRate"), 1.0, "", 6), 24, 7)
				d.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("PTotalCost"), 0.0, "", 2)))
				d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(item("Exclude1099"), 0.0, "", 2)))
				d.ExecNonQuery("sptVoucherDetailUpdateCC")
				If d.ErrorCount = 0 Then
					' -1 is a general update refusal and -2 a blocked project status. Other
					' negative codes add no message.
					If d.ReturnValue < 0 Then
						If d.ReturnValue = -1 Then
							If (addRowErrors = 1) Then
								appendError("An expense line could not be updated", "line", u.OverrideBlank(item("VoucherDetailKey"), 0, ""))
							Else
								appendError("An expense line could not be updated", "row")
							End If
						ElseIf d.ReturnValue = -2 Then
							If (addRowErrors = 1) Then
								appendError("The Project Status on the selected project does not allow Expenses to be added", "line", u.OverrideBlank(item("VoucherDetailKey"), 0, ""))
							Else
								appendError("The Project Status on a project selected on an expense line does not allow Expenses to be added", "row")
							End If
						End If
					Else
						' Add this project key to the list
						If projectKey > 0 Then
							If htProjectKeys.ContainsKey(projectKey) = False Then
								htProjectKeys.Add(projectKey, projectKey)
							End If
						End If

					End If
				End If

				Return 0
			Else

				insertLine(item)

				Return 0
			End If
		End Function

		''' <summary>
		''' Removes one line by key. Only the -1 refusal produces a message, and the deleted line's
		''' project was already gathered before the save began.
		''' </summary>
		Sub deleteLine(item As ASObject)
			d.RemoveParameters()
			d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, u.OverrideBlank(item("VoucherDetailKey"), 0, ""))
			d.ExecNonQuery("sptVoucherDetailDeleteCC")
			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						If (addRowErrors = 1) Then
							appendError("An expense line could not be deleted", "line", u.OverrideBlank(item("VoucherDetailKey"), 0, ""))
						Else
							appendError("An expense line could not be deleted", "row")
						End If
					End If
				End If
			End If
		End Sub


		'-----------------------------------------------------------------------------
		' Description : Update a Credit Card Payment Line Item with user's modifications.
		'-----------------------------------------------------------------------------
		Private Function updatePayment(ByVal val As ASObject) As Long
			' -9999 is replaced by the procedure's return value whether or not the call succeeds.
			' The caller therefore gets the raw code, non-negative or not.
			Dim returnValue As Long = -9999

			d.RemoveParameters()
			d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentDetailKey"), 0, ""))
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentKey"), 0, ""))
			' GL account, office and department are sent as nulls, and quantity and unit amount as
			' 0. Only the class, description, discount, amount, 1099 exclusion and prepay flag
			' come from the row.
			d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(val("ClassKey"), 0))
			d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.OverrideBlank(val("VoucherKey"), 0, ""))
			d.AddParameter("@Description", SqlDbType.VarChar, 500, u.OverrideBlank(val("Description"), ""))
			d.AddParameter("@Quantity", SqlDbType.Decimal, 16, 0)
			d.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0)
			d.AddParameter("@DiscAmount", SqlDbType.Money, 16, u.OverrideBlank(val("DiscAmount"), 0.0, "", 2))
			d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(val("Amount"), 0.0, "", 2))
			d.AddParameter("@OfficeKey", DBNull.Value)
			d.AddParameter("@DepartmentKey", DBNull.Value)
			d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.OverrideBlank(val("Exclude1099"), 0.0, "", 2))
			' @NoOverApplyCheck is always 1 from this path, so any over-apply refusal reported
			' below depends on what the procedure still checks.
			d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@Prepay", SqlDbType.TinyInt, 16, u.OverrideBlank(val("Prepay"), 0, ""))

			d.ExecNonQuery("sptPaymentDetailUpdate")
			returnValue = d.ReturnValue

			' -1 and -2 are over-application refusals with their own messages. Other negative
			' codes pass back silently.
			If returnValue < 0 Then
				If returnValue = -1 Then
					appendError("You can not apply more than the total amount of the invoice", "row")
				ElseIf returnValue = -2 Then
					appendError("You can not apply more than the amount of the payment", "row")
				End If
			End If

			Return (returnValue)
		End Function 'updatePayment

		Private Sub deletePayment(ByVal val As ASObject)
			d.RemoveParameters()
			d.AddParameter("@PaymentDetailKey", u.OverrideBlank(val("PaymentDetailKey"), 0, ""))
			d.ExecNonQuery("sptPaymentDetailDelete")

			' Return codes are examined only when ErrorCount is 0. Each negative code maps to a
			' message, and any unknown negative gets the generic one.
			If d.ErrorCount = 0 Then
				Dim returnValue As Long = d.ReturnValue

				If returnValue < 0 Then
					Select Case returnValue
						Case -1
							appendError("You can not delete a posted transaction", "row")
						Case -2
							appendError("You must first delete the void transaction before deleting this payment", "row")
						Case -3
							appendError("The detail lines could not be deleted", "row")
						Case Else
							appendError("An unexpected error occurred", "row")
					End Select
				End If
			End If
		End Sub

		Public Overrides Function deleteData(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim dbAdmin As DBSession = New DBSession()
			Dim logMessage As String = ""
			Dim invoiceNumber As String = ""
			' The invoice number and vendor ID are read before the delete, since afterwards there
			' is no row to read them from for the log.
			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")

			dbAdmin.Load("user", Me.userKey)

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

			Dim vendorID As String = ""

			If Not IsNothing(dr) Then
				invoiceNumber = u.OverrideNull(dr("InvoiceNumber"), "")
				vendorID = u.OverrideNull(dr("VendorID"), "")
			End If

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			d.ExecNonQuery("sptVoucherDeleteCC")

			' Only -1 has a message. Other negative codes return with no message, and with no
			' attachment cleanup and no log entry.
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						appendError("This record cannot be deleted", "row")
				End Select
			Else
				' Attachments are removed only after the charge itself was deleted.
				deleteAttachments(voucherKey)

				logMessage = "Credit Card Charge was deleted"

				' The log text names the invoice only when one was found. For example, invoice
				' "A-17" gives "Credit Card Charge A-17 was deleted".
				If invoiceNumber <> "" Then
					logMessage = "Credit Card Charge " & invoiceNumber & " was deleted"
				End If

				f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Deleted", 0, logMessage, invoiceNumber, vendorID)
			End If

			Return setResponse()
		End Function

		Private Sub deleteAttachments(voucherKey As Long)
			' A local Functions instance hides the class field here.
			Dim f As New Functions()

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			Dim dv As DataView = d.ExecuteDataView("sptVoucherGetAttachments")

			If d.Populated() Then
				Dim attachmentKey As Long

				' DeleteAttachment is called once for each attachment row, with the company and
				' the current user.
				For Each dvr In dv
					attachmentKey = u.OverrideNull(dvr("AttachmentKey"), 0)

					f.DeleteAttachment(attachmentKey, companyKey, userKey)
				Next
			End If
		End Sub

		Private Function updateVoucherCC(ByVal voucherCCKey As Long, ByVal vouchers As Array) As Boolean
			' A key of 0 returns False with nothing written. True means an error was appended.
			' Callers ignore the value and rely on errorsExist instead.
			If voucherCCKey = 0 Then
				Return False
			End If

			Dim newKeys As String = ""
			Dim sSQL As String = ""
			Dim voucherKey As Long
			Dim fAmount As Double
			Dim dblExclude1099 As Double
			Dim fDiscAmount As Double
			Dim dr As DataRowView
			Dim dv As DataView

			' Build the list of voucher keys sent in
			For i As Integer = 0 To vouchers.Length - 1
				voucherKey = u.OverrideBlank(vouchers(i)("VoucherKey"), 0, "")
				If newKeys.Length = 0 Then
					newKeys = voucherKey.ToString()
				Else
					newKeys &= "," & voucherKey.ToString()
				End If
			Next

			' Get the vouchers that are not in the array. They need to be deleted.
			If newKeys.Length = 0 Then
				sSQL = "select * from tVoucherCC (nolock) where VoucherCCKey = " & voucherCCKey
			Else
				sSQL = "select * from tVoucherCC (nolock) where VoucherCCKey = " & voucherCCKey
				sSQL &= " and VoucherKey not in (" & newKeys & ")"
			End If

			d.RemoveParameters()

			Try
				dv = d.ExecuteDataView(CommandType.Text, sSQL)
			Catch ex As Exception
				appendError("Error deleting vendor invoices", "row")
				Return True
			End Try

			' Each application no longer sent is deleted first. Any exception stops the work, with
			' the deletes already made left inside the caller's transaction.
			For Each dr In dv
				voucherKey = u.OverrideNull(dr("VoucherKey"), 0)

				d.RemoveParameters()
				d.AddParameter("@VoucherCCKey", voucherCCKey)
				d.AddParameter("@VoucherKey", voucherKey)

				Try
					d.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherCCDelete", True)
				Catch ex As Exception
					appendError("Error deleting vendor invoices", "row")
					Return True
				End Try
			Next

			' Add or update records for the vouchers sent in
			For Each val As ASObject In vouchers
				voucherKey = u.OverrideBlank(val("VoucherKey"), 0, "")
				fAmount = u.OverrideBlank(val("Amount"), 0.0, "", 2)
				dblExclude1099 = u.OverrideBlank(val("Exclude1099"), 0.0, "", 2)
				fDiscAmount = u.OverrideBlank(val("DiscAmount"), 0.0, "", 2)

				d.RemoveParameters()
				d.AddParameter("@VoucherCCKey", voucherCCKey)
				d.AddParameter("@VoucherKey", voucherKey)
				d.AddParameter("@Amount", fAmount)
				d.AddParameter("@Exclude1099", dblExclude1099)
				d.AddParameter("@DiscAmount", fDiscAmount)

				Try
					d.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherCCUpdate", True)
				Catch ex As Exception
					appendError("Error inserting vendor invoices", "row")
					Return True
				End Try
			Next

			Return False
		End Function

		' vouchers.VoucherKeys
		Private Function updateVoucherCCDetail(ByVal voucherCCKey As Long, ByVal dvCurrVouchers As DataView, ByVal vouchers As Array) As Boolean
			If voucherCCKey = 0 Then
				Return False
			End If

			Dim voucherKey As Long

			If Not dvCurrVouchers Is Nothing Then
				For Each dr As DataRowView In dvCurrVouchers
					voucherKey = u.OverrideNull(dr("VoucherKey"), 0)

					d.RemoveParameters()
					d.AddParameter("@VoucherKey", voucherKey)
					d.AddParameter("@VoucherCCKey", voucherCCKey)
					d.AddParameter("@CreateTemp", 0)
					d.AddParameter("@UpdatePermanent", 0)

					Try
						d.ExecNonQuery(CommandType.StoredProcedure, "sptCashPostVoucherUpdateDetails", True)
					Catch ex As Exception
						appendError("Error updating vouchers for credit card  charge", "row")
						Return True
					End Try
				Next
			End If

			For Each val As ASObject In vouchers
				voucherKey = u.OverrideBlank(val("VoucherKey"), 0, "")

				d.RemoveParameters()
				d.AddParameter("@VoucherKey", voucherKey)
				d.AddParameter("@VoucherCCKey", voucherCCKey)
				d.AddParameter("@CreateTemp", 0)
				d.AddParameter("@UpdatePermanent", 0)

				Try
					d.ExecNonQuery(CommandType.StoredProcedure, "sptCashPostVoucherUpdateDetails", True)
				Catch ex As Exception
					appendError("Error updating vouchers for credit card  charge", "row")
					Return True
				End Try
			Next

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", 0)
			d.AddParameter("@VoucherCCKey", voucherCCKey)
			d.AddParameter("@CreateTemp", 0)
			d.AddParameter("@UpdatePermanent", 1)

			Try
				d.ExecNonQuery(CommandType.StoredProcedure, "sptCashPostVoucherUpdateDetails", True)
			Catch ex As Exception
				appendError("Error updating vouchers for credit card  charge", "row")
				Return True
			End Try

			Return False
		End Function

		Private Sub projectRollup()
			' Do the project rollup
			Dim projectKeys As String = ""
			Dim keyPair As DictionaryEntry

			For Each keyPair In htProjectKeys
				If projectKeys.Length > 0 Then
					projectKeys &= "|"
				End If

				projectKeys &= keyPair.Key
			Next

			Dim f As New Functions()
			f.ProjectRollup(0, projectKeys, ProjectRollupTranType.Voucher)
		End Sub

		''' <summary>
		''' A new user has been selected in Purchased By. Return info about credit cards and the new person.
		''' </summary>
		''' <returns>
		''' tx -- int<br/>
		''' creditCards (table)<br/>
		''' - GLAccountKey<br/>
		''' - AccountName<br/>
		''' - ManualCCNumber (masked)<br/>
		''' user (table)<br/>
		''' - FullName
		''' - FirstName
		''' - LastName
		''' </returns>
		''' <param name="request">
		''' Parameters:<br/>
		''' BoughtByKey -- int (The user that has their credit card getting charged)</param>
		''' <remarks></remarks>
		Public Function headerChangeBoughtBy(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' Runs when the client picks a new buyer. The card list is filtered for that buyer,
			' and the user row returned belongs to the buyer, not to the caller.
			Dim boughtByKey As Long = u.OverrideBlank(parms("BoughtByKey"), 0)

			d.RemoveParameters()
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@BoughtByKey", boughtByKey)
			Dim dt As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLAccountGetUserCCList")
			' Unlike most tables here, the card list is added to data directly instead of going
			' through addTable.
			data.Add("creditCards", dt)

			d.RemoveParameters()
			d.AddParameter("@UserKey", boughtByKey)

			addTable(d.ExecuteDataTable("sptUserGet"), "user")

			Return setResponse()
		End Function

		Public Function headerChangeCreditCard(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' The selected card arrives as GLAccountKey. The Sub overload puts its defaults into
			' data before the response is built.
			Dim creditCardKey As Long = u.OverrideBlank(parms("GLAccountKey"), 0)
			headerChangeCreditCard(creditCardKey)

			Return setResponse()
		End Function

		''' <summary>
		''' A new credit card was selected. We will get the Credit Card's info and see if the data can be used to populate the form.
		''' </summary>
		''' <param name="creditCardKey">int</param>
		''' <remarks></remarks>
		Public Sub headerChangeCreditCard(ByVal creditCardKey As Long)
			' Every value starts at 0 or "" and is added to data whether or not the card account
			' is found, so the client always receives all eight fields.
			Dim vendorKey As Long = 0
			Dim vendorID As String = ""
			Dim companyName As String = ""
			Dim glAccountKey As Long = 0
			Dim salesKey1 As Long = 0
			Dim salesKey2 As Long = 0
			Dim apAccountFullName As String = ""
			Dim currencyID As String = ""
			Dim dr As DataRow
			Dim drCompany As DataRow

			d.RemoveParameters()
			d.AddParameter("@GLAccountKey", creditCardKey)

			dr = d.ExecuteDataRow(CommandType.StoredProcedure, "sptGLAccountGet")

			' A card account can point at a vendor. That vendor supplies the vendor fields, the
			' default expense account and the sales taxes.
			If d.Populated Then
				vendorKey = u.OverrideNull(dr("VendorKey"), 0)
				' Formatted as account number, " - ", account name. For example, "2100" and
				' "Corporate Card" give "2100 - Corporate Card".
				apAccountFullName = u.OverrideNull(dr("AccountNumber"), "") & " - " & u.OverrideNull(dr("AccountName"), "")
				currencyID = u.OverrideNull(dr("CurrencyID"), "")

				d.RemoveParameters()
				d.AddParameter("@CompanyKey", vendorKey)

				drCompany = d.ExecuteDataRow("sptCompanyGet")

				If d.Populated Then
					vendorID = u.OverrideNull(drCompany("VendorID"), "")
					companyName = u.OverrideNull(drCompany("CompanyName"), "")
				End If

				d.RemoveParameters()
				d.AddParameter("@VendorKey", vendorKey)
				d.AddParameter("@ItemKey", 0)
				dr = d.ExecuteDataRow("spGetDfltExpenseGLAcct")

				If d.Populated Then
					' The expense account is the first non-null of the item, vendor and company
					' account keys. For example, a null item key and a vendor key of 300 give 300.
					glAccountKey = u.OverrideNull(dr("ItemAcctKey"),
										   u.OverrideNull(dr("VendorAcctKey"),
											u.OverrideNull(dr("CompanyAcctKey"), 0)))
				End If

				Dim f As New Functions()
				dr = f.GetCompanyRow(vendorKey)

				If Not dr Is Nothing Then
					salesKey1 = u.OverrideNull(dr("VendorSalesTaxKey"), 0)
					salesKey2 = u.OverrideNull(dr("VendorSalesTax2Key"), 0)
				End If
			End If

			data.Add("VendorKey", vendorKey)
			data.Add("VendorID", vendorID)
			data.Add("VendorName", companyName)
			data.Add("GLAccountKey", glAccountKey)
			data.Add("SalesTaxKey", salesKey1)
			data.Add("SalesTax2Key", salesKey2)
			data.Add("APAccountFullName", apAccountFullName)
			data.Add("CurrencyID", currencyID)
		End Sub

		Public Function headerChangeVendor(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' The same expense-account and sales-tax defaulting as the card change, driven
			' directly by the chosen vendor.
			Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0)
			Dim glAccountKey As Long = 0
			Dim dr As DataRow

			d.RemoveParameters()
			d.AddParameter("@VendorKey", vendorKey)
			d.AddParameter("@ItemKey", 0)
			dr = d.ExecuteDataRow("spGetDfltExpenseGLAcct")

			If d.Populated Then
				glAccountKey = u.OverrideNull(dr("ItemAcctKey"),
									   u.OverrideNull(dr("VendorAcctKey"),
										u.OverrideNull(dr("CompanyAcctKey"), 0)))
			End If

			Dim f As New Functions()
			dr = f.GetCompanyRow(vendorKey)

			Dim salesKey1 As Long = 0
			Dim salesKey2 As Long = 0

			If Not dr Is Nothing Then
				salesKey1 = u.OverrideNull(dr("VendorSalesTaxKey"), 0)
				salesKey2 = u.OverrideNull(dr("VendorSalesTax2Key"), 0)
			End If

			data.Add("GLAccountKey", glAccountKey)
			data.Add("SalesTaxKey", salesKey1)
			data.Add("SalesTax2Key", salesKey2)

			Return setResponse()
		End Function

		Public Function voidCreditCard(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim f As Functions = New Functions()
			Dim dbAdmin As DBSession = New DBSession()

			dbAdmin.Load("user", Me.userKey)

			' VoucherKey is read from the nested voucher object with no fallback, unlike most keys
			' in this class.
			Dim voucherKey As Long = parms("voucher")("VoucherKey")
			Dim invoiceNumber As String = u.OverrideBlank(parms("voucher")("InvoiceNumber"), "")
			Dim voucherID As String = u.OverrideBlank(parms("voucher")("VendorID"), "")

			Try
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@VoucherKey", voucherKey)
				d.AddParameter("@VoidDate", MyBase.Today.ToShortDateString())
				d.AddParameter("@CreatedByKey", userKey)
				d.ExecNonQuery("sptVoucherCCVoid")

				' The raw return value is stored before it is checked, so the client receives the
				' void key on success and the error code on failure.
				response("data")("VoidVoucherKey") = d.ReturnValue

				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						' -1 means the void date falls before the GL closing date, and the message
						' quotes the company's GLClosedDate preference. -99 gets a plain message,
						' and any other negative includes its number.
						appendError("You cannot unpost a Invoice prior to the closing date of " & f.GetPreference(companyKey, "GLClosedDate"), "row")
					ElseIf d.ReturnValue = -99 Then
						appendError("An unexpected error occurred", "row")
					Else
						appendError("An unexpected error occurred, error number " & d.ReturnValue, "row")
					End If
				Else
					f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Voided", 0, "Voucher Credit Card" & invoiceNumber & " was voided", invoiceNumber, voucherID)
				End If

			Catch ex As Exception
				appendError(ex.Message, "row")
			End Try

			Return setResponse()
		End Function

		Public Function searchVouchers(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", Me.companyKey)
			' @CreditCard is fixed at 1. Optional filters that are blank are passed through
			' u.DBValue instead of 0 or "".
			d.AddParameter("@CreditCard", 1)
			d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(parms("GLCompanyKey"), 0, ""), 0))
			d.AddParameter("@VoucherKey", voucherKey)
			d.AddParameter("@VendorKey", u.DBValue(u.OverrideBlank(parms("VendorKey"), 0, ""), 0))
			d.AddParameter("@InvoiceNumber", u.DBValue(u.OverrideBlank(parms("InvoiceNumber"), "")))
			d.AddParameter("@StartDate", u.DBValue(u.OverrideBlank(parms("StartDate"), "")))
			d.AddParameter("@EndDate", u.DBValue(u.OverrideBlank(parms("EndDate"), "")))
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@CurrencyID", u.DBValue(u.OverrideBlank(parms("CurrencyID"), "")))

			addTable(d.ExecuteDataTable("sptVoucherCCGetUnappliedList"), "vouchers")

			Return setResponse()
		End Function

		Public Overloads Function submitForApproval(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' Sets status 2 and returns status 2 to the client without checking the procedure's
			' return value.
			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
			d.AddParameter("@Status", SqlDbType.SmallInt, 2)
			d.AddParameter("@ApprovedDate", DBNull.Value)
			d.AddParameter("@ApprovalComments", "")
			d.ExecNonQuery("sptVoucherUpdateStatus")

			Dim status As Integer = 2
			data.Add("status", status)
			data.Add("ApprovalComments", "")

			Return setResponse()
		End Function

		''' <summary>
		''' Used after a save. Any exception is swallowed, so a failed submission never undoes the
		''' committed charge and adds no message.
		''' </summary>
		Public Overloads Sub submitForApproval(voucherKey As Long)

			Try
				d.RemoveParameters()
				d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
				d.AddParameter("@Status", SqlDbType.SmallInt, 2)
				d.AddParameter("@ApprovedDate", DBNull.Value)
				d.AddParameter("@ApprovalComments", DBNull.Value)
				d.ExecNonQuery("sptVoucherUpdateStatus")

			Catch ex As Exception
				' There can be no return values
			End Try
		End Sub

		Public Function approve(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim f As Functions = New Functions()

			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			' The invoice number and vendor ID are read before the status change for the log
			' entries.
			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)
			Dim approvalComments As String = u.OverrideBlank(parms("ApprovalComments"), "")
			Dim invoiceNumber As String = ""
			Dim vendorID As String = ""

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

			If Not IsNothing(dr) Then
				invoiceNumber = u.OverrideNull(dr("InvoiceNumber"), "")
				vendorID = u.OverrideNull(dr("VendorID"), "")
			End If

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
			' Status 4 with today's date as the approval date.
			d.AddParameter("@Status", SqlDbType.SmallInt, 4)
			d.AddParameter("@ApprovedDate", Now().ToShortDateString())
			d.AddParameter("@ApprovalComments", approvalComments)
			d.ExecNonQuery("sptVoucherUpdateStatus")

			If d.ReturnValue < 0 Then
				' -100 means the approval was recorded but posting was refused by the GL close
				' date. A warning is added instead of an error, and ccPostedStatus 0 tells the
				' client the charge is approved but unposted.
				If d.ReturnValue = -100 Then
					appendWarning("The charge was approved, but you cannot post an credit card charge earlier than the GL Close Date.", "row", voucherKey, "creditCardApprovals")

					f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Approved", 0, "Credit Card Charge " & invoiceNumber & " was approved, but not posted", invoiceNumber, vendorID)

					Dim newStatus As Integer = 4 'Approved
					Me.data.Add("status", newStatus)
					Me.data.Add("ApprovalComments", "")
					Me.data.Add("ccPostedStatus", 0)
				Else
					' Any other negative code is appended as the error text itself.
					appendError(d.ReturnValue, "row", voucherKey, "creditCardApprovals")
				End If
			Else
				Dim newStatus As Integer = 4 'Approved
				f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Approved", 0, "Credit Card Charge " & invoiceNumber & " was approved", invoiceNumber, vendorID)
				Me.data.Add("status", newStatus)
				Me.data.Add("ApprovalComments", "")
				' On success the client gets status 4 and ccPostedStatus 1.
				Me.data.Add("ccPostedStatus", 1)
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Called only by updateData after its commit. Sets status 4 without checking the return
		''' value, then posts only when the current user holds the gl_postcreditcard right.
		''' </summary>
		Private Sub approveAndPost(ByVal voucherKey As Long)
			Dim f As Functions = New Functions()

			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			Dim invoiceNumber As String = ""
			Dim vendorID As String = ""

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

			If Not IsNothing(dr) Then
				invoiceNumber = u.OverrideNull(dr("InvoiceNumber"), "")
				vendorID = u.OverrideNull(dr("VendorID"), "")
			End If

			Try
				d.RemoveParameters()
				d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
				d.AddParameter("@Status", SqlDbType.SmallInt, 4)
				d.AddParameter("@ApprovedDate", Now().ToShortDateString())
				d.AddParameter("@ApprovalComments", DBNull.Value)
				d.ExecNonQuery("sptVoucherUpdateStatus")

				f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Approved", 0, "Credit Card Charge " & invoiceNumber & " was approved.", invoiceNumber, vendorID)

				If dbAdmin.Right("gl_postcreditcard") Then
					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					d.AddParameter("@VoucherKey", voucherKey)
					d.ExecNonQuery("spGLPostVoucher")

					If d.ReturnValue < 0 Then
						' A posting refusal is turned into text by GetPostingErrorMessage, using
						' the closing date from the session in the user's culture.
						appendError(f.GetPostingErrorMessage("VOUCHER", d.ReturnValue, u.ToLocalDate(dbAdmin.Session("GL_GLClosedDate"), dbAdmin.Culture)), "row")
					Else
						f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Posted", 0, "Credit Card Charge " & invoiceNumber & " was posted.", invoiceNumber, vendorID)
					End If
				End If

			Catch ex As Exception
				' There can be no return values
				appendError(ex.Message, "row")
			End Try
		End Sub

		Public Function reject(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim f As Functions = New Functions()

			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)
			Dim approvalComments As String = u.OverrideBlank(parms("ApprovalComments"), "")
			Dim buyerKey As Long
			Dim invoiceNumber As String = ""
			Dim apAccountName As String = ""
			Dim voucherTotal As Double
			Dim invoiceDate As String = ""
			Dim vendorID As String = ""

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

			' When the charge is not found, buyerKey stays 0 and the other fields stay empty, so
			' the buyer lookup below finds no email and no mail is sent.
			If Not IsNothing(dr) Then
				buyerKey = u.OverrideNull(dr("BoughtByKey"), 0)
				invoiceNumber = u.OverrideNull(dr("InvoiceNumber"), "")
				apAccountName = u.OverrideNull(dr("APAccountName"), "")
				voucherTotal = u.OverrideNull(dr("VoucherTotal"), 0.0, 2)
				invoiceDate = u.OverrideNull(dr("InvoiceDate"), "")
				vendorID = u.OverrideNull(dr("VendorID"), "")
			End If

			Dim creditCardEmail As String = ""
			dr = f.GetUserRow(buyerKey)

			If Not IsNothing(dr) Then creditCardEmail = u.OverrideNull(dr("Email"), "")

			Dim currentEmail As String = ""
			dr = f.GetUserRow(Me.userKey)

			If Not IsNothing(dr) Then currentEmail = u.OverrideNull(dr("Email"), "")

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
			' Status 3 with no approval date. The comments are stored as given.
			d.AddParameter("@Status", SqlDbType.SmallInt, 3) ' (Dropped by Approver = 3)
			d.AddParameter("@ApprovedDate", DBNull.Value)
			d.AddParameter("@ApprovalComments", approvalComments)
			d.ExecNonQuery("sptVoucherUpdateStatus")

			f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Rejected", 0, "Credit Card Charge " & invoiceNumber & " was rejected.", invoiceNumber, vendorID)

			Dim mailer As SMTP = New SMTP(companyKey)

			' Mail goes only when the buyer has an email address and it differs from the
			' approver's. Comparing the two addresses is how the code avoids mailing a buyer who
			' rejects their own charge.
			If creditCardEmail.Length > 0 Then
				' Don't send email if buyer is doing the approval
				If creditCardEmail <> currentEmail Then
					Dim emailBody As String = "Your credit card charge has been rejected.<br>"

					If invoiceNumber.Length > 0 Then
						emailBody &= "<b>Reference:</b> " & invoiceNumber & "<br>"
					End If

					emailBody &= "<b>Credit Card:</b> " & apAccountName & "<br>"
					emailBody &= "<b>Amount:</b> " & u.FormatCurrency(voucherTotal, dbAdmin.Culture) & "<br>"
					emailBody &= "<b>Date:</b> " & u.FormatDate(invoiceDate, dbAdmin.Culture) & "<br>"
					' Line breaks in the comments become HTML breaks. For example, "Wrong project"
					' and "Refile" on two lines become "Wrong project<br>Refile".
					emailBody &= "<b>Comments:</b> " & Replace(u.OverrideNull(approvalComments), vbCrLf, "<br>")
					With mailer
						.Subject = "Your  credit card charge has been rejected"
						.AddTo(u.OverrideNull(creditCardEmail))
						.From = currentEmail
						.SetHTMLBody(emailBody)
						.SendIndividual = True
						.SendMail()
					End With
				End If
			End If

			Dim status As Integer = 3
			Me.data.Add("status", status)
			Me.data.Add("ApprovalComments", approvalComments)

			Return setResponse()
		End Function

		Public Function unapprove(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim f As Functions = New Functions()

			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")
			Dim invoiceNumber As String = ""
			Dim vendorID As String = ""
			Dim newStatus As Integer

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

			' newStatus starts as the stored status, or 1 when it is null, and stays 0 when no row
			' is found. On a refusal the client therefore keeps seeing the current status.
			If Not IsNothing(dr) Then
				invoiceNumber = u.OverrideNull(dr("InvoiceNumber"), "")
				vendorID = u.OverrideNull(dr("VendorID"), "")
				newStatus = u.OverrideNull(dr("Status"), 1)
			End If

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
			d.ExecNonQuery("sptVoucherUnApprove")

			If d.ReturnValue < 0 Then
				' Each negative code maps to its own refusal. A code outside -1 to -6 adds no
				' message but still returns the stored status.
				Select Case d.ReturnValue
					Case -1
						appendError("The credit card charge has been posted and can not be unapproved", "row")
					Case -2
						appendError("Payments have been applied against the credit card charge and it can not be unapproved", "row")
					Case -3
						appendError("The credit card charge has been billed and posted to WIP and can not be approved", "row")
					Case -4
						appendError("The credit has been applied to other invoices and can not be unapproved", "row")
					Case -5
						appendError("You can not unapprove a credit card charge that has been billed or Written Off", "row")
					Case -6
						appendError("The credit card charge has posted to WIP and can not be approved", "row")
				End Select
			Else
				f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Unapproved", 0, "Credit Card Charge " & invoiceNumber & " was unapproved", invoiceNumber, vendorID)
				' A successful unapprove always reports status 1.
				newStatus = 1
			End If

			data.Add("status", newStatus)

			Return setResponse()
		End Function

		Public Function post(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim f As Functions = New Functions()

			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			Dim dr As DataRow
			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)
			Dim invoiceNumber As String = ""
			Dim vendorID As String = ""

			' The invoice number, vendor ID and GL company come from the header the client sends,
			' not from the database.
			Dim header As ASObject = parms("header")
			Dim GLCompanyKey As Long = u.OverrideBlank(header("GLCompanyKey"), 0)
			Dim glCloseDate As String

			invoiceNumber = u.OverrideBlank(header("InvoiceNumber"), "")
			vendorID = u.OverrideBlank(header("VendorID"), "")

			' With per-company closing dates enabled and a GL company set, the closing date comes
			' from that company's row. Otherwise it comes from the session. It is only used to
			' word a posting refusal.
			If dbAdmin.Session("MultiCompanyClosingDate") = 1 And GLCompanyKey > 0 Then
				dr = f.GetGLCompanyRow(GLCompanyKey)
				glCloseDate = u.OverrideNull(dr("GLCloseDate"), "")
			Else
				glCloseDate = dbAdmin.Session("GL_GLClosedDate")
			End If

			Try
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@VoucherKey", voucherKey)
				d.ExecNonQuery("spGLPostVoucher")

				If d.ReturnValue < 0 Then
					appendError(f.GetPostingErrorMessage("VOUCHER", d.ReturnValue, u.ToLocalDate(glCloseDate, dbAdmin.Culture)), "row")
				Else
					f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Posted", 0, "Credit Card Charge " & invoiceNumber & " was posted.", invoiceNumber, vendorID)
				End If

			Catch ex As Exception
				appendError(ex.Message, "row")
			End Try

			Return setResponse()
		End Function

		Public Function unpost(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim f As Functions = New Functions()

			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			Dim dr As DataRow
			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")
			Dim header As ASObject = parms("header")
			Dim invoiceNumber As String = u.OverrideBlank(header("InvoiceNumber"), "")
			Dim vendorID As String = u.OverrideBlank(header("VendorID"), "")
			Dim GLCompanyKey As Long = u.OverrideBlank(header("GLCompanyKey"), 0, "")
			Dim glCloseDate As String

			If dbAdmin.Session("MultiCompanyClosingDate") = 1 And GLCompanyKey > 0 Then
				dr = f.GetGLCompanyRow(GLCompanyKey)
				glCloseDate = u.OverrideNull(dr("GLCloseDate"), "")
			Else
				glCloseDate = dbAdmin.Session("GL_GLClosedDate")
			End If

			dbAdmin.Load("user", Me.userKey)

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			d.AddParameter("@UserKey", userKey)
			d.ExecNonQuery("spGLUnPostVoucher")

			' -4 means a cleared GL transaction and -3 an unpost before the closing date. Other
			' negative codes add no message and write no log entry.
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -4
						appendError("This vendor invoice can not be unposted because a GL transaction has been cleared", "row")
					Case -3
						appendError("This vendor invoice can not be unposted prior to the GL closing date of " & u.ToLocalDate(glCloseDate, dbAdmin.Culture), "row")
				End Select
			Else
				f.LogEvent(dbAdmin, "Credit Card Charge", voucherKey, "Unposted", 0, "Credit Card Charge " & invoiceNumber & " was unposted", invoiceNumber, vendorID)
			End If

			Return setResponse()
		End Function

		Public Function unlink(request As ASObject) As ASObject

			If Not initRequest(request) Then
				Return response
			End If


			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			' The return value is not examined, so the client gets no message whatever the
			' procedure returns.
			d.ExecNonQuery("sptVoucherUnlinkCC")

			Return setResponse()
		End Function

		Public Function createCreditCardCharge(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim dbAdmin As DBSession = New DBSession()
			dbAdmin.Load("user", Me.userKey)

			Dim paymentsList As Array = parms("list")
			Dim options As ASObject = parms("options")
			Dim ccAccountKey As Long = u.OverrideBlank(options("CCAccountKey"), 0, "")
			Dim paymentDate As Date = u.OverrideBlank(options("PaymentDate"), "")
			Dim classKey As Long = u.OverrideBlank(options("ClassKey"), 0, "")
			Dim f As Functions = New Functions()
			' When the RequireClasses preference is 1 and no class was chosen, the call ends
			' before any temp table or connection hold is set up.
			Dim v As Long = u.OverrideNull(f.GetPreference(companyKey, "RequireClasses"), 0)

			' A Class is required if the RequireClasses preference is checked.
			If v = 1 And classKey = 0 Then
				appendError("A Class is required", "row")
				Return setResponse()
			End If

			' The connection must stay open so that #tVoucherSelect, created next, still exists
			' when the procedure runs. CloseConnection below releases it.
			d.AutoCloseConnection = False

			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "create table #tVoucherSelect (VoucherKey int, GLCompanyKey int null, VendorKey int NULL, Amount money, Discount money)", True)

			Dim msg As String = ""
			Dim invoiceNumber As String = ""
			Dim action As String = ""

			Dim createOK As Boolean = True
			Dim voucherKey As Long
			Dim fAmount As Double
			Dim fDiscAmount As Double

			' One temp row per selected invoice holds its open amount and discount. For example,
			' invoices with 100.00/2.00 and 50.00/0.00 give two rows. GLCompanyKey and VendorKey
			' are left null.
			For Each line In paymentsList
				voucherKey = u.OverrideBlank(line("VoucherKey"), 0, "")
				fAmount = u.OverrideBlank(line("OpenAmount"), 0.0, "", 2)
				fDiscAmount = u.OverrideBlank(line("DiscountAmount"), 0.0, "", 2)
				d.ExecNonQuery(CommandType.Text, "insert #tVoucherSelect (VoucherKey,Amount,Discount) values (" & voucherKey & ", " & u.SQLNumber(fAmount) & "," & u.SQLNumber(fDiscAmount) & ")", True)
			Next

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@UserKey", SqlDbType.Int, userKey)
			d.AddParameter("@CCAccountKey", SqlDbType.Int, ccAccountKey)
			d.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, paymentDate)
			d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(classKey, 0))

			Try
				d.ExecNonQuery("sptVoucherProcessPaymentList")
			Catch ex As Exception
				' return value errors are handled below
				createOK = False
				appendError(ex.Message, "row")
			End Try


			' The return value is checked even after an exception. -2 is a currency mismatch, -1
			' over-application, and any other negative code is reported with its number.
			If d.ReturnValue < 0 Then
				createOK = False
				Select Case d.ReturnValue
					Case -2
						appendError("The currency on the credit card must match the currency on the vendor invoice(s)", "row")
					Case -1
						appendError("You cannot apply more that the total amount of the invoice", "row")
					Case Else
						appendError("The payment by credit card could not be created, error " & d.ReturnValue, "row")
				End Select
			End If

			d.CloseConnection()

			' Each invoice is logged as an inserted charge only when the procedure neither threw
			' nor returned a negative code.
			If (createOK) Then
				For Each line In paymentsList
					action = "Credit Card Charge was inserted"
					If u.OverrideBlank(line("InvoiceNumber"), "") <> "" Then
						action = "Credit Card Charge " & line("InvoiceNumber") & " was inserted"
					End If
					f.LogEvent(dbAdmin, "Credit Card Charge", u.OverrideBlank(line("VoucherKey"), 0, ""), "Insert", 0, action, u.OverrideBlank(line("InvoiceNumber"), ""), u.OverrideBlank(line("VendorID"), ""))
				Next
			End If

			Return setResponse()
		End Function

		Public Function getPrepayments(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")
			Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0, "")
			Dim glCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0, "")
			Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")

			Me.addTable(getPrepayments(voucherKey, glCompanyKey, vendorKey, currencyID), "table")

			Return setResponse()
		End Function

		''' <summary>
		''' Returns the prepayments open for the vendor, GL company and currency that could apply to
		''' this charge.
		''' </summary>
		Private Function getPrepayments(voucherKey As Long, glCompanyKey As Long, vendorKey As Long, currencyID As String) As DataTable
			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)
			d.AddParameter("@GLCompanyKey", glCompanyKey)
			d.AddParameter("@VendorKey", vendorKey)
			d.AddParameter("@CurrencyID", currencyID)
			dt = d.ExecuteDataTable("sptVoucherGetPrepaymentsForVendor")

			Return dt
		End Function

		''' <summary>
		''' </summary>
		''' <param name="request">
		''' VoucherKey -- int<br/>
		''' VendorKey -- int<br/>
		''' UserID -- string<br/>
		''' CCDeliveryOption -- int<br/>
		''' </param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function emailToVendor(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Try
				' The integer option is cast to DeliveryOption. A value outside 0 to 3 matches no
				' Case below, so only the email step runs.
				Dim CCDeliveryOption As DeliveryOption = CType(u.OverrideBlank(parms("CCDeliveryOption"), 0, ""), Integer)
				Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")
				Dim vendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0, "")
				Dim userId As String = u.OverrideBlank(parms("UserID")) ' This is the user's email address
				Dim emailAddress As String = ""
				Dim voucherId As String = ""
				Dim vendorCompanyName As String = ""
				Dim total As Double
				Dim cardPoolId As String = ""
				Dim senderId As String = ""
				Dim ccHasBeenSubmitted As Boolean = False
				Dim vCardUserID As String = ""
				Dim vCardPW As String = ""
				Dim vCardAuthToken As String = ""
				Dim manualCCNumber As String = ""
				Dim manualCCExpMonth As Short = 0
				Dim manualCCExpYear As Short = 0
				Dim manualCCV As String = ""

				' One query gathers the vendor's payment email, the voucher ID and total, whether
				' card data was already issued, and the card account's settings for every delivery
				' option.
				Dim sSQL As String = "SELECT bf.EmailCCToAddress, v.VoucherID, v.InvoiceNumber, bf.CompanyName," &
									 " ISNULL(v.VoucherTotal, 0) AS Total, gl.CardPoolID, gl.SenderID, v.CCNumber, v.DateSentToVendor," &
									 "     gl.ManualCCNumber, ManualCCExpMonth, ManualCCExpYear, ManualCCV," &
									 " gl.VCardUserID, gl.VCardPW, gl.VCardAuthToken" &
									 " FROM tVoucher v (nolock)" &
									 " INNER JOIN tCompany bf (nolock) ON v.BoughtFromKey = bf.CompanyKey" &
									 " INNER JOIN tGLAccount gl (nolock) on v.APAccountKey = gl.GLAccountKey" &
									 " WHERE v.VoucherKey = " & voucherKey
				Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sSQL)

				If Not dr Is Nothing Then
					emailAddress = u.OverrideNull(dr.Item("EmailCCToAddress"))
					voucherId = u.OverrideNull(dr.Item("VoucherID"))
					vendorCompanyName = u.OverrideNull(dr.Item("CompanyName"))
					total = u.OverrideNull(dr.Item("Total"), 0.0, 2)
					cardPoolId = u.OverrideNull(dr.Item("CardPoolID"))
					senderId = u.OverrideNull(dr.Item("SenderID"))
					' A charge counts as already submitted only when it has a card number and a
					' send date. Either one alone lets new card data be requested.
					ccHasBeenSubmitted = u.OverrideNull(dr.Item("CCNumber")).Length > 0 And IsDate(dr.Item("DateSentToVendor"))
					vCardUserID = u.OverrideNull(dr.Item("VCardUserID"))
					vCardPW = u.OverrideNull(dr.Item("VCardPW"))
					vCardAuthToken = u.OverrideNull(dr.Item("VCardAuthToken"))
					manualCCNumber = u.OverrideNull(dr.Item("ManualCCNumber"))
					manualCCExpMonth = u.OverrideNull(dr.Item("ManualCCExpMonth"), 0)
					manualCCExpYear = u.OverrideNull(dr.Item("ManualCCExpYear"), 0)
					manualCCV = u.OverrideNull(dr.Item("ManualCCV"))
				End If

				Dim primaryContactKey As Long = 0

				' The pull option returns without sending anything or changing the charge.
				If CCDeliveryOption = DeliveryOption.CC_PULL Then
					Return setResponse()
				End If

				' If no email address has been provided then use the primary contact's email address.
				If emailAddress.Length = 0 Then
					d.RemoveParameters()
					Dim drPrimaryContact As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT u.Email, u.UserKey FROM tUser u (nolock) INNER JOIN tCompany c (nolock) ON c.PrimaryContact = u.UserKey where c.CompanyKey = " & vendorKey.ToString)
					If Not drPrimaryContact Is Nothing Then
						emailAddress = u.OverrideNull(drPrimaryContact.Item("Email"))
						primaryContactKey = u.OverrideNull(drPrimaryContact.Item("UserKey"), 0)
					End If
				End If

				If emailAddress.Length = 0 Then
					' Couldn't find an email address to send to
					appendError("No email address has been specified to receive payment emails, and this vendor does not have a primary contact email address", "row")
					Return setResponse()
				End If

				Select Case CCDeliveryOption
					' The payment option needs both a card pool ID and a sender ID on the card
					' account. They pass through u.Decrypt, and the returned card data is stored
					' through u.Encrypt, once per charge.
					Case DeliveryOption.CC_V_PAYMENT
						If cardPoolId.Length = 0 Then
							appendError("Card Pool ID has not been set up. Contact vpayment@support.example", "row")
							Return setResponse()
						End If

						If senderId.Length = 0 Then
							appendError("Sender ID has not been set up. Contact vpayment@support.example", "row")
							Return setResponse()
						End If

						If Not ccHasBeenSubmitted Then
							Dim paymentResponse As vPaymentResponse = processVPayment(u.Decrypt(cardPoolId), u.Decrypt(senderId), voucherKey, voucherId, total, userId, vendorCompanyName)
							With paymentResponse
								If .hasError Then
									appendError(.errorMessage, "row")
									Return setResponse()
								End If

								d.RemoveParameters()
								d.AddParameter("@VoucherKey", voucherKey)
								d.AddParameter("@CCNumber", u.Encrypt(.accountNumber))
								d.AddParameter("@CCExpMonth", .expMonth)
								d.AddParameter("@CCExpYear", .expYear)
								d.AddParameter("@CCV", u.Encrypt(.CCV))
								d.AddParameter("@PreAuthCCExpDate", u.DBDateValue(.preAuthExpDate))
								d.ExecNonQuery("sptVoucherUpdateCCData")
							End With
						End If

					' A stored auth token is enough on its own. Without one, the user ID and
					' password are both required so that processVCard can obtain a token.
					Case DeliveryOption.CC_V_CARD
						If vCardAuthToken.Length = 0 Then
							If vCardUserID.Length = 0 Then
								appendError("Global VCard User ID has not been set up. Contact vpayment@support.example", "row")
								Return setResponse()
							End If
							If vCardPW.Length = 0 Then
								appendError("Global VCard Password has not been set up. Contact vpayment@support.example", "row")
								Return setResponse()
							End If
						End If

						If Not ccHasBeenSubmitted Then
							Dim paymentResponse As vPaymentResponse = processVCard(u.Decrypt(vCardAuthToken), voucherKey, u.Decrypt(vCardUserID), u.Decrypt(vCardPW), total, vendorCompanyName)

							If paymentResponse Is Nothing Then
								appendError("Error processing VCard", "row")
								Return setResponse()
							End If

							With paymentResponse
								If .hasError Then
									appendError(.errorMessage, "row")
									Return setResponse()
								End If

								d.RemoveParameters()
								d.AddParameter("@VoucherKey", voucherKey)
								d.AddParameter("@CCNumber", u.Encrypt(.accountNumber))
								d.AddParameter("@CCExpMonth", .expMonth)
								d.AddParameter("@CCExpYear", .expYear)
								d.AddParameter("@CCV", u.Encrypt(.CCV))
								d.AddParameter("@VCardID", u.Encrypt(.id))
								d.ExecNonQuery("sptVoucherUpdateCCData")
							End With

							' After the card data is stored, the charge is reloaded and posted
							' through a separate CreditCard instance, which keeps its own request
							' state apart from this response. Only an "already posted" error is
							' ignored.
							d.RemoveParameters()
							d.AddParameter("@VoucherKey", voucherKey)
							Dim o As ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptVoucherGet"))
							If Not IsNothing(o) Then
								Dim request2 As RemoteObjectRequest = New RemoteObjectRequest(Me.companyKey, Me.userKey)
								request2.clearParams()
								request2.addParam("VoucherKey", voucherKey)
								request2.addParam("header", o)
								Dim creditCardChargeObj As CreditCard = New CreditCard()
								Dim retObj As ASObject = creditCardChargeObj.post(request2)
								If responseErrorsExist(retObj) Then
									Dim err As String = getResponseErrorMessage(retObj)
									If err <> "This invoice has already been posted" Then
										appendError("Error posting credit card charge: " & getResponseErrorMessage(retObj), "row")
									End If
								End If
							End If
						End If

					' The manual option copies the account's stored card number, expiry and CCV
					' onto the charge as read, without calling u.Encrypt or u.Decrypt again.
					Case DeliveryOption.CC_MANUAL
						If manualCCNumber.Length = 0 Then
							appendError("No credit card number has been set up for this account", "row")
							Return setResponse()
						End If

						d.RemoveParameters()
						d.AddParameter("@VoucherKey", voucherKey)
						d.AddParameter("@CCNumber", manualCCNumber)
						d.AddParameter("@CCExpMonth", manualCCExpMonth)
						d.AddParameter("@CCExpYear", manualCCExpYear)
						d.AddParameter("@CCV", manualCCV)
						d.ExecNonQuery("sptVoucherUpdateCCData")
				End Select

				Dim dbAdmin As New DBSession
				dbAdmin.Load("user", Me.userKey)

				Dim mailer As SMTP = New SMTP(dbAdmin, Nothing)
				With mailer
					Dim cSource As String = ""
					' The link carries company, voucher, contact key and an expiry five days from
					' now. Development installs point at a local page, and other installs build
					' the link from the PublicSiteAddress setting.
					Dim expiresTime As String = DateTime.Now.AddDays(5).ToString()
					Dim linkParams As String = "CompanyKey=" & companyKey & "&VoucherKey=" & voucherKey & "&UserKey=" & primaryContactKey & "&ExpiresTime=" & expiresTime
					If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
						cSource = u.BuildLink("http://localhost/wjapp/emails/credit_card.aspx", linkParams, False)
					Else
						cSource = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/emails/credit_card.aspx", linkParams, False)
					End If

					' Mail is sent and DateSentToVendor is stamped only when the body was fetched
					' from the link. An exception anywhere in the method gives a single generic
					' error.
					If .GetBodyFromURL(cSource, "") Then
						.AddTo(u.OverrideNull(emailAddress))
						.Subject = f.GetCompanyName(companyKey) & " is sending you a payment"
						.From = u.OverrideBlank(dbAdmin.UserEmail, dbAdmin.SystemEmail("system@support.example"))
						.SendMail()

						' Turn on credit card information 'Emailed' indicator
						d.RemoveParameters()
						' Update tVoucher only
						d.ExecNonQuery(CommandType.Text, "UPDATE tVoucher SET DateSentToVendor = GETDATE() WHERE VoucherKey = " & voucherKey.ToString(), True)
					End If
				End With

			Catch ex As Exception
				appendError("Error sending email to Vendor", "row")
			End Try

			Return setResponse()
		End Function

		''' <summary>
		''' The numeric values are what clients send as CCDeliveryOption, so they must not be
		''' renumbered.
		''' </summary>
		Public Enum DeliveryOption
			CC_PULL = 0
			CC_MANUAL = 1
			CC_V_PAYMENT = 2
			CC_V_CARD = 3
		End Enum

		''' <summary>
		''' Makes at most two attempts. The loop continues only while no response exists, and an
		''' error mentioning "auth" clears both token and response so the second pass fetches a new
		''' token. For example, an expired stored token fails the first post, and the second pass
		''' uses a new token. If no token is ever obtained, the result is Nothing.
		''' </summary>
		Private Function processVCard(ByVal authToken As String, ByVal voucherKey As Long, ByVal vCardUserID As String, ByVal vCardPW As String, ByVal total As Double, ByVal vendorName As String) As vPaymentResponse
			Dim f As Functions = New Functions()
			Dim localHost As Boolean = u.OverrideBlank(u.GetAppSetting("vPaymentLocalHost"), False, "")

			' Try to process twice if you need to get an authentication token
			Dim ctr As Short = 0
			Dim paymentResponse As vPaymentResponse = Nothing
			While ctr < 2 And paymentResponse Is Nothing
				If authToken.Length = 0 Then
					' Try to get an auth token first.
					authToken = getVCardAuthToken(vCardUserID, vCardPW, userKey, localHost, voucherKey)
				End If

				If authToken.Length > 0 Then
					Dim firstName As String = ""
					Dim lastName As String = ""

					Dim drUser As DataRow = f.GetUserRow(userKey)

					If Not drUser Is Nothing Then
						firstName = u.OverrideNull(drUser.Item("FirstName"))
						lastName = u.OverrideNull(drUser.Item("LastName"))
					End If

					Dim htParams As Hashtable = New Hashtable
					With htParams
						.Add("Total", total)
						.Add("FirstName", firstName)
						.Add("LastName", lastName)
					End With

					' Only the total and the current user's first and last name are sent for a
					' card request.
					paymentResponse = f.vPaymentPost(Functions.vPaymentMethod.VCard, authToken, htParams, userKey, localHost)

					If paymentResponse.hasError Then
						' Not going to flag error yet.
						If paymentResponse.errorMessage.ToLower.IndexOf("auth") >= 0 Then
							authToken = ""
							paymentResponse = Nothing
						End If
					End If
				End If

				ctr += 1
			End While

			Return paymentResponse
		End Function

		''' <summary>
		''' A non-empty token is stored through u.Encrypt on the card account linked to the charge's
		''' APAccountKey, so later calls can reuse it. An empty token leaves the stored value
		''' unchanged.
		''' </summary>
		Private Function getVCardAuthToken(ByVal userID As String, ByVal pw As String, ByVal userKey As Long, ByVal localHost As Boolean, ByVal voucherKey As Long) As String
			Dim f As Functions = New Functions()
			Dim authToken As String = f.vPaymentGetAuthToken(userID, pw, userKey, localHost)

			If authToken.Length > 0 Then
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, "UPDATE tGLAccount SET VCardAuthToken = '" & u.Encrypt(authToken) & "' FROM tGLAccount INNER JOIN tVoucher ON tGLAccount.GLAccountKey = tVoucher.APAccountKey WHERE tVoucher.VoucherKey = " & voucherKey.ToString, True)
			End If

			Return authToken
		End Function

		''' <summary>
		''' Sends the voucher key, voucher ID as reference, total, requesting user and vendor name
		''' with the decrypted pool and sender IDs. The result goes back unchecked to emailToVendor.
		''' </summary>
		Private Function processVPayment(ByVal cardPoolID As String, ByVal senderID As String, ByVal voucherKey As Long, ByVal referenceID As String, ByVal total As Double, ByVal userID As String, ByVal vendorName As String) As vPaymentResponse
			Dim htParams As Hashtable = New Hashtable
			With htParams
				.Add("VoucherKey", voucherKey)
				.Add("ReferenceID", referenceID)
				.Add("Total", total)
				.Add("UserID", userID)
				.Add("VendorName", vendorName)
			End With
			Dim f As Functions = New Functions()
			Return f.vPaymentPost(Functions.vPaymentMethod.vPayment, cardPoolID, senderID, htParams, userKey, u.OverrideBlank(u.GetAppSetting("vPaymentLocalHost"), False, ""))
		End Function

		Public Function markSentAndViewed(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' Entries that do not parse as whole numbers are dropped and the rest are trimmed. For
			' example, " 12, x ,15" becomes "12,15".
			Dim voucherKeys As String = CType(parms("VoucherKeys"), String)

			' Only numeric keys are allowed in the key list
			Dim keyList As New List(Of String)
			For Each keyText As String In voucherKeys.Split(","c)
				Dim parsedKey As Long
				If Long.TryParse(keyText.Trim(), parsedKey) Then
					keyList.Add(parsedKey.ToString())
				End If
			Next
			voucherKeys = String.Join(",", keyList)

			Dim sql As String = ""
			' Each date is set only where it is still null, so the first sent and viewed dates are
			' never overwritten.
			sql = "Update tVoucher Set DateSentToVendor = '" & u.getSQLDate(Today) & "' Where DateSentToVendor is null  and VoucherKey in (" & voucherKeys.ToString() & ")"
			d.ExecNonQuery(CommandType.Text, sql, True)

			sql = "Update tVoucher Set DateViewedByVendor = '" & u.getSQLDate(Today) & "' Where DateViewedByVendor is null  and VoucherKey in  (" & voucherKeys.ToString() & ")"
			d.ExecNonQuery(CommandType.Text, sql, True)

			setEndTime()
			' Returns response directly after setEndTime instead of calling setResponse.
			Return response
		End Function

		''' <summary>
		''' Resolves and checks one imported row before it is saved. Names in the row are turned
		''' into keys through setEntityKey, and each failed rule adds a row error. The row passes
		''' only when no row errors remain.
		''' </summary>
		Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
			Dim returnValue As Long
			Dim glCompanyKey As Long = 0
			Dim apAccountKey As Long = 0
			Dim boughtByKey As Long = 0
			Dim vendorKey As Long = 0
			Dim salesTaxKey As Long = 0
			Dim projectKey As Long = 0
			Dim taskKey As Long = 0
			' Office and class start at -1 and can be filled from the project when GL companies
			' are used. An explicit valid value from the row then overrides them.
			Dim officeKey As Long = -1
			Dim classKey As Long = -1
			Dim dr As DataRow
			Dim dv As DataView
			Dim sSQL As String
			Dim restrictedToCompany As Boolean = False
			Dim validKey As Long = 0
			Dim invoiceNumber As String = ""
			Dim projectCurrencyID As String = ""

			With validation
				Dim f As New Functions

				restrictedToCompany = .s.RestrictToGLCompany

				glCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1)
				.setEntityKey("GLCompanyKey", glCompanyKey)

				apAccountKey = f.ValidGLAccount(.companyKey, .getFieldValue("APAccountKey"), GLAccountType.CreditCard, False, -1, .userKey, glCompanyKey)
				.setEntityKey("APAccountKey", apAccountKey)

				boughtByKey = f.validUser(.companyKey, .getFieldValue("BoughtByKey"), UserType.None, -1)
				.setEntityKey("BoughtByKey", boughtByKey)

				If apAccountKey > 0 Then
					d.RemoveParameters()
					d.AddParameter("@GLAccountKey", apAccountKey)

					dr = d.ExecuteDataRow("sptGLAccountGet")

					' The card account supplies the vendor. With multi-currency enabled it also
					' supplies the currency, overriding the row's value.
					If Not dr Is Nothing Then
						.setEntityKey("VendorKey", u.OverrideNull(dr("VendorKey"), -1))

						If .s.Session("MultiCurrency") = 1 Then
							.setFieldValue("CurrencyID", u.OverrideNull(dr("CurrencyID"), ""))
						End If
					End If

					' A non-positive exchange rate, or no currency, forces a rate of 1.
					If .getFieldValue("ExchangeRate", 1.0) <= 0.0 Or .getFieldValue("CurrencyID").length = 0 Then
						.setFieldValue("ExchangeRate", 1)
					End If

					' The buyer must be listed as a user of the card. An importer entering for
					' someone else needs the purch_addothercreditcardcharge right through their
					' security group or must be an administrator. Any row returned by the union
					' passes.
					If boughtByKey > 0 Then
						sSQL = "select * from tGLAccountUser (nolock) where GLAccountKey = " & apAccountKey
						sSQL &= " and UserKey = " & boughtByKey

						d.RemoveParameters()
						dv = d.ExecuteDataView(CommandType.Text, sSQL)

						If Not d.Populated Then
							.addRowError("The user in Purchased By is not authorized to use the credit card")
						End If

						If boughtByKey <> .userKey Then
							sSQL = "select r.RightKey  "
							sSQL &= " from  tUser u (nolock) "
							sSQL &= " inner join tRightAssigned ra (nolock) on u.SecurityGroupKey = ra.EntityKey and ra.EntityType = 'Security Group' "
							sSQL &= " inner join tRight r (nolock) on ra.RightKey = r.RightKey "
							sSQL &= " where r.RightID = 'purch_addothercreditcardcharge' "
							sSQL &= " and u.UserKey = " & .userKey

							sSQL &= " union all "

							sSQL &= " select 1 as RightKey "
							sSQL &= " from   tUser u (nolock) "
							sSQL &= " where u.Administrator = 1 "
							sSQL &= " and u.UserKey = " & .userKey

							d.RemoveParameters()
							dv = d.ExecuteDataView(CommandType.Text, sSQL)

							If Not d.Populated Then
								.addRowError("You have no rights to enter credit card charges for other people")
							End If
						End If
					End If
				End If

				.setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey"), -1))
				.setEntityKey("SalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key"), -1))

				' The two sales taxes must differ whenever the first is set. For example, keys 3
				' and 3 are rejected, while 0 and 0 pass.
				If .getFieldValue("SalesTaxKey", 0) > 0 And .getFieldValue("SalesTaxKey", 0) = .getFieldValue("SalesTax2Key", 0) Then
					.addRowError("You must use 2 different sales taxes")
				End If

				.validBoolean("Taxable", False)

				' A tax amount is forced to 0 when its Taxable flag is off, before the amount is
				' checked as a number.
				If Not .getFieldValue("Taxable") Then
					.setFieldValue("SalesTax1Amount", 0)
				End If

				.validNumber("SalesTax1Amount", 0.0, False)
				.validBoolean("Taxable2", False)

				If Not .getFieldValue("Taxable2") Then
					.setFieldValue("SalesTax2Amount", 0)
				End If

				.validNumber("SalesTax2Amount", 0.0, False)

				projectKey = f.ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"), -1)
				.setEntityKey("ProjectKey", projectKey)

				If projectKey > 0 Then
					taskKey = f.ValidTaskID(projectKey, .getFieldValue("TaskKey"))

					.setEntityKey("TaskKey", taskKey)

					If taskKey > 0 Then
						' A positive result means the task can be charged. -2 and -3 are
						' completed-task rights refusals, and any other result is reported as an
						' invalid task.
						Select Case f.ValidTaskPercentComplete("tVoucherDetail", 0, "", taskKey, .userKey)
							Case Is > 0
								' The task can be charged
							Case -1
								.addRowError("The Task ID is invalid")
							Case -2
								.addRowError("The task is 100% complete and you do not have the rights to charge completed tasks.")
							Case -3
								.addRowError("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
							Case Else
								.addRowError("The Task ID is invalid")
						End Select
					End If

					dr = f.GetProjectRow(projectKey)

					If Not dr Is Nothing Then
						' With GL companies in use, the project's GL company must match the row's.
						' The project's office and class become the defaults.
						If .s.UseGLCompanies Then
							Dim projGLKey As Long

							projGLKey = u.OverrideNull(dr("GLCompanyKey"), -1)

							If Not projGLKey = glCompanyKey Then
								.addRowError("The GL Company does not match the GL Company of the Project.")
							End If

							officeKey = u.OverrideNull(dr("OfficeKey"), -1)
							classKey = u.OverrideNull(dr("ClassKey"), -1)
						End If

						' The project's currency becomes PCurrencyID, and the project exchange
						' rate is forced to 1 below when it is non-positive or that currency is
						' empty.
						projectCurrencyID = u.OverrideNull(dr("CurrencyID"), "")
						.setFieldValue("PCurrencyID", projectCurrencyID)

					End If
				End If

				If .getFieldValue("PExchangeRate", 1.0) <= 0.0 Or .getFieldValue("PCurrencyID").length = 0 Then
					.setFieldValue("PExchangeRate", 1)
				End If

				If restrictedToCompany And glCompanyKey > 0 Then
					validKey = f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glCompanyKey, 0, "transactions")
				Else
					validKey = f.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1)
				End If

				' A valid office from the row replaces the project default. For example, a project
				' office of 4 with a blank row office gives 4, while a row office of 7 gives 7.
				If validKey > 0 Then
					officeKey = validKey
				End If

				.setEntityKey("OfficeKey", officeKey)

				validKey = f.ValidClassID(.companyKey, .getFieldValue("ClassKey"), -1)

				If validKey > 0 Then
					classKey = validKey
				End If

				.setEntityKey("ClassKey", classKey)

				.setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), -1))
				.setEntityKey("ClientKey", f.ValidClient(.companyKey, .getFieldValue("ClientKey"), ClientType.Vendor, -1))
				.setEntityKey("ExpenseAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("ExpenseAccountKey"), GLAccountType.None, False, -1, .userKey))

				validKey = f.validUser(.companyKey, .getFieldValue("ApprovedByKey"), UserType.None, -1)

				' Without a valid approver, the importing user is recorded as approver.
				If Not validKey > 0 Then validKey = .userKey

				.setEntityKey("ApprovedByKey", validKey)

				.validBoolean("Approved", False)

				' An approved row sets approvePost, which updateData reads to approve, and
				' possibly post, right after the save.
				If .getFieldValue("Approved") Then
					.setFieldValue("approvePost", 1)
				End If

				If restrictedToCompany And glCompanyKey > 0 Then
					returnValue = f.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), ItemType.None, -1, glCompanyKey, 0, "transactions")
				Else
					returnValue = f.ValidItem(.companyKey, .getFieldValue("ItemKey"), ItemType.None, -1)
				End If

				.setEntityKey("ItemKey", returnValue)
				.validNumber("GrossAmount", 0.0, False)
				.validBoolean("Billable", False)
				.validBoolean("VoucherType", False)

				' For VoucherType 1, gross amount, billable flag, item, project and task are all
				' cleared. Otherwise items and tasks are required when the company settings demand
				' them.
				If .getFieldValue("VoucherType") <> 1 Then
					If .s.RequireItems Then
						.required("ItemKey")
					End If

					If .s.RequireTasks Then
						.required("TaskKey")
					End If
				Else
					.setFieldValue("GrossAmount", 0)
					.setFieldValue("Billable", False)
					.setFieldValue("ItemKey", 0)
					.setFieldValue("ProjectKey", 0)
					.setFieldValue("TaskKey", 0)
				End If

				.validDate("InvoiceDate")
				.validDate("PostingDate")
				.validBoolean("OpeningTransaction")

				.validLength("Description", 500)
				.validNumber("Quantity")
				.validNumber("UnitCost")
				.validNumber("TotalCost")
				.validNumber("Markup")
				.validNumber("UnitRate")
				.validLength("UnitDescription", 30)
				.validLength("ShortDescription", 2000)
				.validLength("InvoiceNumber", 50)

				Dim convertedTotalCost As Double
				Dim convertedGrossAmount As Double

				' PTotalCost and BillableCost are derived from TotalCost and GrossAmount using
				' both exchange rates, after those rates were set to their defaults above.
				convertedTotalCost = .convertLineAmount("TotalCost", "ExchangeRate", "PExchangeRate")
				convertedGrossAmount = .convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")

				.setFieldValue("PTotalCost", convertedTotalCost)
				.setFieldValue("BillableCost", convertedGrossAmount)

				Return Not .rowErrorsExist
			End With
		End Function

		''' <summary>
		''' Checks the fields every row needs, plus the class, expense account, office and
		''' department when the company settings require them. It returns True only when no row
		''' errors exist.
		''' </summary>
		Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
			With validation
				.required("APAccountKey")
				.required("BoughtByKey")
				.required("TotalCost")
				.required("InvoiceDate")

				If .s.RequireClasses Then
					.required("ClassKey")
				End If

				If .s.RequireGLAccounts Then
					.required("ExpenseAccountKey")
				End If

				If .s.RequireOffices Then
					.required("OfficeKey")
				End If

				If .s.RequireDepartments Then
					.required("DepartmentKey")
				End If

				If .s.RequireClasses Then
					.required("ClassKey")
				End If

				Return Not .rowErrorsExist()
			End With
		End Function

	End Class

End Namespace
