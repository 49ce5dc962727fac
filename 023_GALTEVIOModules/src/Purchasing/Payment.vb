' Serves client requests for vendor payments. It loads a payment with its invoice, credit card and
' expense lines, and lists open vendor invoices and credit card charges to pay. It saves, deletes,
' posts, unposts and voids payments, assigns and confirms check numbers, writes a positive pay
' file, and validates imported rows. Most handlers start with initRequest and return response at
' once when it fails, then call d.RemoveParameters, run a stored procedure or built SQL text,
' attach results with addTable and finish with setResponse. Problems are gathered with
' appendError, and later steps test errorsExist to decide whether to continue, commit or roll
' back.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Purchasing

''' <summary>
''' Implementing IValidation exposes prepImport and validateData, which work on one import row at a
''' time, a header row or a detail row depending on fieldScope.
''' </summary>
Public Class Payment

	Inherits TransactionEntryBase
	Implements IValidation

	''' <summary>
	''' Returns one payment as several named tables: the header as table, GL expense lines as
	''' expenses, prepaid vouchers as prepayments, applied vendor invoices as invoices, applied
	''' credit card charges as cccs, and the vendor's addresses as addresses. The payment key drives
	''' every call except the address lookup, which needs the vendor key taken from the header row.
	''' </summary>
	Public Overrides Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		Dim paymentKey, vendorKey As Long

		If Not initRequest(request, True) Then Return response

		paymentKey = u.OverrideBlank(parms("PaymentKey"), 0)
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", paymentKey)
		dt = d.ExecuteDataTable("sptPaymentGet")
		addTable(dt, "table")
		' vendorKey is set only when sptPaymentGet returned a row; for an unknown payment it keeps
		' the Long default 0, so the address list is requested for company 0.
		If d.Populated Then vendorKey = u.OverrideBlank(dt.Rows(0)("VendorKey"), 0)

		' No RemoveParameters precedes this call or the next, so both procedures are issued with
		' the same @PaymentKey parameter added for sptPaymentGet.
		addTable(d.ExecuteDataTable("sptPaymentDetailGetGLList"), "expenses")

		addTable(d.ExecuteDataTable("sptPaymentDetailGetPrepayVoucherList"), "prepayments")

		' The parameter list is rebuilt here because the voucher list takes @Restrict in addition
		' to @PaymentKey.
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", paymentKey)
		d.AddParameter("@Restrict", 1)
		addTable(d.ExecuteDataTable("sptPaymentDetailGetVoucherList"), "invoices")

		' @CreditCard is added on top of @PaymentKey and @Restrict without clearing, so cccs
		' differs from invoices only by this flag sent to the same procedure.
		d.AddParameter("@CreditCard", 1)
		addTable(d.ExecuteDataTable("sptPaymentDetailGetVoucherList"), "cccs")

		' The address lookup is keyed by vendor, not by payment; null Entity, EntityKey and
		' AddressKey with Active 1 are the same parameters getVendorInfomation sends for its
		' address list.
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", vendorKey)
		d.AddParameter("@Entity", DBNull.Value)
		d.AddParameter("@EntityKey", DBNull.Value)
		d.AddParameter("@Active", 1)
		d.AddParameter("@AddressKey", DBNull.Value)
		addTable(d.ExecuteDataTable("sptAddressGetList"), "addresses")


		Return setResponse()

	End Function

	Public Function getUnappliedInvoices(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		d.RemoveParameters()
		d.AddParameter("@VendorKey", u.OverrideBlank(parms("VendorKey"), 0))
		d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("GLCompanyKey"), 0))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@CurrencyID", u.OverrideBlank(parms("CurrencyID"), ""))
		dt = d.ExecuteDataTable("sptPaymentDetailGetUnappliedVouchers")
		addTable(dt, "UnappliedInvoices")

		Return setResponse()

	End Function

	Public Function getUnappliedCCCs(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		d.RemoveParameters()
		d.AddParameter("@VendorKey", u.OverrideBlank(parms("VendorKey"), 0))
		d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("GLCompanyKey"), 0))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@CreditCard", 1)
		d.AddParameter("@CurrencyID", u.OverrideBlank(parms("CurrencyID"), ""))
		dt = d.ExecuteDataTable("sptPaymentDetailGetUnappliedVouchers")
		addTable(dt, "UnappliedCCCs")

		Return setResponse()

	End Function

	''' <summary>
	''' Runs the same prepay voucher procedure getData uses for its prepayments table, so that one
	''' grid can be reloaded alone; the result key is AppliedPrepayments.
	''' </summary>
	Public Function getAppliedPrepayments(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject


		If Not initRequest(request, True) Then Return response

		d.RemoveParameters()
		d.AddParameter("@PaymentKey", u.OverrideBlank(parms("PaymentKey"), 0))
		dt = d.ExecuteDataTable("sptPaymentDetailGetPrepayVoucherList")
		addTable(dt, "AppliedPrepayments")

		Return setResponse()


	End Function

	''' <summary>
	''' Returns the company row for CompanyKey under VendorInfomation and its active addresses under
	''' addresses.
	''' </summary>
	Public Function getVendorInfomation(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", u.OverrideBlank(parms("CompanyKey"), 0))
		addTable(d.ExecuteDataTable("sptCompanyGet"), "VendorInfomation")

		' No RemoveParameters here: the address procedure receives the @CompanyKey added for
		' sptCompanyGet plus the four parameters below, the same set getData builds explicitly.
		d.AddParameter("@Entity", DBNull.Value)
		d.AddParameter("@EntityKey", DBNull.Value)
		d.AddParameter("@Active", 1)
		d.AddParameter("@AddressKey", DBNull.Value)
		addTable(d.ExecuteDataTable("sptAddressGetList"), "addresses")

		Return setResponse()

	End Function

	''' <summary>
	''' Lists the payments for check printing for one cash account and GL company. The company comes
	''' from companyKey rather than from the request.
	''' </summary>
	Public Function getAccountCheckPrintList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		Dim cashAccountKey As Long

		If Not initRequest(request, True) Then Return response

		cashAccountKey = u.OverrideBlank(parms("cashAccountKey"), 0)
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@CashAccountKey", cashAccountKey)
		d.AddParameter("@GLCompanyKey", u.DBValue(parms("glCompanyKey"), 0))
		dt = d.ExecuteDataTable("sptPaymentGetPrintList")
		addTable(dt, "table")

		Return setResponse()

	End Function

	Public Function getPositivePayData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim paymentKeys As Array
		Dim glAccountKey As Long
		paymentKeys = parms("PaymentKeys")
		glAccountKey = parms("GLAccountKey")

	End Function

	''' <summary>
	''' Returns next-check data for a cash account. The Dim below declares a local companyKey that
	''' hides the companyKey used by the other handlers, so this method uses the CompanyKey sent in
	''' the request.
	''' </summary>
	Public Function getNextCheckNumber(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim companyKey, glCompanyKey, glAccountKey As Long
		companyKey = parms("CompanyKey")
		glCompanyKey = parms("GLCompanyKey")
		glAccountKey = parms("GLAccountKey")
		d.RemoveParameters()
		d.AddParameter("@GLAccountKey", glAccountKey)
		Dim dtTemp As DataTable
		dtTemp = d.ExecuteDataTable("sptGLAccountGet")

		' The GL account row decides the source. When MultiCompanyPayments is 1, the numbering row
		' comes from the multi-company table for this company, account and GL company. Otherwise
		' the GL account row itself is returned as table.
		If u.OverrideBlank(dtTemp.Rows(0)("MultiCompanyPayments"), 0) = 1 Then
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@GLAccountKey", glAccountKey)
			d.AddParameter("@GLCompanyKey", glCompanyKey)
			Dim dt As DataTable
			dt = d.ExecuteDataTable("sptGLAccountMultiCompanyPaymentsGet")
			addTable(dt, "table")
		Else
			addTable(dtTemp, "table")
		End If
		Return setResponse()

	End Function

	''' <summary>
	''' Returns every multi-company payment row for the current company; (nolock) lets SQL Server
	''' read the table without taking shared locks.
	''' </summary>
	Public Function getMultiCompanyAccountList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim sSQL As String = ""
		sSQL = " Select * from tGLAccountMultiCompanyPayments (nolock) where CompanyKey = " & companyKey.ToString
		d.RemoveParameters()
		addTable(d.ExecuteDataTable(CommandType.Text, sSQL), "table")
		Return setResponse()

	End Function

	''' <summary>
	''' Returns the GL company row for GLCompanyKey under glcompany. It ends with setEndTime and
	''' returns response directly instead of going through setResponse as the other handlers do.
	''' </summary>
	Public Function getGLCompanyDefaults(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim myDBSession As New GALTEVIO.Framework.DBSession
		Dim GLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0)
		myDBSession.Load("user", userKey)
		d.RemoveParameters()
		d.AddParameter("@GLCompanyKey", GLCompanyKey)
		addTable(d.ExecuteDataTable("sptGLCompanyGet"), "glcompany")
		setEndTime()
		Return response
	End Function

	''' <summary>
	''' Saves a payment and its lines in one database transaction. It accepts two request shapes.
	''' One is a header object with a flat lines object of insertedItems, updatedItems and
	''' deletedItems. The other is separate payment, invoices, expenses and CCCs objects already
	''' grouped for DataManager. The response key is the saved key, or the key the client sent when
	''' anything failed and the work was rolled back.
	''' </summary>
	Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		If Not initRequest(request, True) Then Return response
		Dim paymentKey As Long = -1
		Dim postAfterSave As Boolean = False
		Dim header As com.TheSilentGroup.Fluorine.ASObject
		Dim invoices As com.TheSilentGroup.Fluorine.ASObject
		Dim expenses As com.TheSilentGroup.Fluorine.ASObject
		Dim CCCs As com.TheSilentGroup.Fluorine.ASObject

		' Flat shape: each line is routed by its VoucherKey. A line with VoucherKey 57 goes to
		' invoices; a line with 0 or a blank key goes to expenses.
		If parms.ContainsKey("header") Then
			Dim lines As com.TheSilentGroup.Fluorine.ASObject = parms("lines")
			Dim insertedInvoices = New ArrayList
			Dim insertedExpenses = New ArrayList
			Dim updatedInvoices = New ArrayList
			Dim updatedExpenses = New ArrayList
			Dim deletedInvoices = New ArrayList
			Dim deletedExpenses = New ArrayList
			header = parms("header")
			invoices = New com.TheSilentGroup.Fluorine.ASObject()
			expenses = New com.TheSilentGroup.Fluorine.ASObject()
			CCCs = New com.TheSilentGroup.Fluorine.ASObject()

			For Each item As com.TheSilentGroup.Fluorine.ASObject In lines("deletedItems")
				If u.OverrideBlank(item("VoucherKey"), 0) > 0 Then
					deletedInvoices.Add(item)
				Else
					deletedExpenses.Add(item)

				End If
			Next
			For Each item As com.TheSilentGroup.Fluorine.ASObject In lines("insertedItems")
				If u.OverrideBlank(item("VoucherKey"), 0) > 0 Then
					insertedInvoices.Add(item)

				Else
					insertedExpenses.Add(item)
				End If
			Next
			For Each item As com.TheSilentGroup.Fluorine.ASObject In lines("updatedItems")
				If u.OverrideBlank(item("VoucherKey"), 0) > 0 Then
					updatedInvoices.Add(item)
				Else
					updatedExpenses.Add(item)

				End If
			Next
			' In the flat shape only inserted lines reach the detail functions; the update and
			' delete slots of invoices and expenses, and all three CCC slots, are sent as empty
			' arrays.
			invoices("insertedItems") = insertedInvoices.ToArray
			invoices("updatedItems") = New Object() {}
			invoices("deletedItems") = New Object() {}
			expenses("insertedItems") = insertedExpenses.ToArray
			expenses("updatedItems") = New Object() {}
			expenses("deletedItems") = New Object() {}
			CCCs("insertedItems") = New Object() {}
			CCCs("updatedItems") = New Object() {}
			CCCs("deletedItems") = New Object() {}
			' Posting after the save is requested only in the flat shape, by a header Posted value
			' of 1; the grouped shape never posts here.
			If u.OverrideBlank(header("Posted"), 0) = 1 Then postAfterSave = True
		Else
			header = parms("payment")
			invoices = parms("invoices")
			expenses = parms("expenses")
			CCCs = parms("CCCs")
		End If

		' The connection is held open so the header save, every detail call, the over-apply check
		' and posting all run inside the transaction started here, and are committed or rolled
		' back together below.
		d.AutoCloseConnection = False
		d.BeginTransaction()
		' Kept so that a rolled-back insert does not hand the client a key that no longer exists:
		' a new payment reports 0 again.
		Dim originalPaymentKey As Long = u.OverrideBlank(header("PaymentKey"), 0)
		paymentKey = updatePaymentHeader(header)
		' Writing the saved key back into header lets OverApplyCheck read the real key instead of
		' 0 for a new payment.
		header("PaymentKey") = paymentKey
		' Detail lines are saved only when the header save returned a positive key; a negative
		' code has already been turned into an error by updatePaymentHeader.
		If paymentKey > 0 Then
			' Each group gets a DataManager given the new PaymentKey through setParentKey.
			' updateDM then runs the matching insert, update and delete functions on it and
			' returns a key map for the client. Credit card lines reuse the invoice functions,
			' since both kinds are voucher lines.
			Dim dm = New Framework.DataManager(invoices)
			dm.setParentKey("PaymentKey", 0, paymentKey)
			response("keyMapInvoices") = updateDM(dm, "invoices", "PaymentDetailKey", AddressOf insertInvoiceDetail, AddressOf updateInvoiceDetail, AddressOf deletePaymentDetail)
			dm = New Framework.DataManager(CCCs)
			dm.setParentKey("PaymentKey", 0, paymentKey)
			response("keyMapCCCs") = updateDM(dm, "CCCs", "PaymentDetailKey", AddressOf insertInvoiceDetail, AddressOf updateInvoiceDetail, AddressOf deletePaymentDetail)
			dm = New Framework.DataManager(expenses)
			dm.setParentKey("PaymentKey", 0, paymentKey)
			response("keyMapExpenses") = updateDM(dm, "expenses", "PaymentDetailKey", AddressOf insertExpenseDetail, AddressOf updateExpenseDetail, AddressOf deletePaymentDetail)

		End If
		' Runs after all lines are saved, because the header and line procedures were called with
		' @NoOverApplyCheck 1; this is the single check of the total applied against the payment.
		OverApplyCheck(header)
		If Not errorsExist And postAfterSave Then
			Dim glCompanyKey As Long = u.OverrideBlank(header("GLCompanyKey"), 0)
			Dim checkNumber As String = u.OverrideBlank(header("CheckNumber"))
			Dim vendorID As String = u.OverrideBlank(header("VendorID"))
			postPayment(paymentKey, glCompanyKey, checkNumber, vendorID)
		End If
		' An error from the header, any line, the over-apply check or posting undoes the whole
		' save.
		If errorsExist Then
			d.RollbackTransaction()
			paymentKey = originalPaymentKey
		Else
			d.CommitTransaction()
		End If
		d.CloseConnection()

		response("key") = paymentKey

		Return setResponse()

	End Function

	''' <summary>
	''' Inserts or updates the payment header through sptPaymentUpdate and returns its result: the
	''' payment key on success, or a negative code that is turned into a message here. A PaymentKey
	''' of 0 in val is what marks an insert for the event log below.
	''' </summary>
	Private Function updatePaymentHeader(ByVal val As ASObject) As Long
		Dim paymentKey As Long = -9999
		Dim error_message As String = String.Empty
		Dim myDBSession As New GALTEVIO.Framework.DBSession
		Dim returncode As Integer = 0

		Dim Action As New Hashtable
		myDBSession.Load("user", userKey)

		d.RemoveParameters()
		d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentKey"), 0))
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		d.AddParameter("@CashAccountKey", SqlDbType.Int, 16, u.OverrideBlank(val("CashAccountKey"), 0))
		d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(val("ClassKey"), 0))

		d.AddParameter("@UnappliedPaymentAccountKey", SqlDbType.Int, 16, u.DBValue(val("UnappliedPaymentAccountKey"), 0))

		d.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(val("PaymentDate")))
		d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(val("PostingDate")))
		d.AddParameter("@CheckNumber", SqlDbType.VarChar, 50, u.DBValue(val("CheckNumber")))
		d.AddParameter("@PaymentAmount", SqlDbType.Money, 16, u.OverrideBlank(val("PaymentAmount"), 0, "", 2))
		d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.OverrideBlank(val("VendorKey"), 0))
		d.AddParameter("@PayToName", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToName"), ""))
		d.AddParameter("@PayToAddress1", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress1"), ""))
		d.AddParameter("@PayToAddress2", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress2"), ""))
		d.AddParameter("@PayToAddress3", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress3"), ""))
		d.AddParameter("@PayToAddress4", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress4"), ""))
		d.AddParameter("@PayToAddress5", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress5"), ""))
		d.AddParameter("@Memo", SqlDbType.VarChar, 500, u.OverrideBlank(val("Memo"), ""))

		d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.OverrideBlank(val("GLCompanyKey"), 0))
		d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, u.OverrideBlank(val("OpeningTransaction"), 0))
		' @NoOverApplyCheck 1 defers the amount test; updateData runs OverApplyCheck once the
		' lines are in place.
		d.AddParameter("@NoOverApplyCheck", 1)
		d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(val("CurrencyID")))
		d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("ExchangeRate"), 1, "", 6), 24, 7)


		d.ExecNonQuery("sptPaymentUpdate")
		paymentKey = d.ReturnValue
		' Negative results are error codes: -1 duplicate check number, -3 vendor on hold, -4 cash
		' account currency differs. Any other negative value is reported with its number.
		If paymentKey < 0 Then
			Select Case d.ReturnValue
				Case -1
					appendError("This check number already exists")
				Case -3
					appendError("You can not enter a payment for an on hold vendor.")
				Case -4
					appendError("The cash account and the payment must have the same currency")

				Case Else
					appendError("An error occurred. Error number " & d.ReturnValue)
			End Select

		Else
			' Action maps a code to the log verb (1 Update, 2 Insert) and, two places up, to its
			' past tense (3 updated, 4 inserted). Example: a new payment sent with PaymentKey 0
			' and CheckNumber 1001 gives returncode 2. The event is logged as Insert with the text
			' Payment 1001 was inserted; without a check number the text is Payment was inserted.
			Action.Add(1, "Update")
			Action.Add(2, "Insert")
			Action.Add(3, "updated")
			Action.Add(4, "inserted")
			returncode = 1
			If u.OverrideBlank(val("PaymentKey"), 0) = 0 Then
				returncode = 2
			End If
			error_message = "Payment was " & Action(returncode + 2)
			If Not u.OverrideBlank(val("CheckNumber"), "") = "" Then
				error_message = "Payment " & val("CheckNumber") & " was " & Action(returncode + 2)
			End If
			f.LogEvent(myDBSession, "Payment", paymentKey, Action(returncode), 0, error_message, u.OverrideBlank(val("CheckNumber"), ""), u.OverrideBlank(val("VendorID"), ""), 0)

		End If

		Return paymentKey

	End Function

	''' <summary>
	''' Insert delegate for invoice and credit card lines. Such a line points at a voucher, so GL
	''' account, description and department are null and quantity and unit amount are 0. Returns the
	''' new detail key, a negative code from the procedure, or -9999 if an exception came before a
	''' result was read. Errors carry the line's PaymentDetailKey under invoices so they can be
	''' matched to the client row.
	''' </summary>
	Private Function insertInvoiceDetail(ByVal val As ASObject) As Long
		Dim paymentDetailKey As Long = -9999

		Try

			d.RemoveParameters()
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentKey"), 0))
			d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(val("ClassKey"), 0))
			d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.OverrideBlank(val("VoucherKey"), 0))
			d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value)
			d.AddParameter("@Quantity", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0)
			d.AddParameter("@DiscAmount", SqlDbType.Money, 16, u.OverrideBlank(val("DiscAmount"), 0, "", 2))
			d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(val("Amount"), 0, "", 2))
			d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.OverrideBlank(val("Exclude1099"), 0, "", 2))
			d.AddParameter("@Prepay", SqlDbType.TinyInt, 16, 0)
			' Over-application is not tested per line; OverApplyCheck tests the total once all
			' lines are saved.
			d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@OfficeKey", u.DBValue(val("OfficeKey"), 0))
			d.AddParameter("@DepartmentKey", DBNull.Value)
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptPaymentDetailInsert")
			paymentDetailKey = d.ReturnValue

			' -2 means the line pushes applied amounts past the payment, -1 past the invoice;
			' other negative values get a general message.
			If paymentDetailKey < 0 Then
				Select Case d.ReturnValue
					Case -2
						appendError("You can not apply more than the amount of the payment", "invoices", u.OverrideBlank(val("PaymentDetailKey"), 0))
					Case -1
						appendError("You can not apply more than the total amount of the invoice", "invoices", u.OverrideBlank(val("PaymentDetailKey"), 0))
					Case Else
						appendError("The system was not able to apply some of the amounts", "invoices", u.OverrideBlank(val("PaymentDetailKey"), 0))
				End Select

			End If

		Catch ex As Exception
			' An exception is reported under row without the line key, unlike the procedure codes
			' above.
			appendError(ex.Message & " ", "row")
		End Try

		Return paymentDetailKey

	End Function


	''' <summary>
	''' Update delegate for invoice and credit card lines. Unlike the insert, it passes the line's
	''' own Prepay value and the existing PaymentDetailKey. Only codes -2 and -1 produce messages;
	''' another negative result is returned without one.
	''' </summary>
	Function updateInvoiceDetail(ByVal val As ASObject) As Long

		Dim paymentDetailKey As Long = -9999

		Try
			d.RemoveParameters()
			d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentDetailKey"), 0))
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentKey"), 0))
			d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(val("ClassKey"), 0))
			d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.OverrideBlank(val("VoucherKey"), 0))

			d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value)
			d.AddParameter("@Quantity", SqlDbType.Decimal, 16, 0)
			d.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0)
			d.AddParameter("@DiscAmount", SqlDbType.Money, 16, u.OverrideBlank(val("DiscAmount"), 0, "", 2))
			d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(val("Amount"), 0, "", 2))
			d.AddParameter("@OfficeKey", u.DBValue(val("OfficeKey"), 0))
			d.AddParameter("@DepartmentKey", DBNull.Value)
			d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.OverrideBlank(val("Exclude1099"), 0, "", 2))
			d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@Prepay", SqlDbType.TinyInt, 16, u.OverrideBlank(val("Prepay"), 0))

			d.ExecNonQuery("sptPaymentDetailUpdate")
			paymentDetailKey = d.ReturnValue

			If paymentDetailKey < 0 Then
				Select Case d.ReturnValue
					Case -2
						appendError("You can not apply more than the amount of the payment", "invoices", u.OverrideBlank(val("PaymentDetailKey"), 0))
					Case -1
						appendError("You can not apply more than the total amount of the invoice", "invoices", u.OverrideBlank(val("PaymentDetailKey"), 0))
				End Select
			End If

		Catch ex As Exception
			' Here the exception is tied to the invoices line by its PaymentDetailKey.
			appendError(ex.Message & " ", "invoices", u.OverrideBlank(val("PaymentDetailKey"), 0))
		End Try

		Return paymentDetailKey

	End Function


	''' <summary>
	''' Insert delegate for expense lines, which post straight to a GL account. VoucherKey is null,
	''' and the description, quantity, unit amount, department, sales tax and target GL company come
	''' from the line. Return values and error codes follow insertInvoiceDetail, but errors are
	''' grouped under expenses.
	''' </summary>
	Private Function insertExpenseDetail(ByVal val As ASObject) As Long
		Dim paymentDetailKey As Long = -9999

		Try
			d.RemoveParameters()
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentKey"), 0))
			d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.OverrideBlank(val("GLAccountKey"), 0))
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(val("ClassKey"), 0))
			d.AddParameter("@VoucherKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@Description", SqlDbType.VarChar, 500, u.OverrideBlank(val("Description"), ""))
			d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.OverrideBlank(val("Quantity"), 0))
			d.AddParameter("@UnitAmount", SqlDbType.Money, 16, u.OverrideBlank(val("UnitAmount"), 0, "", 2))
			d.AddParameter("@DiscAmount", SqlDbType.Money, 16, u.OverrideBlank(val("DiscAmount"), 0, "", 2))
			d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(val("Amount"), 0, "", 2))
			d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.OverrideBlank(val("Exclude1099"), 0, "", 2))
			d.AddParameter("@Prepay", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@OfficeKey", u.OverrideBlank(val("OfficeKey"), 0))
			d.AddParameter("@DepartmentKey", u.OverrideBlank(val("DepartmentKey"), 0))
			d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("SalesTaxKey"), 0), 0))
			' TargetGLCompanyKey is the value prepImport sets on imported detail rows, where it is
			' -1 when it equals the header's GL company.
			d.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("TargetGLCompanyKey"), 0), 0))
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptPaymentDetailInsert")
			paymentDetailKey = d.ReturnValue
			If paymentDetailKey < 0 Then
				Select Case d.ReturnValue
					Case -2
						appendError("This item will overapply the payment", "expenses", u.OverrideBlank(val("PaymentDetailKey"), 0))
					Case -1
						appendError("You can not apply more than the total amount of the invoice", "expenses", u.OverrideBlank(val("PaymentDetailKey"), 0))
					Case Else
						appendError("The system was not able to apply some of the amounts", "expenses", u.OverrideBlank(val("PaymentDetailKey"), 0))
				End Select
			End If

		Catch ex As Exception
			appendError(ex.Message & " ", "row")
		End Try

		Return paymentDetailKey

	End Function

	Private Function updateExpenseDetail(ByVal val As ASObject) As Long
		Dim paymentDetailKey As Long = -9999

		Try
			d.RemoveParameters()
			d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentDetailKey"), 0))
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.OverrideBlank(val("PaymentKey"), 0))
			d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.OverrideBlank(val("GLAccountKey"), 0))
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(val("ClassKey"), 0))
			d.AddParameter("@VoucherKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@Description", SqlDbType.VarChar, 500, u.OverrideBlank(val("Description"), ""))
			d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.OverrideBlank(val("Quantity"), 0))
			d.AddParameter("@UnitAmount", SqlDbType.Money, 16, u.OverrideBlank(val("UnitAmount"), 0, "", 2))
			d.AddParameter("@DiscAmount", SqlDbType.Money, 16, u.OverrideBlank(val("DiscAmount"), 0, "", 2))
			d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(val("Amount"), 0, "", 2))
			d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.OverrideBlank(val("Exclude1099"), 0, "", 2))
			d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@OfficeKey", u.OverrideBlank(val("OfficeKey"), 0))
			d.AddParameter("@DepartmentKey", u.OverrideBlank(val("DepartmentKey"), 0))
			d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("SalesTaxKey"), 0), 0))
			d.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(val("TargetGLCompanyKey"), 0), 0))
			d.ExecNonQuery("sptPaymentDetailUpdate")
			paymentDetailKey = d.ReturnValue
			If paymentDetailKey < 0 Then
				Select Case d.ReturnValue
					Case -2
						appendError("This item will overapply the payment", "expenses", u.OverrideBlank(val("PaymentDetailKey"), 0))
					Case -1
						appendError("You can not apply more than the total amount of the invoice", "expenses", u.OverrideBlank(val("PaymentDetailKey"), 0))
				End Select
			End If

		Catch ex As Exception
			appendError(ex.Message & " ", "row")
		End Try

		Return paymentDetailKey

	End Function

	''' <summary>
	''' Final check of the whole payment after its lines are saved; a negative result adds an error,
	''' and that error makes updateData roll the save back.
	''' </summary>
	Private Sub OverApplyCheck(ByVal val As ASObject)

		Try

			d.RemoveParameters()
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.DBValue(val("PaymentKey")))
			d.ExecNonQuery("sptPaymentApplOverApplyCheck")

			If d.ReturnValue < 0 Then appendError("You can not apply more than the total amount of the check")

		Catch ex As Exception
			appendError(ex.Message & " ", "row")
		End Try

	End Sub

	Public Function setTempCheckNumbers(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		Dim paymentKeys As Array
		Dim nextCheckNumber As Long
		If Not initRequest(request, True) Then Return response
		paymentKeys = parms("PaymentKeys")
		nextCheckNumber = parms("NextCheckNumber")
		Dim keyMap As New ArrayList
		d.AutoCloseConnection = False
		d.BeginTransaction()
		For Each paymentkey As Long In paymentKeys
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, paymentkey)
			' @CheckNumber is input and output: the candidate number goes in, and the procedure's
			' answer is read back from the same parameter after the call.
			d.AddParameter("@CheckNumber", SqlDbType.BigInt, ParameterDirection.InputOutput, 64, nextCheckNumber)
			d.ExecNonQuery("sptPaymentTempAssignNextNumber")
			If u.OverrideNull(d.Parameters("@CheckNumber").Value, 0) < 0 Then
				appendError("The check number " & nextCheckNumber & " already exists. Please select a new starting number.")
				Exit For
			Else
				Dim aItem As New ASObject
				aItem("PaymentKey") = paymentkey
				aItem("CheckNumber") = nextCheckNumber
				keyMap.Add(aItem)
				nextCheckNumber += 1
			End If
		Next
		If Not errorsExist Then
			d.CommitTransaction()
		Else
			d.RollbackTransaction()
			keyMap.Clear()
		End If
		d.CloseConnection()
		' AutoCloseConnection is set back to True once the transaction is finished.
		d.AutoCloseConnection = True
		data.Add("KeyMap", keyMap.ToArray)

		Return setResponse()
	End Function

	''' <summary>
	''' Confirms printed checks one payment at a time with no transaction, so a failure on one check
	''' leaves the others confirmed. Each confirmed number is logged and the highest is tracked,
	''' then the GL account's next check number is set just past it.
	''' </summary>
	Public Function confirmCheckPrint(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		Dim paymentKeys As Array
		Dim glAccountKey As Long

		If Not initRequest(request, True) Then Return response

		Dim myDBSession As New GALTEVIO.Framework.DBSession
		myDBSession.Load("user", userKey)

		paymentKeys = parms("PaymentKeys")
		' This local postPayment is an Integer flag and hides the postPayment methods inside this
		' function.
		Dim postPayment As Integer = u.OverrideBlank(parms("PostPayment"), 0)
		glAccountKey = parms("GLAccountKey")
		Dim maxCheckNumber As Long = 0
		Dim nextCheckNumberTemp As Long = 0
		Dim paymentID As String = ""
		Dim vendorID As String = ""
		Dim comment As String = ""
		For Each paymentKey As Long In paymentKeys

			d.RemoveParameters()
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, paymentKey)
			d.AddParameter("@PostPayment", SqlDbType.Int, 16, postPayment)
			' @oCheckNumberTemp returns the confirmed check number, or -1 (no number to confirm),
			' -2 (already used) or -3 (not posted as requested); other negative values are
			' ignored.
			d.AddParameter("@oCheckNumberTemp", SqlDbType.BigInt, ParameterDirection.Output, 64)
			Try
				d.ExecNonQuery("sptPaymentPrintConfirmSingleCheck")
				nextCheckNumberTemp = u.OverrideNull(d.Parameters("@oCheckNumberTemp").Value, 0)
				If nextCheckNumberTemp < 0 Then
					Select Case nextCheckNumberTemp
						Case -1
							appendError("This payment had no check number to confirm", "check", paymentKey)
						Case -2
							appendError("This check number has already been used", "check", paymentKey)
						Case -3
							appendError("This check was not confirmed because payment could not be posted as requested", "check", paymentKey)
						Case Else
							'do nothing

					End Select
				Else

					' Example: confirming 1001, 1003 and 1002 leaves maxCheckNumber at 1003, so
					' the account's next check becomes 1004.
					If nextCheckNumberTemp > maxCheckNumber Then maxCheckNumber = nextCheckNumberTemp
					d.RemoveParameters()
					d.AddParameter("@PaymentKey", paymentKey)
					' The payment row is read only to get the vendor ID for the log entry.
					Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptPaymentGet")
					If d.Populated Then
						vendorID = u.OverrideNull(dr("VendorID"), "")
					End If

					comment = "Check " & nextCheckNumberTemp & " printed"
					If postPayment > 0 Then comment &= " and posted"

					f.LogEvent(myDBSession, "Payment", paymentKey, "Print Check ", 0, comment, nextCheckNumberTemp, vendorID, 0)

				End If
			Catch ex As Exception
				' Caught per payment, so the loop goes on to the remaining checks.
				appendError(ex.Message, "check", paymentKey)
			End Try
		Next
		' When nothing was confirmed, maxCheckNumber stays 0, the account is not updated, and 0 is
		' returned as NextCheckNumber.
		If maxCheckNumber > 0 Then
			maxCheckNumber += 1
			d.RemoveParameters()
			d.AddParameter("@GLAccountKey", glAccountKey)
			d.AddParameter("@NextCheckNumber", maxCheckNumber)
			d.ExecNonQuery("sptGLAccountUpdateNextCheck")
		End If
		data.Add("NextCheckNumber", maxCheckNumber)
		Return setResponse()

	End Function

	''' <summary>
	''' Deletes one payment by PaymentKey, or, when that is not positive, each key in the
	''' comma-separated PaymentKeys string. Each deletion stands alone with no shared transaction,
	''' so earlier ones remain even if a later one fails.
	''' </summary>
	Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim paymentKey As Long
		Dim paymentKeys As String
		paymentKey = u.OverrideBlank(parms("PaymentKey"), 0)
		paymentKeys = u.OverrideBlank(parms("PaymentKeys"), "")

		If paymentKey > 0 Then
			deletePayment(paymentKey)
		ElseIf Not paymentKeys = "" Then
			Dim payments As Array
			payments = paymentKeys.Split(",")
			' The loop reuses the Long paymentKey, so each string piece from Split is converted to
			' Long as it is assigned; a piece such as 12 converts, while a non-numeric piece
			' raises a conversion exception.
			For Each paymentKey In payments
				deletePayment(paymentKey)
			Next
		End If
		Return setResponse()

	End Function

	''' <summary>
	''' Reads the check number and vendor ID before deleting, since the log text needs them after
	''' the row is gone. Return codes are read only when d.ErrorCount is 0: -1 posted, -2 a void
	''' transaction exists, -3 detail lines could not be deleted.
	''' </summary>
	Private Function deletePayment(ByVal paymentKey As Long) As Boolean
		Dim myDBSession As New GALTEVIO.Framework.DBSession()
		Dim comment As String = ""
		Dim checkNumber As String = ""
		Dim vendorID As String = ""
		myDBSession.Load("user", userKey)
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", paymentKey)
		dt = d.ExecuteDataTable("sptPaymentGet")
		If d.Populated Then
			checkNumber = u.OverrideBlank(dt.Rows(0)("CheckNumber"), "")
			vendorID = u.OverrideBlank(dt.Rows(0)("VendorID"), "")
		End If
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", paymentKey)

		d.ExecNonQuery("sptPaymentDelete")
		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						appendError("You can not delete a posted transaction")
					Case -2
						appendError("You must first delete the void transaction before deleting this payment")
					Case -3
						appendError("The detail lines could not be deleted")
					Case Else
						appendError("An unexpected error occurred")
				End Select
			Else
				' Example: check number 1001 gives Payment 1001 was deleted; a blank number gives
				' Payment was deleted.
				comment = "Payment was deleted"
				If checkNumber <> "" Then
					comment = "Payment " & checkNumber & " was deleted"
				End If
				f.LogEvent(myDBSession, "Payment", paymentKey, "Delete", 0, comment, checkNumber, vendorID, 0)

			End If
		End If
	End Function

	''' <summary>
	''' Delete delegate shared by all three line groups in updateData; it maps the same negative
	''' codes to the same messages as deletePayment.
	''' </summary>
	Public Sub deletePaymentDetail(ByVal val As ASObject)

		d.RemoveParameters()
		d.AddParameter("@PaymentDetailKey", u.OverrideBlank(val("PaymentDetailKey"), 0))

		d.ExecNonQuery("sptPaymentDetailDelete")
		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						appendError("You can not delete a posted transaction")
					Case -2
						appendError("You must first delete the void transaction before deleting this payment")
					Case -3
						appendError("The detail lines could not be deleted")
					Case Else
						appendError("An unexpected error occurred")
				End Select
			End If
		End If

	End Sub

	''' <summary>
	''' Saves the header from the payment object and posts it when the save raised no errors. There
	''' is no transaction here, so a header saved before a failed post stays saved.
	''' </summary>
	Public Function postPayment(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		Dim paymentKey, glCompanyKey As Long
		Dim checkNumber, vendorID As String

		If Not initRequest(request, True) Then Return response

		paymentKey = updatePaymentHeader(parms("payment"))
		glCompanyKey = u.OverrideBlank(parms("payment")("GLCompanyKey"), 0)
		checkNumber = u.OverrideBlank(parms("payment")("CheckNumber"))
		vendorID = u.OverrideBlank(parms("payment")("VendorID"))


		If Not errorsExist Then
			postPayment(paymentKey, glCompanyKey, checkNumber, vendorID)
		End If

		Return setResponse()

	End Function

	''' <summary>
	''' Posts one payment. It runs spGLValidatePostPayment and stops if any rows come back. It then
	''' picks the GL closing date used in messages and checks the gl_postpayment right. Finally it
	''' calls spGLPostPayment and logs a Post event on success.
	''' </summary>
	Public Sub postPayment(ByVal paymentKey As Long, ByVal glcompanyKey As Long, ByVal checkNumber As String, ByVal vendorID As String)
		Dim myFunctions As New GALTEVIO.Framework.Functions
		Dim myDBSession As New GALTEVIO.Framework.DBSession

		myDBSession.Load("user", userKey)


		d.RemoveParameters()

		d.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey)

		Dim brokenArray As DataView = d.ExecuteDataView("spGLValidatePostPayment")

		' Each returned row is an unposted vendor invoice applied to a credit card charge; their
		' numbers are joined with <br> into one error, and posting stops.
		If Not brokenArray Is Nothing Then
			If brokenArray.Count > 0 Then
				Dim invoices As String = "The following vendor invoices applied to a credit card charge are not posted: "
				For Each row As DataRowView In brokenArray
					invoices += "<br>" & u.OverrideNull(row("InvoiceNumber"), "")
				Next
				invoices += "<br>They must first be posted before posting the payment"
				appendError(invoices)
				Exit Sub
			End If
		End If

		Dim dr As DataRow
		Dim glClosedDate As String

		' With per-company closing dates on and a GL company given, the date comes from that GL
		' company's row; otherwise the session's single closing date is used. The date serves only
		' to build the error text.
		If myDBSession.Session("MultiCompanyClosingDate") = 1 And glcompanyKey > 0 Then
			dr = myFunctions.GetGLCompanyRow(glcompanyKey)
			glClosedDate = u.OverrideNull(dr("GLCloseDate"), "")
		Else
			glClosedDate = myDBSession.Session("GL_GLClosedDate")
		End If
		If myDBSession.Right("gl_postpayment") Then

			d.RemoveParameters()

			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)

			d.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey)

			d.ExecNonQuery("spGLPostPayment")

			If d.ReturnValue < 0 Then

				' GetPostingErrorMessage turns the negative code into text, with the closing date
				' shown in the user's culture.
				appendError(myFunctions.GetPostingErrorMessage("PAYMENT", d.ReturnValue, u.ToLocalDate(glClosedDate, myDBSession.Culture)))

			Else

				myFunctions.LogEvent(myDBSession, "Payment", paymentKey, "Post", 0, "Payment " & checkNumber & " was posted", checkNumber, vendorID, 0)

			End If

		Else

			appendError("You do not have rights to post payments")

		End If

	End Sub

	''' <summary>
	''' Unposts a payment through spGLUnPostPayment and logs an Unposted event on success. The
	''' closing date is looked up after the call, only for the -1 message, by the same per-company
	''' rule as postPayment.
	''' </summary>
	Public Function unpostPayment(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		Dim paymentKey As Long
		Dim checkNumber As String
		Dim vendorID As String
		Dim glCompanyKey As Long

		If Not initRequest(request, True) Then Return response

		paymentKey = u.OverrideBlank(parms("PaymentKey"), 0)
		checkNumber = u.OverrideBlank(parms("CheckNumber"))
		vendorID = u.OverrideBlank(parms("VendorID"))
		glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), 0)
		d.RemoveParameters()

		d.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey)
		d.AddParameter("@UserKey", userKey)

		d.ExecNonQuery("spGLUnPostPayment")

		Dim myFunctions As New GALTEVIO.Framework.Functions
		Dim myDBSession As New GALTEVIO.Framework.DBSession
		Dim dr As DataRow
		Dim glClosedDate As String

		myDBSession.Load("user", userKey)
		If myDBSession.Session("MultiCompanyClosingDate") = 1 And glCompanyKey > 0 Then
			dr = myFunctions.GetGLCompanyRow(glCompanyKey)
			glClosedDate = u.OverrideNull(dr("GLCloseDate"), "")
		Else
			glClosedDate = myDBSession.Session("GL_GLClosedDate")
		End If
		' Codes: -1 payment date before closing, -2 the void must be deleted first, -3 already
		' cleared, -4 applied as a prepayment; other negative values produce no message.
		If d.ReturnValue < 0 Then

			Select Case d.ReturnValue
				Case -1
					appendError("This payment can not be unposted because its payment date is before the GL closing date of " & u.ToLocalDate(glClosedDate, myDBSession.Culture))

				Case -2
					appendError("You must first delete the voided transaction before unposting this payment")

				Case -3
					appendError("This payment has already been cleared in the ledger. You must open the reconciliation before unposting it")

				Case -4
					appendError("This payment cannot be unposted because it has been applied as a prepayment")

				Case Else

			End Select

		Else
			myFunctions.LogEvent(myDBSession, "Payment", paymentKey, "Unposted", 0, "Payment " & checkNumber & " was unposted", checkNumber, vendorID, 0)

		End If
		Return setResponse()

	End Function

	''' <summary>
	''' Voids a payment dated today through sptPaymentVoid. The response key is the procedure's
	''' result, negative on failure, while the log entry uses the key of the payment that was
	''' voided.
	''' </summary>
	Public Function voidPayment(ByVal request) As Object

		If Not initRequest(request, True) Then Return response

		Dim paymentKey As Long = -9999
		Dim paymentKey2 As Long
		Dim checkNumber, vendorID As String
		Dim glcompanyKey As Long

		paymentKey2 = u.OverrideBlank(parms("PaymentKey"), 0)
		checkNumber = u.OverrideBlank(parms("CheckNumber"))
		vendorID = u.OverrideBlank(parms("VendorID"))

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		d.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey2)
		' The void date is today's date as a short date string in the server's current culture.
		d.AddParameter("@VoidDate", SqlDbType.SmallDateTime, Now.ToShortDateString)
		d.ExecNonQuery("sptPaymentVoid")

		Dim myFunctions As New GALTEVIO.Framework.Functions
		Dim myDBSession As New GALTEVIO.Framework.DBSession
		Dim dr As DataRow
		Dim glcloseDate As String

		myDBSession.Load("user", userKey)
		glcompanyKey = u.OverrideBlank(parms("GLCompanyKey"), 0)
		If myDBSession.Session("MultiCompanyClosingDate") = 1 And glcompanyKey > 0 Then
			dr = myFunctions.GetGLCompanyRow(glcompanyKey)
			glcloseDate = u.OverrideNull(dr("GLCloseDate"), "")
		Else
			glcloseDate = myDBSession.Session("GL_GLClosedDate")
		End If
		' The result is read after the closing date lookup. -99 is a general failure, -2 means a
		' payment with the check number plus VOID already exists, and -1 means today is before the
		' closing date.
		paymentKey = d.ReturnValue
		If paymentKey < 0 Then
			Select Case d.ReturnValue
				Case -99
					appendError("The payment could not be voided")
				Case -2
					appendError("This vendor invoice can not be voided because a payment already exists with the ID of " & checkNumber & " VOID")
				Case -1
					appendError("This payment can not be voided because the void date (today) is before the GL closing date of " & u.ToLocalDate(glcloseDate, myDBSession.Culture))
				Case Else

			End Select

		Else

			myFunctions.LogEvent(myDBSession, "Payment", paymentKey2, "Void", 0, "Payment " & checkNumber & " was voided", checkNumber, vendorID, 0)

		End If

		response("key") = paymentKey



		Return setResponse()

	End Function


	''' <summary>
	''' Builds a positive pay flat file for the selected payments and returns a download link to it.
	''' The query joins each payment to its vendor and cash account for the bank details. The layout
	''' object writes the file in the format chosen by FlatFileKey.
	''' </summary>
	Public Function createPositivePayFile(ByVal request) As Object

		Dim paymentKeys As Array
		Dim flatFileKey As Long
		Dim layout As GALTEVIO.Modules.Admin.GLPositivePayLayout
		Dim filePath As String
		If Not initRequest(request, True) Then Return response

		paymentKeys = u.OverrideBlank(parms("PaymentKeys")).Split(",")
		flatFileKey = parms("FlatFileKey")
		layout = New GALTEVIO.Modules.Admin.GLPositivePayLayout(response)

		' VoidedPayment is 1 when a payment's VoidPaymentKey equals its own key, and ordering by
		' it puts those rows after the others; PayToName becomes the vendor's DBA when
		' UseDBAForPayment is 1.
		Dim sSQL As String = "SELECT p.PaymentKey, p.CompanyKey, p.CashAccountKey, p.ClassKey, p.PaymentDate, p.PostingDate," &
		" p.CheckNumber, p.CheckNumberTemp, p.VendorKey, p.AddressKey, p.PayToAddress1, p.PayToAddress2, p.PayToAddress3," &
		" p.PayToAddress4, p.PayToAddress5, p.Memo, p.PaymentAmount, p.Posted, p.VoidPaymentKey, p.UnappliedPaymentAccountKey," &
		" p.GLCompanyKey, p.OpeningTransaction, p.RecurringParentKey, gla.BankAccountNumber, gla.BankRoutingNumber, gla.AccountNumber," &
		" gla.AccountName, c.VendorID, c.CompanyName As VendorName, CASE ISNULL(VoidPaymentKey, 0) When PaymentKey Then 1 Else 0 End As [VoidedPayment]," &
		" CASE c.UseDBAForPayment WHEN 1 THEN c.DBA ELSE p.PayToName END AS PayToName" &
		" FROM tPayment p (nolock)" &
		" INNER JOIN tCompany c (nolock) ON p.VendorKey = c.CompanyKey" &
		" INNER JOIN tGLAccount gla (nolock) ON p.CashAccountKey = gla.GLAccountKey" &
		" WHERE PaymentKey In ("

		' An empty selection is reported here; the SQL is still assembled but never run.
		If u.OverrideBlank(parms("PaymentKeys"), "") = "" Then
			appendError("No payments have been selected")
		End If
		For paymentCount = 0 To paymentKeys.Length - 1
			' Each piece goes through Val and CLng, so only a number reaches the SQL: the pieces
			' 12, 15 and x become 12, 15, 0. The last piece closes the IN list and adds the ORDER
			' BY.
			sSQL = sSQL & CLng(Val(paymentKeys(paymentCount))).ToString
			If paymentCount < paymentKeys.Length - 1 Then
				sSQL = sSQL & ", "
			Else
				sSQL = sSQL & ") ORDER BY VoidedPayment"
			End If

		Next
		If Not errorsExist Then
			Dim myReportRunManager As New GALTEVIO.Reports.Framework.ReportRunManager
			Dim myDBSession As New GALTEVIO.Framework.DBSession
			myDBSession.Load("user", userKey)
			Dim culture As Integer = myDBSession.Culture
			Dim timeZone As Long = myDBSession.TimeZoneIndex
			' The report run manager is set up with the user's culture and time zone before
			' createFlatFile receives it.
			myReportRunManager.initReport(companyKey, userKey, culture, timeZone, False, "", 0, False)
			d.RemoveParameters()
			dt = d.ExecuteDataTable(CommandType.Text, sSQL)
			filePath = layout.createFlatFile(flatFileKey, dt, myReportRunManager)

		End If

		If Not errorsExist Then
			' Backslashes in the returned file path are turned into forward slashes for the
			' download link.
			response("fileQS") = u.BuildLink("reports/report_download.aspx", "ReportFileName=" & "../report_files/" & Replace(filePath, "\", "/"))
		End If
		Return setResponse()

	End Function


	''' <summary>
	''' Prepares one import row. The ROW scope is the payment header: GL company, vendor, currency,
	''' cash account and class are resolved to keys, and field lengths, numbers and dates are
	''' checked. Other scopes are detail lines, resolved against the GL company the header branch
	''' copies onto them. Returns True when the row has no errors.
	''' </summary>
	Public Overloads Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport
		Dim cValidation As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions
		Dim targetGLCompanyKey, glCompanyKey As Long
		glCompanyKey = 0
		targetGLCompanyKey = 0
		Dim glCompanyRestrict As Boolean
		Dim vendorKey As Long = 0
		Dim currencyID As String = ""
		With validation
			glCompanyRestrict = .s.RestrictToGLCompany
			If .fieldScope = Validation.ValidationFieldScope.ROW Then

				'Get GlCompanyKey
				If glCompanyRestrict Then
					' With GL company restriction on, the GL company must be one the user may use,
					' and the vendor lookup below is restricted to it as well.
					glCompanyKey = cValidation.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
				Else
					glCompanyKey = cValidation.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
				End If
				.setEntityKey("GLCompanyKey", glCompanyKey)

				If glCompanyRestrict And glCompanyKey > 0 Then
					vendorKey = cValidation.ValidVendorRestrict(.s.CompanyKey, .getFieldValue("VendorKey"), 0, , glCompanyKey, .userKey)
				Else
					vendorKey = cValidation.ValidVendor(.s.CompanyKey, .getFieldValue("VendorKey"), , )
				End If
				.setEntityKey("VendorKey", vendorKey)
				' Copying the vendor key to every detail row lets the detail branch look up
				' vouchers by VendorKey.
				.setValueOnEveryDetailRow("VendorKey", vendorKey)

				' The currency is checked only with multi-currency on. -1 means an invalid
				' currency, -2 resets the currency to blank and the rate to 1, and -3 means there
				' is no bank account in that currency. A blank currency just sets the rate to 1.
				If .s.Session("MultiCurrency") = 1 Then
					currencyID = UCase(.getFieldValue("CurrencyID"))
					If currencyID.Length > 0 Then
						Select Case cValidation.validCurrency(.companyKey, currencyID)
							Case -1
								.addRowError("Invalid currency")
							Case -2
								.setFieldValue("CurrencyID", "")
								.setFieldValue("ExchangeRate", 1)
							Case -3
								.addRowError("You must have a bank account for this currency")

						End Select
					Else
						.setFieldValue("ExchangeRate", 1)
					End If
				End If
				' A missing rate reads as 1.0, and a zero or negative rate is replaced by 1, so
				' the header never carries a rate of 0 or less.
				If .getFieldValue("ExchangeRate", 1.0) <= 0 Then .setFieldValue("ExchangeRate", 1)

				.validLength("CheckNumber", 50)
				.validNumber("PaymentAmount")
				.validDate("PaymentDate")
				.validDate("PostingDate")
				.setEntityKey("CashAccountKey", cValidation.ValidGLAccount(.s.CompanyKey, .getFieldValue("CashAccountKey"), , False, , .userKey, glCompanyKey))
				.setEntityKey("ClassKey", cValidation.ValidClassID(.s.CompanyKey, .getFieldValue("ClassKey")))
				.validLength("PayToName", 300)
				.validLength("PayToAddress1", 300)
				.validLength("PayToAddress2", 300)
				.validLength("PayToAddress3", 300)
				.validLength("PayToAddress4", 300)
				.validLength("PayToAddress5", 300)
				.validBoolean("OpeningTransaction")
				.validLength("Memo", 500)
				.validBoolean("Posted")
				.setEntityKey("UnappliedPaymentAccountKey", cValidation.ValidGLAccount(.s.CompanyKey, .getFieldValue("UnappliedPaymentAccountKey"), , False, , .userKey, glCompanyKey))
				' Stored on each detail row so the detail branch below can read it with
				' getFieldValue.
				.setValueOnEveryDetailRow("GLCompanyKey", glCompanyKey)

			Else
				Dim voucherKey As Long
				' Detail row: a target GL company equal to the header's is stored as -1, and a
				' positive target replaces the header's GL company for the office and GL account
				' lookups. Example: header 3 with target 3 gives -1 and the lookups use 3; target
				' 5 gives 5 and the lookups use 5.
				glCompanyKey = .getFieldValue("GLCompanyKey", 0)
				targetGLCompanyKey = cValidation.ValidGLCompany(.companyKey, .getFieldValue("TargetGLCompanyKey"))
				If targetGLCompanyKey = glCompanyKey Then targetGLCompanyKey = -1
				If targetGLCompanyKey > 0 Then glCompanyKey = targetGLCompanyKey
				.setEntityKey("TargetGLCompanyKey", targetGLCompanyKey)
				If glCompanyRestrict And glCompanyKey > 0 Then
					.setEntityKey("OfficeKey", cValidation.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), , glCompanyKey))
				Else
					.setEntityKey("OfficeKey", cValidation.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
				End If
				.setEntityKey("GLAccountKey", cValidation.ValidGLAccount(.s.CompanyKey, .getFieldValue("GLAccountKey"), , False, , .userKey, glCompanyKey))

				.validLength("VoucherKey2", 100)
				.validNumber("VoucherKey")
				' The voucher is tried first by the numeric VoucherKey. If that returns a negative
				' result, it is tried by the text in VoucherKey2, and the result is then recorded
				' against the VoucherKey2 field.
				voucherKey = cValidation.ValidVoucher(.s.CompanyKey, .getFieldValue("VendorKey", 0), .getFieldValue("VoucherKey", 0))
				If voucherKey < 0 Then
					voucherKey = cValidation.ValidVoucher(.s.CompanyKey, .getFieldValue("VendorKey", 0), .getFieldValue("VoucherKey2"))
					.setEntityKey("VoucherKey", voucherKey, , "VoucherKey2")
				Else
					.setEntityKey("VoucherKey", voucherKey)
				End If

				.validLength("Description", 500)
				.validNumber("Quantity")
				.validNumber("UnitAmount")
				.validNumber("DiscAmount")
				.validNumber("Amount")
				.setEntityKey("DepartmentKey", cValidation.ValidDepartment(.s.CompanyKey, .getFieldValue("DepartmentKey")))
				.validNumber("Exclude1099")
				.setEntityKey("SalesTaxKey", cValidation.ValidSalesTax(.s.CompanyKey, .getFieldValue("SalesTaxKey")))
				.setEntityKey("ClassKey", cValidation.ValidClassID(.s.CompanyKey, .getFieldValue("ClassKey")))
			End If

			Return Not validation.rowErrorsExist

		End With
	End Function

	''' <summary>
	''' Required-field check for each import row. Header rows need vendor, amount and both dates,
	''' plus class and GL company when the company settings require them. Detail rows need office,
	''' department and class only when the settings require them.
	''' </summary>
	Public Overloads Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData
		With validation
			If .fieldScope = Validation.ValidationFieldScope.ROW Then

				.required("VendorKey")
				.required("PaymentAmount")
				.required("PaymentDate")
				.required("PostingDate")
				If .s.RequireClasses Then .required("ClassKey")
				If .s.RequireGLCompanies Then .required("GLCompanyKey")
			Else
				If .s.RequireOffices Then .required("OfficeKey")
				If .s.RequireDepartments Then .required("DepartmentKey")
				If .s.RequireClasses Then .required("ClassKey")

			End If
			Return Not validation.rowErrorsExist
		End With
	End Function

	''' <summary>
	''' Builds and runs SQL for vendor invoices with Status 4 that are not on hold, not credit card
	''' charges and have a non-zero open amount. The rows are filtered by the request options and
	''' sorted by up to three chosen fields.
	''' </summary>
	Public Function getSelectList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		Dim vendorKey As Long
		Dim companyTypeKey As Long
		Dim classKey As Long
		Dim glCompanyKey As Long
		Dim billedToClient As Long
		Dim paidByClient As Long
		Dim postedOnly As Long
		Dim CCAccepted As Long
		Dim VCardAccepted As Long
		Dim dueByDate As Date
		Dim filterCCAccountKey As Long
		Dim restrictToGLCompany As Integer
		Dim sSQL As String
		Dim sWhere As String = ""
		Dim paymentDate As Date
		Dim items As DataView
		Dim item As DataRowView
		Dim tempError As Boolean
		Dim queue As New Hashtable()

		tempError = False

		If Not initRequest(request, True) Then Return response

		vendorKey = u.OverrideBlank(parms("VendorKey"), 0)
		companyTypeKey = u.OverrideBlank(parms("CompanyTypeKey"), 0)
		classKey = u.OverrideBlank(parms("ClassKey"), 0)
		glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), 0)
		billedToClient = u.OverrideBlank(parms("BilledToClient"), 0)
		paidByClient = u.OverrideBlank(parms("PaidByClient"), 0)
		postedOnly = u.OverrideBlank(parms("PostedOnly"), 0)
		CCAccepted = u.OverrideBlank(parms("CCAccepted"), 0)
		VCardAccepted = u.OverrideBlank(parms("VCardAccepted"), 0)
		filterCCAccountKey = u.OverrideBlank(parms("FilterCCAccountKey"), 0)
		If u.OverrideBlank(parms("DueByDate"), "") <> "" Then dueByDate = parms("DueByDate")
		restrictToGLCompany = u.OverrideBlank(parms("RestrictToGLCompany"), 0)
		' PaymentDate defaults to today and drives the discount column: a discount applies only
		' while InvoiceDate plus TermsDays is later than this date.
		paymentDate = u.OverrideNull(parms("PaymentDate"), Me.Today)
		Dim orderBy1 As String = u.OverrideBlank(parms("OrderBy1"), 0)
		Dim orderBy2 As String = u.OverrideBlank(parms("OrderBy2"), 0)
		Dim orderBy3 As String = u.OverrideBlank(parms("OrderBy3"), 0)
		Dim multiCurrency As Integer = u.OverrideBlank(parms("MultiCurrency"), 0)
		Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")
		Dim clientKey As Long = u.OverrideBlank(parms("ClientKey"), 0)

		Dim startDate As String = u.OverrideBlank(parms("PostingStartDate"), "")
		Dim endDate As String = u.OverrideBlank(parms("PostingEndDate"), "")
		' These two dates stand for no bound, so a range sent with them adds no posting date
		' filter.
		If startDate = "01/02/1900" Then startDate = ""
		If endDate = "01/01/2079" Then endDate = ""

		If Not tempError Then

			sSQL = "Select distinct vv.VoucherKey, vv.VendorName, vv.VendorID, vv.VoucherID, vv.ClassName, vv.ClassID" & ControlChars.CrLf
			sSQL &= ", vv.InvoiceNumber, vv.InvoiceDate, vv.DiscountDate, vv.DueDate" & ControlChars.CrLf
			sSQL &= ", vv.ClientName, vv.ClientID" & ControlChars.CrLf
			sSQL &= ", vv.GLCompanyName, vv.GLCompanyID, vv.CurrencyID, ct.CompanyTypeName " & ControlChars.CrLf
			' OpenAmount is VoucherTotal minus AmountPaid, with nulls counted as 0.
			sSQL &= ", isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0) as OpenAmount" & ControlChars.CrLf
			' Example: total 1000, TermsPercent 2, TermsDays 10, InvoiceDate on the 1st and
			' payment date on the 5th. The 11th is later than the 5th, so DiscountAmount is
			' ROUND(1000 * 0.02, 2) = 20.00; with payment on the 12th it is 0.
			sSQL &= ", CASE WHEN DATEADD(dd, ISNULL(vv.TermsDays, 0), vv.InvoiceDate) > '" & paymentDate & "' then" & ControlChars.CrLf
			sSQL &= " ROUND(ISNULL(vv.VoucherTotal, 0) * (ISNULL(vv.TermsPercent, 0) / 100.0), 2) " & ControlChars.CrLf
			sSQL &= " else 0 end as DiscountAmount" & ControlChars.CrLf

			' PaidByClient is 1 when any line of the voucher has DatePaidByClient. BilledToClient
			' is 1 when any line has an InvoiceLineKey, directly or through its purchase order
			' line.
			sSQL &= ", CASE WHEN (" & ControlChars.CrLf
			sSQL &= "        SELECT COUNT(*) FROM tVoucherDetail vd (nolock) " & ControlChars.CrLf
			sSQL &= "        WHERE vd.VoucherKey = vv.VoucherKey AND vv.Status = 4 AND vd.DatePaidByClient IS NOT NULL " & ControlChars.CrLf
			sSQL &= ") > 0 THEN 1 ELSE 0 END AS PaidByClient " & ControlChars.CrLf

			sSQL &= ", CASE WHEN (" & ControlChars.CrLf
			sSQL &= "    (" & ControlChars.CrLf
			sSQL &= "    SELECT COUNT(*) FROM tVoucherDetail vd (nolock) " & ControlChars.CrLf
			sSQL &= "    WHERE vd.VoucherKey = vv.VoucherKey AND vv.Status = 4 AND vd.InvoiceLineKey IS NOT NULL " & ControlChars.CrLf
			sSQL &= "    )" & ControlChars.CrLf
			sSQL &= "    + " & ControlChars.CrLf
			sSQL &= "    (" & ControlChars.CrLf
			sSQL &= "    SELECT COUNT(*) FROM tVoucherDetail vd (nolock) " & ControlChars.CrLf
			sSQL &= "         inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderDetailKey  =vd.PurchaseOrderDetailKey " & ControlChars.CrLf
			sSQL &= "    WHERE vd.VoucherKey = vv.VoucherKey AND vv.Status = 4 AND pod.InvoiceLineKey IS NOT NULL" & ControlChars.CrLf
			sSQL &= "    )" & ControlChars.CrLf
			sSQL &= ") > 0 THEN 1 ELSE 0 END AS BilledToClient " & ControlChars.CrLf

			sSQL &= " from vVoucher vv" & ControlChars.CrLf
			' The left join to tUserGLCompanyAccess narrows rows only when RestrictToGLCompany
			' adds the UserKey test; no gla column is selected, so distinct collapses the repeated
			' rows the join can produce.
			sSQL &= " left outer join tUserGLCompanyAccess gla (nolock) on vv.GLCompanyKey = gla.GLCompanyKey" & ControlChars.CrLf
			sSQL &= " left outer join tCompany c (nolock) on vv.VendorKey = c.CompanyKey" & ControlChars.CrLf
			sSQL &= " LEFT JOIN tCompanyType ct (nolock) ON vv.CompanyTypeKey = ct.CompanyTypeKey" & ControlChars.CrLf

			sSQL &= " Where vv.CompanyKey = " & companyKey & ControlChars.CrLf
			sSQL &= " and ISNULL(vv.OnHold,0) = 0 " & ControlChars.CrLf
			sSQL &= " and (isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0)) <> 0" & ControlChars.CrLf
			sSQL &= " and vv.Status = 4 and vv.CreditCard = 0" & ControlChars.CrLf
			If restrictToGLCompany = 1 Then sSQL &= " AND gla.UserKey = " & userKey.ToString & ControlChars.CrLf
			' A negative GLCompanyKey skips the GL company filter; 0 matches invoices with no GL
			' company, since nulls compare as 0.
			If glCompanyKey >= 0 Then sSQL &= " and ISNULL(vv.GLCompanyKey,0) = " & glCompanyKey & ControlChars.CrLf
			If vendorKey > 0 Then sSQL &= " and vv.VendorKey = " & vendorKey & ControlChars.CrLf
			If companyTypeKey > 0 Then sSQL &= " and vv.CompanyTypeKey = " & companyTypeKey & ControlChars.CrLf
			If dueByDate <> Date.MinValue Then sSQL &= " and vv.DueDate <= '" & dueByDate & "'" & ControlChars.CrLf
			If classKey > 0 Then sSQL &= " and vv.ClassKey = " & classKey & ControlChars.CrLf
			If postedOnly = 1 Then sSQL &= " and vv.Posted = 1 " & ControlChars.CrLf
			If CCAccepted = 1 Then sSQL &= " and c.CCAccepted = 1 " & ControlChars.CrLf
			If VCardAccepted = 1 Then sSQL &= " and c.VCardAccepted = 1 " & ControlChars.CrLf
			If filterCCAccountKey > 0 Then sSQL &= " and c.CCAccountKey = " & filterCCAccountKey & ControlChars.CrLf

			' When either client flag is set, an IN subquery over voucher lines is opened here.
			' The billed and paid conditions are added inside it, and it is closed by the third
			' If. With both flags set, a voucher needs one line that meets both conditions.
			If billedToClient = 1 Or paidByClient = 1 Then
				sSQL &= " and vv.VoucherKey in (select v.VoucherKey from tVoucher v (nolock)" & ControlChars.CrLf
				sSQL &= " inner join tVoucherDetail vd (nolock) on v.VoucherKey = vd.VoucherKey" & ControlChars.CrLf
				sSQL &= " left join tPurchaseOrderDetail pod (nolock) on vd.PurchaseOrderDetailKey = pod.PurchaseOrderDetailKey " & ControlChars.CrLf
				sSQL &= " where v.CompanyKey = " & companyKey & "  And v.Status = 4 " & ControlChars.CrLf
			End If
			If billedToClient = 1 Then sSQL &= " and (ISNULL(vd.InvoiceLineKey,0) > 0  Or ISNULL(pod.InvoiceLineKey,0) > 0 ) " & ControlChars.CrLf
			If paidByClient = 1 Then sSQL &= " and vd.DatePaidByClient is not null " & ControlChars.CrLf
			If billedToClient = 1 Or paidByClient = 1 Then sSQL &= " ) " & ControlChars.CrLf

			If multiCurrency = 1 Then
				' Single quotes are doubled inside the currency text so it stays one SQL string
				' literal.
				sSQL &= " AND isnull(vv.CurrencyID, '') =  '" & Replace(currencyID, "'", "''") & "'"
			End If

			If clientKey > 0 Then sSQL &= " and ISNULL(vv.ProjectClientKey, 0) = '" & clientKey & "'" & ControlChars.CrLf

			If Len(startDate) > 0 Then sSQL &= " and vv.PostingDate >= '" & Replace(startDate, "'", "''") & "'" & ControlChars.CrLf
			If Len(endDate) > 0 Then sSQL &= " and vv.PostingDate <= '" & Replace(endDate, "'", "''") & "'" & ControlChars.CrLf

			' ORDER BY clause
			queue.Add("1", "vv.VendorName")
			queue.Add("2", "vv.VendorID")
			queue.Add("3", "vv.ClientName")
			queue.Add("4", "vv.ClientID")
			queue.Add("5", "vv.InvoiceNumber")
			queue.Add("6", "vv.InvoiceDate")
			queue.Add("7", "vv.DueDate")
			queue.Add("8", "OpenAmount")
			queue.Add("9", "CompanyTypeName")
			' Sort keys arrive as the strings 1 to 9 and are mapped to columns through queue. The
			' first must be a known key. The second and third are skipped when 0, must be known
			' otherwise, and are rejected when their column is already in the ORDER BY text.
			' Example: 1, 7, 0 gives ORDER BY vv.VendorName, vv.DueDate.
			If queue.ContainsKey(orderBy1) Then
				sWhere = " ORDER BY " & queue(orderBy1)
			Else
				appendError("The 1st 'Order By' sort selection is not a recognized field.")
			End If
			If Not orderBy2 = 0 Then
				If queue.ContainsKey(orderBy2) Then
					If Not sWhere.Contains(queue(orderBy2)) Then
						sWhere &= ", " & queue(orderBy2)
					Else
						appendError("The 2nd 'Order By' sort field is already being used.")
					End If
				Else
					appendError("The 2nd 'Order By' sort selection is not a recognized field.")
				End If
			End If
			If Not orderBy3 = 0 Then
				If queue.ContainsKey(orderBy3) Then
					If Not sWhere.Contains(queue(orderBy3)) Then
						sWhere &= ", " & queue(orderBy3)
					Else
						appendError("The 3rd 'Order By' sort field is already being used.")
					End If
				Else
					appendError("The 3rd 'Order By' sort selection is not a recognized field.")
				End If
			End If

			' Any option error returns without running the query.
			If errorsExist Then
				Return setResponse()
			Else
				d.RemoveParameters()
				addTable(d.ExecuteDataTable(CommandType.Text, sSQL & sWhere), "table")
				Return setResponse()
			End If

		End If

	End Function

	''' <summary>
	''' Returns the cash account's balance as of the payment date under cashBalance. The balance is
	''' the sum of Debit minus Credit over the account's transactions up to and including that date,
	''' or 0 when there are none.
	''' </summary>
	Public Function getAccountCashBalance(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim balance As Double

		Dim dr As DataRow

		Dim restrictToGLCompany As Integer = u.OverrideBlank(parms("RestrictToGLCompany"), 0)
		Dim sql = (" select ISNULL(SUM(Debit - Credit), 0) AS CashBalance ")
		sql &= " from tTransaction (nolock) "
		sql &= " where CompanyKey = " & companyKey
		' A negative GLCompanyKey means all GL companies; otherwise only that one, with null
		' counted as 0.
		If Not u.OverrideBlank(parms("GLCompanyKey"), 0) < 0 Then sql &= " and isnull(GLCompanyKey, 0) = " & u.OverrideBlank(parms("GLCompanyKey"), 0)
		If restrictToGLCompany = 1 Then sql &= " and isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & " ) "
		' Val and CLng reduce the account key to a number before it enters the SQL; the payment
		' date is converted with CDate and written as a short date.
		sql &= " and GLAccountKey = " & CLng(Val(u.OverrideBlank(parms("CashAccountKey"), 0))).ToString
		sql &= " and TransactionDate <= '" & CDate(parms("PaymentDate")).ToShortDateString & "'"

		dr = d.ExecuteDataRow(CommandType.Text, sql)
		If d.Populated Then
			balance = dr("CashBalance")
			data("cashBalance") = u.OverrideNull(dr("CashBalance"), 0, 2)
		End If

		Return setResponse()

	End Function

	''' <summary>
	''' Creates payments from a list of selected vouchers. The selection is loaded into a temp table
	''' on a connection kept open, and one procedure turns it into payments.
	''' sptPaymentProcessSelection handles vendor invoices. sptPaymentProcessSelectionCC handles
	''' credit card charges; it also takes a total, a finance charge and account, and returns the
	''' new keys.
	''' </summary>
	Public Function createPayments(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim myDBSession As New Framework.DBSession
		myDBSession.Load("user", userKey)
		Dim list As Array, options As ASObject
		list = parms("list")
		options = parms("options")
		Dim CashAccountKey As Long
		Dim VendorKey As Long
		Dim FinanceAccountKey As Long
		Dim FinanceCharge As Double
		Dim TotalAmountToPay As Double
		Dim PaymentDate As Date
		Dim ClassKey As Long
		Dim requireClasses As Long
		Dim functions As New GALTEVIO.Framework.Functions()
		requireClasses = u.OverrideNull(functions.GetPreference(companyKey, "RequireClasses"), 0)
		Dim newPaymentKeys As String = ""
		CashAccountKey = u.OverrideBlank(options("CashAccountKey"), 0)
		VendorKey = u.OverrideBlank(options("VendorKey"), 0)
		FinanceAccountKey = u.OverrideBlank(options("FinanceAccountKey"), 0)
		FinanceCharge = u.OverrideBlank(options("FinanceCharge"), 0, "", 2)
		TotalAmountToPay = u.OverrideBlank(options("TotalAmountToPay"), 0, "", 2)
		PaymentDate = u.OverrideBlank(options("PaymentDate"), "")
		ClassKey = u.OverrideBlank(options("ClassKey"), 0)
		' When the company requires classes, the request must carry a ClassKey; the check runs
		' before any database work.
		If requireClasses = 1 And ClassKey = 0 Then
			appendError("A Class is required", "row", "")
			Return setResponse()

		End If
		d.AutoCloseConnection = False
		d.RemoveParameters()
		' A # temp table exists only for its SQL Server session, which is why AutoCloseConnection
		' is turned off first: the inserts and the procedure must run on the same connection to
		' see the table.
		d.ExecNonQuery(CommandType.Text, "create table #tVoucherSelect (VoucherKey int, GLCompanyKey int null, VendorKey int NULL, OnePaymentPerVoucher int NULL, Amount money, Discount money)", True)
		Dim error_message As String = ""
		Dim VoucherKey As Long
		Dim OpenAmount As Double
		Dim DiscountAmount As Double

		Dim item As Object
		For Each item In list
			VoucherKey = u.OverrideBlank(item("VoucherKey"), 0)
			OpenAmount = u.OverrideBlank(item("OpenAmount"), 0, "", 2)
			DiscountAmount = u.OverrideBlank(item("DiscountAmount"), 0, "", 2)

			' Adds one row per selected voucher with its open amount and discount; the amounts
			' pass through u.SQLNumber before being placed in the SQL text.
			d.ExecNonQuery(CommandType.Text, "insert #tVoucherSelect (VoucherKey,Amount,Discount) values (" & VoucherKey & ", " & u.SQLNumber(OpenAmount) & "," & u.SQLNumber(DiscountAmount) & ")", True)
		Next
		' A PayCreditCard of 0, or none sent, takes the vendor invoice path; that path returns no
		' payment keys here, so no Insert events are logged for it.
		If u.OverrideBlank(parms("PayCreditCard"), 0) = 0 Then
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@CashAccountKey", SqlDbType.Int, CashAccountKey)
			d.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, PaymentDate)
			d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(ClassKey, 0))
			d.ExecNonQuery("sptPaymentProcessSelection")
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						appendError("You can not create checks prior to the GL Closing Date")
					Case -2
						appendError("When posting to the GL all checks must have GL accounts at the header and line level. There are invoices with no AP account specified")
					Case -3 ' payment application errors -- this should never happen. Currently prevented in the form function.
						appendError("You cannot apply more that the total amount of the invoice")

					Case -4 ' attempting to create a negative check
						appendError("One or more payments failed. You can not create a check for a negative amount")
					Case -5 ' currency mismatch
						appendError("The currency on the bank account must match the currency on the vendor invoices")

					Case Else ' unexpected error
						appendError("A payment could not be created " & d.ReturnValue)
				End Select
			End If
		Else
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@VendorKey", SqlDbType.Int, VendorKey)
			d.AddParameter("@CashAccountKey", SqlDbType.Int, CashAccountKey)
			d.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, PaymentDate)
			d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(ClassKey, 0))

			d.AddParameterDec("@TotalAmount", TotalAmountToPay)
			d.AddParameterDec("@FinanceAmount", FinanceCharge)
			d.AddParameter("@FinanceAccountKey", SqlDbType.Int, FinanceAccountKey)
			' @NewPaymentKeys is an output of up to 500 characters holding the created keys
			' separated by |.
			d.AddParameter("@NewPaymentKeys", SqlDbType.VarChar, ParameterDirection.Output, 500)
			d.ExecNonQuery("sptPaymentProcessSelectionCC")
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						appendError("You can not create checks prior to the GL Closing Date")
					Case -2
						appendError("When posting to the GL all checks must have GL accounts at the header and line level. There are invoices with no AP account specified")
					Case -3 ' payment application errors -- this should never happen. Currently prevented in the form function.
						appendError("You cannot apply more that the total amount of the invoice")
					Case -4
						appendError("The payment failed. You can not create a check for a 0 amount")
					Case -5
						appendError("The payment failed. The check amount is incorrect")
					Case -6 ' currency mismatch
						appendError("The currency on the bank account must match the currency on the credit card charges")

					Case Else ' unexpected error
						appendError("The payment could not be created " & d.ReturnValue)
				End Select
			Else
				newPaymentKeys = u.OverrideNull(d.GetParameterValue("@NewPaymentKeys"), "")
			End If
		End If
		d.CloseConnection()
		' Example: 101|102 becomes 101,102. The two payments are read back with their vendor IDs,
		' and each gets an Insert event that names its check number when it has one.
		If newPaymentKeys.Length > 0 Then
			Dim paymentKey As Long
			Dim sql As String = ""
			newPaymentKeys = newPaymentKeys.Replace("|", ",")
			sql = "select c.VendorID, p.* from tPayment p (nolock) "
			sql &= " inner join tCompany c (nolock) on p.VendorKey = c.CompanyKey "
			sql &= " where p.PaymentKey in (" & newPaymentKeys & ")"
			d.RemoveParameters()

			Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
			For Each row As DataRowView In dv
				paymentKey = u.OverrideNull(row("PaymentKey"))
				error_message = "Payment was generated on Pay Credit Cards page"
				If Not u.OverrideBlank(row("CheckNumber"), "") = "" Then
					error_message = "Payment " & row("CheckNumber") & " was generated on Pay Credit Cards page"
				End If
				functions.LogEvent(myDBSession, "Payment", paymentKey, "Insert", 0, error_message, u.OverrideBlank(row("CheckNumber"), ""), u.OverrideBlank(row("VendorID"), ""), 0)

			Next
		End If

		data("NewPaymentKeys") = newPaymentKeys
		Return setResponse()

	End Function

	''' <summary>
	''' Lists one vendor's open credit card charges: CreditCard 1, Status 4, not on hold, with a
	''' non-zero open amount. They can be limited to a GL company and an invoice date range and are
	''' ordered by AP account and invoice date. OrigOpenAmount and ASC_Selected 0 are extra columns
	''' returned with every row.
	''' </summary>
	Public Function getCreditCardSelectList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		Dim VendorKey As Long
		Dim GLCompanyKey As Long
		Dim StartDate As String
		Dim EndDate As String
		Dim RestrictToGLCompany As Integer
		Dim sSQL As String
		Dim items As DataView
		Dim item As DataRowView
		Dim tempError As Boolean
		tempError = False

		If Not initRequest(request, True) Then Return response

		VendorKey = u.OverrideBlank(parms("VendorKey"), 0)
		GLCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), 0)
		StartDate = u.OverrideBlank(parms("StartDate"), "")
		EndDate = u.OverrideBlank(parms("EndDate"), "")
		RestrictToGLCompany = u.OverrideBlank(parms("RestrictToGLCompany"), 0)


		' The same sentinel dates as in getSelectList stand for no bound.
		If StartDate = "01/02/1900" Then StartDate = ""
		If EndDate = "01/01/2079" Then EndDate = ""
		If Not tempError Then

			sSQL = "Select distinct vv.VoucherKey, vv.GLCompanyKey "
			sSQL &= ", vv.APAccountFullName, vv.APAccountName, vv.APAccountNumber "
			sSQL &= ", vv.BoughtByName "
			sSQL &= ", vv.GLCompanyName, vv.GLCompanyID "
			sSQL &= ", vv.BoughtFrom "
			sSQL &= ", vv.InvoiceNumber, vv.PostingDate, vv.Posted, vv.InvoiceDate, vv.DueDate "
			sSQL &= ", vv.GLCompanyName, vv.GLCompanyID "

			sSQL &= ", vv.CurrencyID, vv.VoucherTotal , vv.OpenAmount "
			sSQL &= ", vv.DiscountAmount "
			sSQL &= ", vv.OpenAmount as OrigOpenAmount, 0 as ASC_Selected "

			sSQL &= " from vVoucher vv "
			sSQL &= " left outer join tUserGLCompanyAccess gla (nolock) on vv.GLCompanyKey = gla.GLCompanyKey"
			sSQL &= " Where vv.CompanyKey = " & companyKey
			sSQL &= " and vv.VendorKey = " & VendorKey
			If GLCompanyKey >= 0 Then sSQL &= " and ISNULL(vv.GLCompanyKey,0) = " & GLCompanyKey

			sSQL &= " and ISNULL(vv.OnHold,0) = 0 and vv.OpenAmount <> 0 and vv.Status = 4 and vv.CreditCard = 1"
			If RestrictToGLCompany = 1 Then sSQL &= " AND gla.UserKey = " & userKey.ToString
			If Len(StartDate) > 0 Then sSQL &= " and InvoiceDate >= '" & Replace(StartDate, "'", "''") & "'"
			If Len(EndDate) > 0 Then sSQL &= " and InvoiceDate <= '" & Replace(EndDate, "'", "''") & "'"
			sSQL &= " ORDER BY APAccountFullName, InvoiceDate"

			d.RemoveParameters()
			addTable(d.ExecuteDataTable(CommandType.Text, sSQL), "table")
			Return setResponse()

		End If

	End Function

	''' <summary>
	''' Lists credit card charges that can be applied to an existing payment as prepayments. They
	''' must share the payment's vendor, GL company and currency and not already be on it. When a
	''' closing date is known, they must also be unposted or posted on or after that date.
	''' </summary>
	Public Function getCreditCardSelectListForPrepayment(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim PaymentKey As Long
		Dim StartDate As String
		Dim EndDate As String
		Dim RestrictToGLCompany As Integer
		Dim GLClosedDate As String
		Dim MultipleCompanyClosingDate As Integer
		Dim sSQL As String
		Dim items As DataView
		Dim item As DataRowView

		Dim tempError As Boolean

		tempError = False

		PaymentKey = u.OverrideBlank(parms("PaymentKey"), 0)
		StartDate = u.OverrideBlank(parms("StartDate"), "")
		EndDate = u.OverrideBlank(parms("EndDate"), "")
		RestrictToGLCompany = u.OverrideBlank(parms("RestrictToGLCompany"), 0)
		GLClosedDate = u.OverrideBlank(parms("GLClosedDate"), "")
		MultipleCompanyClosingDate = u.OverrideBlank(parms("MultipleCompanyClosingDate"), 0)

		Dim GLCompanyKey As Long
		Dim VendorKey As Long
		Dim CurrencyID As String = ""
		If StartDate = "01/02/1900" Then StartDate = ""
		If EndDate = "01/01/2079" Then EndDate = ""
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", PaymentKey)
		' Vendor, GL company and currency come from the payment row; if it is not found they stay
		' 0 and blank, and the query matches charges with those values.
		Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptPaymentGet")
		If d.Populated Then
			GLCompanyKey = u.OverrideNull(dr("GLCompanyKey"), 0)
			VendorKey = u.OverrideNull(dr("VendorKey"), 0)
			CurrencyID = u.OverrideNull(dr("CurrencyID"), "")
		End If

		' The closing date sent by the client is replaced by the GL company's own date when
		' per-company closing dates are on.
		If MultipleCompanyClosingDate = 1 And GLCompanyKey > 0 Then
			Dim myFunctions As New GALTEVIO.Framework.Functions()
			Dim drGLCompanies As DataRow = myFunctions.GetGLCompanyRow(GLCompanyKey)
			GLClosedDate = u.OverrideNull(drGLCompanies("GLCloseDate"), "")
		End If

		sSQL = "Select distinct vv.VoucherKey, vv.GLCompanyKey " & ControlChars.CrLf
		sSQL &= " , vv.APAccountFullName, vv.APAccountName, vv.APAccountNumber " & ControlChars.CrLf
		sSQL &= " , vv.BoughtByName "
		sSQL &= " , vv.GLCompanyName, vv.GLCompanyID " & ControlChars.CrLf
		sSQL &= " , vv.InvoiceNumber, vv.PostingDate, vv.Posted, vv.InvoiceDate, vv.DueDate " & ControlChars.CrLf
		sSQL &= " , vv.GLCompanyName, vv.GLCompanyID "
		sSQL &= " ,vv.CurrencyID,vv.VoucherTotal , vv.OpenAmount " & ControlChars.CrLf
		sSQL &= ", vv.OpenAmount as OrigOpenAmount, 0 as ASC_Selected " & ControlChars.CrLf

		sSQL &= " from vVoucher vv " & ControlChars.CrLf
		sSQL &= " left outer join tUserGLCompanyAccess gla (nolock) on vv.GLCompanyKey = gla.GLCompanyKey " & ControlChars.CrLf
		sSQL &= " Where vv.CompanyKey = " & companyKey & ControlChars.CrLf
		sSQL &= " and vv.VendorKey = " & VendorKey & ControlChars.CrLf
		sSQL &= " and ISNULL(vv.GLCompanyKey,0) = " & GLCompanyKey & ControlChars.CrLf
		sSQL &= " and ISNULL(vv.CurrencyID,'') = '" & Replace(CurrencyID, "'", "''") & "' " & ControlChars.CrLf
		If RestrictToGLCompany = 1 Then sSQL &= " AND gla.UserKey = " & userKey.ToString & ControlChars.CrLf
		sSQL &= " and ISNULL(vv.OnHold,0) = 0 and vv.OpenAmount <> 0 and vv.Status = 4 and vv.CreditCard = 1" & ControlChars.CrLf
		If Len(StartDate) > 0 Then sSQL &= " and InvoiceDate >= '" & Replace(StartDate, "'", "''") & "'" & ControlChars.CrLf
		If Len(EndDate) > 0 Then sSQL &= " and InvoiceDate <= '" & Replace(EndDate, "'", "''") & "'" & ControlChars.CrLf
		If GLClosedDate.Length > 0 Then sSQL &= " and (vv.Posted = 0 OR vv.PostingDate >= '" & Replace(GLClosedDate, "'", "''") & "')" & ControlChars.CrLf
		' Vouchers already applied to this payment are left out; null voucher keys on expense
		' lines are read as 0.
		sSQL &= " and vv.VoucherKey not in (select isnull(VoucherKey, 0) from tPaymentDetail (nolock) where PaymentKey = " & PaymentKey & ") " & ControlChars.CrLf
		sSQL &= " ORDER BY APAccountFullName, InvoiceDate" & ControlChars.CrLf

		d.RemoveParameters()
		addTable(d.ExecuteDataTable(CommandType.Text, sSQL), "table")
		Return setResponse()

	End Function

	''' <summary>
	''' Returns the sptGLAccountGetVendorCCList rows for the current company and user under table.
	''' </summary>
	Public Function getCreditCardVendorList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)
		addTable(d.ExecuteDataTable(CommandType.StoredProcedure, "sptGLAccountGetVendorCCList"), "table")
		Return setResponse()

	End Function

	''' <summary>
	''' Applies selected credit card charges to an existing payment as prepayments. It uses the same
	''' temp table pattern as createPayments on one open connection, and
	''' sptPaymentProcessSelectionPrepay then reads the table. validationError is 1 only for the two
	''' over-apply codes, so the client can tell them apart from posting failures.
	''' </summary>
	Public Function applyToOverPayment(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		If Not initRequest(request, True) Then Return response

		Dim list As Array, options As ASObject
		Dim PaymentKey As Long
		Dim overApply As Integer = 0
		list = parms("list")
		options = parms("options")
		PaymentKey = u.OverrideBlank(options("PaymentKey"), 0)
		d.AutoCloseConnection = False
		d.RemoveParameters()
		' This temp table has no OnePaymentPerVoucher column, unlike the one built in
		' createPayments.
		d.ExecNonQuery(CommandType.Text, "create table #tVoucherSelect (VoucherKey int, GLCompanyKey int null, VendorKey int NULL, Amount money, Discount money)", True)
		Dim item As Object
		For Each item In list
			Dim VoucherKey As Long
			Dim OpenAmount As Double
			Dim DiscountAmount As Double

			VoucherKey = u.OverrideBlank(item("VoucherKey"), 0)
			OpenAmount = u.OverrideBlank(item("OpenAmount"), 0, "", 2)
			DiscountAmount = u.OverrideBlank(item("DiscountAmount"), 0, "", 2)
			d.ExecNonQuery(CommandType.Text, "insert #tVoucherSelect (VoucherKey,Amount,Discount) values (" & VoucherKey & ", " & u.SQLNumber(OpenAmount) & "," & u.SQLNumber(DiscountAmount) & ")", True)
		Next
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		d.AddParameter("@PaymentKey", SqlDbType.Int, PaymentKey)
		d.ExecNonQuery(CommandType.StoredProcedure, "sptPaymentProcessSelectionPrepay", True)
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					overApply = 1
					appendError("You cannot apply more that the total amount of the credit card charge")
				Case -2
					overApply = 1
					appendError("You cannot apply more that the total amount of the payment")

				Case -3
					appendError("There were errors unposting some credit card charges")

				Case -4
					appendError("There were errors posting some credit card charges")

				Case Else
					appendError("A payment could not be created " & d.ReturnValue)
			End Select
		End If
		d.CloseConnection()
		data("validationError") = overApply
		Return setResponse()


	End Function

End Class

End Namespace
