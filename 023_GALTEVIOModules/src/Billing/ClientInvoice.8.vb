' Server-side handlers for client invoice actions: unposting, writing off, voiding, changing
' exchange rate and currency, marking printed, listing open amounts and bulk payment. Each public
' function receives an ASObject request and returns the existing response at once when initRequest
' rejects it. Otherwise it runs a stored procedure or SQL statement through dba, turns negative
' return codes into messages with appendError, and replies through setResponse, or through
' setEndTime and response. unpost and Void write an audit event with Functions.LogEvent only when
' the procedure reports success. billInvoices creates one receipt for a client's selected
' invoices, applies it to each and processes charges inside a single transaction.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Billing

	Partial Public Class ClientInvoice
		Inherits TransactionEntryBase
		Implements IValidation

		''' <summary>
		''' Action names written to the audit log by unpost and Void respectively.
		''' </summary>
		Private Const ACTION_UNPOSTED As String = "Unposted"

		Private Const ACTION_VOIDED As String = "Voided"

		#Region "Unpost"
		''' <summary>
		''' Unposts one invoice through spGLUnPostInvoice. The close date is read before the call
		''' only so that the -2 message can show it.
		''' </summary>
		Public Function unpost(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim functions As New Framework.Functions
			Dim dbSession As New Framework.DBSession
			Dim dr As DataRow
			Dim lInvoiceKey As Long
			lInvoiceKey = u.OverrideBlank(parms("InvoiceKey"))

			Dim header As ASObject
			header = parms("header")
			' The user session is loaded first because its settings and Culture are read below and
			' LogEvent receives it.
			dbSession.Load("user", userKey)

			Dim invoiceNumber As String = u.OverrideBlank(header("InvoiceNumber"), "")
			Dim clientID As String = u.OverrideBlank(header("ClientID"), "")
			Dim lGLCompanyKey As Long = u.OverrideBlank(header("GLCompanyKey"), 0, "")
			Dim lProjectKey As Long = u.OverrideBlank(header("ProjectKey"), 0, "")
			Dim closeDate As String
			' VB's And evaluates both sides, and the company row is used only when per-company
			' closing is on and a company key was sent; e.g. setting 1 with GLCompanyKey 0 falls
			' back to the session's global close date.
			If dbSession.Session("MultiCompanyClosingDate") = 1 And lGLCompanyKey > 0 Then
				dr = functions.GetGLCompanyRow(lGLCompanyKey)
				closeDate = u.OverrideNull(dr("GLCloseDate"), "")
			Else
				closeDate = dbSession.Session("GL_GLClosedDate")
			End If

			dba.RemoveParameters()
			dba.AddParameter("@InvoiceKey", lInvoiceKey)
			dba.AddParameter("@UserKey", userKey)
			dba.ExecNonQuery("spGLUnPostInvoice")

			' Zero or positive counts as success and is logged with the project key from the
			' header; any negative code not listed, e.g. -1, gets the generic message with the
			' number appended.
			If dba.ReturnValue < 0 Then
				Select Case dba.ReturnValue
					Case Is = -2 : appendError("You can not unpost an invoice prior to the GL Close Date of " & u.ToLocalDate(closeDate, dbSession.Culture))
					Case Is = -3 : appendError("This invoice has transactions that have been marked as cleared in the General Ledger and can not be unposted")
					Case Is = -4 : appendError("This invoice has prebilled orders on it with posted vendor invoices and can not be unposted")
					Case Is = -5 : appendError("This invoice has applied payments and can not be unposted")
					Case Else : appendError("There was an error unposting the transaction " & dba.ReturnValue)
				End Select
			Else
				functions.LogEvent(dbSession, "Client Invoice", lInvoiceKey, ACTION_UNPOSTED, lProjectKey, "Invoice " & invoiceNumber & " was unposted", invoiceNumber, clientID)

			End If

			Return setResponse()

		End Function
		#End Region
		#Region "Write Off"
		''' <summary>
		''' Writes off an invoice through sptInvoiceWriteOff. DoWriteOff defaults to 1 when blank,
		''' and the -1 message depends on it: with 1 it names the writeoff account, with any other
		''' value the default sales account.
		''' </summary>
		Public Function writeOff(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim lInvoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"), 0, "")
			Dim iDoWriteOff As Short = u.OverrideBlank(parms("DoWriteOff"), 1, "")

			dba.RemoveParameters()
			dba.AddParameter("@InvoiceKey", lInvoiceKey)
			dba.AddParameter("@DoWriteOff", iDoWriteOff)
			dba.ExecNonQuery("sptInvoiceWriteOff")

			Select Case dba.ReturnValue
				Case Is = -1 : If iDoWriteOff = 1 Then appendError("There is no writeoff account specified in the system preferences") Else appendError("There is no default sales account specified in the system preferences")
				Case Is = -2 : appendError("There is no AR account on the invoice")
				Case Is = -3 : appendError("There was no amount to write off")
				Case Is = -4 : appendError("There was a problem creating the writeoff transaction")
			End Select

			' The raw return value is always sent back as NewInvoiceKey, negative error codes
			' included, so callers must check errors before using it.
			data.Add("NewInvoiceKey", dba.ReturnValue)

			Return setResponse()

		End Function
		#End Region

		#Region "Void"
		''' <summary>
		''' Voids the invoice described by parms("invoice"), dated today. These three reads come
		''' before the Try, so a missing invoice object or field raises from this function instead
		''' of being reported through appendError.
		''' </summary>
		Public Function [Void](ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim functions As New Framework.Functions
			Dim dbSession As New Framework.DBSession
			dbSession.Load("user", userKey)

			Dim lInvoiceKey As Long = parms("invoice")("InvoiceKey")
			Dim invoiceNumber As String = parms("invoice")("InvoiceNumber")
			Dim clientID As String = parms("invoice")("ClientID")

			Try
				dba.RemoveParameters()
				dba.AddParameter("@CompanyKey", companyKey)
				dba.AddParameter("@InvoiceKey", lInvoiceKey)
				' ToShortDateString formats with the server's current culture, so the string sent
				' depends on the server's settings.
				dba.AddParameter("@VoidDate", Today.ToShortDateString)
				dba.AddParameter("@CreatedByKey", userKey)
				dba.ExecNonQuery("sptInvoiceVoid")

				' The return value is stored before it is checked, so on failure VoidInvoiceKey
				' carries the error code.
				response("data")("VoidInvoiceKey") = dba.ReturnValue
				If dba.ReturnValue < 0 Then
					Select Case dba.ReturnValue
						Case Is = -1 : appendError("You cannot unpost a Invoice prior to the closing date of " & functions.GetPreference(companyKey, "GLClosedDate"))
						Case Is = -2 : appendError("A invoice with this reference number already exists for this client")
						Case Is = -3 : appendError("You cannot void a split invoice")
						Case Is = -4 : appendError("You cannot void an invoice linked to synch'ed vendor invoices")
						Case Is = -5 : appendError("You cannot void an invoice with no invoice number")
						Case Is = -6 : appendError("This invoice is already voided")
						Case Is = -7 : appendError("You cannot void an invoice linked to orders")
						' -99 gets a message without its number, and any other unlisted code
						' includes it.
						Case Else
							If dba.ReturnValue = -99 Then
								appendError("An unexpected error occurred")
							Else
								appendError("An unexpected error occurred, error number " & dba.ReturnValue)
							End If
					End Select
				Else
					functions.LogEvent(dbSession, "Client Invoice", lInvoiceKey, ACTION_VOIDED, 0, "Invoice " & invoiceNumber & " was voided", invoiceNumber, clientID)
				End If
			Catch e As Exception
				' Exceptions become error messages, so setResponse still runs and the caller gets
				' a normal reply.
				appendError(e.Message)
			End Try

			Return setResponse()

		End Function
		#End Region

		#Region "changeExchangeRate"
		''' <summary>
		''' Sets the exchange rate and currency on one invoice, receipt, voucher, credit card or
		''' payment row, chosen by the Entity name without regard to case. CREDITCARD updates
		''' tVoucher just like VOUCHER. An unknown entity builds no statement, so nothing changes
		''' and no error is added.
		''' </summary>
		Public Function changeExchangeRate(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response
			Dim sUpdate As String
			Dim lExchangeRate As Double = u.OverrideBlank(parms("ExchangeRate"), 1.0, "", 7)
			' Zero or negative rates fall back to 1; e.g. a rate of -0.5 is stored as 1.
			If lExchangeRate <= 0 Then lExchangeRate = 1
			' The currency code is upper-cased and trimmed; e.g. " usd " becomes "USD".
			Dim sCurrency As String = Trim(UCase(u.OverrideBlank(parms("CurrencyID"), "")))
			Dim sEntity As String = u.OverrideBlank(parms("Entity"), "")
			Dim lEntityKey As Long = u.OverrideBlank(parms("EntityKey"), 0, "")

			sUpdate = ""
			Select Case UCase(sEntity)
				Case Is = "INVOICE" : sUpdate = "update tInvoice set ExchangeRate = " & lExchangeRate & " where InvoiceKey = " & lEntityKey
				Case Is = "RECEIPT" : sUpdate = "update tCheck set ExchangeRate = " & lExchangeRate & " where CheckKey = " & lEntityKey
				Case Is = "VOUCHER" : sUpdate = "update tVoucher set ExchangeRate = " & lExchangeRate & " where VoucherKey = " & lEntityKey
				Case Is = "CREDITCARD" : sUpdate = "update tVoucher set ExchangeRate = " & lExchangeRate & " where VoucherKey = " & lEntityKey
					'Update Credit Card Receipt
				Case "PAYMENT" : sUpdate = "update tPayment set ExchangeRate = " & lExchangeRate & " where PaymentKey = " & lEntityKey
			End Select
			' The rate update runs as its own statement before the currency update, with no
			' transaction around the two.
			If sUpdate.Length > 0 Then
				dba.ExecNonQuery(CommandType.Text, sUpdate)
			End If

			' A non-empty currency is written with single quotes doubled. An empty one sets
			' CurrencyID to NULL, so a request without CurrencyID clears any currency already
			' stored.
			If sCurrency.Length > 0 Then
				sUpdate = ""
				Select Case UCase(sEntity)
					Case Is = "INVOICE" : sUpdate = "update tInvoice set CurrencyID = '" & sCurrency.Replace("'", "''") & "' where InvoiceKey = " & lEntityKey
					Case Is = "RECEIPT" : sUpdate = "update tCheck set CurrencyID = '" & sCurrency.Replace("'", "''") & "' where CheckKey = " & lEntityKey
					Case Is = "VOUCHER" : sUpdate = "update tVoucher set CurrencyID = '" & sCurrency.Replace("'", "''") & "' where VoucherKey = " & lEntityKey
					Case Is = "CREDITCARD" : sUpdate = "update tVoucher set CurrencyID = '" & sCurrency.Replace("'", "''") & "' where VoucherKey = " & lEntityKey
						'Update Credit Card Receipt
					Case "PAYMENT" : sUpdate = "update tPayment set CurrencyID = '" & sCurrency.Replace("'", "''") & "' where PaymentKey = " & lEntityKey
				End Select
				If sUpdate.Length > 0 Then
					dba.ExecNonQuery(CommandType.Text, sUpdate)
				End If
			Else
				sUpdate = ""
				Select Case UCase(sEntity)
					Case Is = "INVOICE" : sUpdate = "update tInvoice set CurrencyID = NULL where InvoiceKey = " & lEntityKey
					Case Is = "RECEIPT" : sUpdate = "update tCheck set CurrencyID = NULL where CheckKey = " & lEntityKey
					Case Is = "VOUCHER" : sUpdate = "update tVoucher set CurrencyID = NULL where VoucherKey = " & lEntityKey
					Case Is = "CREDITCARD" : sUpdate = "update tVoucher set CurrencyID = NULL where VoucherKey = " & lEntityKey
						'Update Credit Card Receipt
					Case "PAYMENT" : sUpdate = "update tPayment set CurrencyID = NULL where PaymentKey = " & lEntityKey
				End Select
				If sUpdate.Length > 0 Then
					dba.ExecNonQuery(CommandType.Text, sUpdate)
				End If
			End If


			Return setResponse()

		End Function
		#End Region

		#Region "Print All Selected"
		''' <summary>
		''' Only validates the request and stamps the end time; it returns response directly instead
		''' of through setResponse.
		''' </summary>
		Public Function printAllSelected(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			setEndTime()

			Return response

		End Function
		#End Region

		#Region "Set Printed"
		''' <summary>
		''' Because of the status filter, an invoice not in status 4, or an unknown key, is left
		''' unchanged and no error is reported.
		''' </summary>
		Public Function setPrinted(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim lInvoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"), 0, "")
			Dim sSQL As String = ""

			sSQL = "Update tInvoice Set Printed = 1 Where InvoiceStatus = 4 and InvoiceKey = " & lInvoiceKey
			dba.ExecNonQuery(CommandType.Text, sSQL)

			Return setResponse()

		End Function
		#End Region

		#Region "Bill CC List"
		''' <summary>
		''' Returns one row per listed invoice with client name, GL company name and open amount.
		''' The outer joins keep invoices that lack a client or GL company, with NULL names.
		''' </summary>
		Public Function getBillCCList(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim sInvoiceKey As String = u.OverrideBlank(parms("InvoiceKeys"))
			Dim sSQL As String = ""

			sSQL = "Select InvoiceKey, InvoiceNumber, i.InvoiceStatus, c.CompanyName "
			' Open amount is the total minus the amount received, written off and retainer, each
			' NULL read as 0; e.g. 1000 - 300 - 50 - 0 = 650.
			sSQL = sSQL & ", ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) AS OpenAmount "
			sSQL = sSQL & ", glc.GLCompanyName, i.ClientKey  "
			sSQL = sSQL & "from tInvoice i (nolock) "
			sSQL = sSQL & "Left outer join tCompany c (nolock) on i.ClientKey = c.CompanyKey  "
			sSQL = sSQL & "Left outer join tGLCompany glc (nolock) on i.GLCompanyKey = glc.GLCompanyKey  "
			' Only the parts that SafeKeyList accepts as whole numbers reach the IN clause.
			sSQL = sSQL & "Where InvoiceKey in (" & SafeKeyList(sInvoiceKey) & ")"

			dba.RemoveParameters()
			Dim dt As DataTable = dba.ExecuteDataTable(CommandType.Text, sSQL)

			addTable(dt, "table")

			setEndTime()

			Return response
		End Function
		#End Region

		#Region "Mass Bill"


		''' <summary>
		''' Pays the selected invoices in bulk. Matching invoices are copied to #tMassBill, and if
		''' their open amounts sum to a nonzero value, one receipt for that sum is created. The
		''' receipt is applied to each invoice for its own open amount, and then ProcessCharge runs.
		''' Any failure rolls back the whole batch. Per-invoice messages go through
		''' AddInvoiceStatus, and GetList runs at the end.
		''' </summary>
		Public Function billInvoices(ByVal request As ASObject) As ASObject
			Dim lInvoiceKey, lCheckKey As Long
			Dim sSQL As String
			Dim dv As DataView
			Dim dr, row As DataRow
			Dim drv As DataRowView
			Dim bError As Boolean
			Dim dOpenAmount As Double

			If Not initRequest(request, True) Then Return response

			' Request values are kept in class fields instead of locals, so other members of the
			' class can read them.
			msInvoiceKeys = parms("InvoiceKeys")
			mlClassKey = parms("ClassKey")
			mdteCheckDate = parms("ReceiptDate")
			mlClientKey = parms("ClientKey")
			mlGLCompanyKey = parms("GLCompanyKey")

			sSQL = "Select UseGLCompany From tPreference (NOLOCK) Where CompanyKey = " & companyKey
			miUseGLCompany = u.OverrideNull(dba.ExecScalar(CommandType.Text, sSQL), 0)

			' The connection must stay open because #tMassBill is a temporary table that exists
			' only on this connection; closing between statements would drop it. The Finally block
			' restores auto-close.
			dba.AutoCloseConnection = False
			Try

				sSQL = "CREATE TABLE #tMassBill"
				sSQL = sSQL & " (InvoiceKey int NULL,"
				sSQL = sSQL & " ClientKey int NULL,"
				sSQL = sSQL & " OfficeKey int NULL,"
				sSQL = sSQL & " GLCompanyKey int NULL,"
				sSQL = sSQL & " OpenAmount money NULL)"
				dba.ExecNonQuery(CommandType.Text, sSQL)

				sSQL = "INSERT #tMassBill (InvoiceKey, ClientKey, GLCompanyKey, OfficeKey, OpenAmount)"
				' Without GL companies the GLCompanyKey column is filled with NULL and no GL
				' company filter is added.
				If miUseGLCompany = 1 Then
					sSQL = sSQL & "Select InvoiceKey, ClientKey, GLCompanyKey, OfficeKey, ISNULL(InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(RetainerAmount, 0) "
				Else
					sSQL = sSQL & "Select InvoiceKey, ClientKey, NULL, OfficeKey, ISNULL(InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(RetainerAmount, 0) "
				End If
				sSQL = sSQL & " from tInvoice (nolock) Where InvoiceKey in (" & SafeKeyList(msInvoiceKeys) & ")"
				sSQL = sSQL & " AND ClientKey = " & mlClientKey
				' Only status 4 invoices of the given client are copied; other keys in the list
				' are skipped without any message.
				sSQL = sSQL & " AND InvoiceStatus = 4 "
				If miUseGLCompany = 1 Then
					' ISNULL turns a missing GL company into 0, so a request GLCompanyKey of 0
					' matches invoices that have none.
					sSQL = sSQL & " AND ISNULL(GLCompanyKey, 0) = " & mlGLCompanyKey
				End If

				dba.ExecNonQuery(CommandType.Text, sSQL)

				' SUM over an empty table yields NULL, which becomes 0 and leads to the
				' zero-amount branch.
				sSQL = "SELECT SUM(OpenAmount) AS OpenAmount FROM #tMassBill"
				dr = dba.ExecuteDataRow(CommandType.Text, sSQL)
				If Not IsNothing(dr) Then

					dOpenAmount = u.OverrideNull(dr("OpenAmount"), 0.0, 2)
					' Any nonzero total, negative included, proceeds; e.g. invoices of 650 and
					' -650 sum to 0, so none is paid.
					If dOpenAmount <> 0 Then
						bError = False

						' Get the company row
						dba.RemoveParameters()
						dba.AddParameter("@CompanyKey", companyKey)
						' The company row is read before the transaction and supplies the
						' receipt's default cash account.
						row = dba.ExecuteDataRow("sptCompanyGet")

						' The receipt, its applications and the charge processing commit or roll
						' back together from here.
						dba.BeginTransaction()

						' Create receipt row
						dba.RemoveParameters()
						dba.AddParameter("@ClientKey", mlClientKey)
						dba.AddParameter("@CheckAmount", dOpenAmount)
						dba.AddParameter("@CheckDate", u.DBValue(mdteCheckDate))
						dba.AddParameter("@PostingDate", u.DBValue(mdteCheckDate))
						dba.AddParameter("@ReferenceNumber", DBNull.Value)
						dba.AddParameter("@Description", DBNull.Value)
						dba.AddParameter("@CashAccountKey", u.OverrideNull(row("DefaultCashAccountKey"), 0))
						dba.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0))
						dba.AddParameter("@PrepayAccountKey", DBNull.Value)
						' The deposit ID is the receipt date written as month/day/year.
						dba.AddParameter("@DepositID", mdteCheckDate.ToString("MM/dd/yyyy"))
						dba.AddParameter("@CheckMethodKey", DBNull.Value)
						dba.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, 0))
						dba.AddIdentity("@oIdentity")
						dba.ExecNonQuery("sptCheckInsert")

						lCheckKey = u.OverrideNull(dba.GetIdentity("@oIdentity"), 0)
						' The receipt counts as failed on a dba error, a negative return value, or
						' an identity that is not above 0.
						If dba.ErrorCount = 0 Then
							If dba.ReturnValue < 0 Then
								data("status") = "An error has occurred when creating the receipt."
								bError = True
							End If
							If lCheckKey <= 0 Then
								data("status") = "An error has occurred when creating the receipt."
								bError = True
							End If
						Else
							data("status") = "An error has occurred when creating the receipt."
							bError = True
						End If

						' When the receipt fails, every invoice in the batch gets the same status
						' message.
						If bError Then
							sSQL = "SELECT InvoiceKey FROM #tMassBill"
							dba.RemoveParameters()
							dv = dba.ExecuteDataView(CommandType.Text, sSQL)
							For Each drv In dv
								lInvoiceKey = u.OverrideNull(drv("InvoiceKey"), 0)
								AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
							Next
						End If

						' Apply payments to the invoices
						If Not bError Then
							sSQL = "SELECT InvoiceKey, OpenAmount, OfficeKey  FROM #tMassBill"
							dba.RemoveParameters()
							dv = dba.ExecuteDataView(CommandType.Text, sSQL)
							If dba.Populated Then
								For Each drv In dv
									lInvoiceKey = u.OverrideNull(drv("InvoiceKey"), 0)
									dOpenAmount = u.OverrideNull(drv("OpenAmount"), 0.0, 2)

									' A zero open amount on one invoice is reported but does not
									' fail the batch; e.g. with amounts 650 and 0, only the first
									' is applied.
									If dOpenAmount <> 0 Then
										dba.RemoveParameters()
										dba.AddParameter("@CompanyKey", companyKey)
										dba.AddParameter("@CheckKey", lCheckKey)
										dba.AddParameter("@InvoiceKey", lInvoiceKey)
										dba.AddParameter("@SalesAccountKey", DBNull.Value)
										dba.AddParameter("@OfficeKey", u.DBValue(drv("OfficeKey"), 0))
										dba.AddParameter("@DepartmentKey", DBNull.Value)
										dba.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0))
										dba.AddParameter("@Description", DBNull.Value)
										dba.AddParameter("@Amount", u.OverrideNull(drv("OpenAmount"), 0.0, 2))
										dba.AddParameter("@Prepay", 0)
										dba.AddParameter("@NoOverApplyCheck", 1)
										dba.AddIdentity("@oIdentity")
										dba.ExecNonQuery("sptCheckApplInsert")

										' A failed application sets bError but the loop continues,
										' so each failing invoice gets its own message before the
										' rollback.
										If dba.ErrorCount = 0 Then
											If dba.ReturnValue < 0 Then
												AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
												bError = True
											End If
											If u.OverrideNull(dba.GetIdentity("@oIdentity"), 0) <= 0 Then
												AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
												bError = True
											End If
										Else
											AddInvoiceStatus(lInvoiceKey, "An error has occurred when creating the receipt.")
											bError = True
										End If
									Else
										AddInvoiceStatus(lInvoiceKey, "The open amount for the invoice is 0.")
									End If
								Next
							End If
						End If

						' Process the invoice charges
						If Not bError Then
							' ProcessCharge runs only when every application succeeded, inside the
							' same transaction, with the new receipt key.
							If Not ProcessCharge(lCheckKey) Then bError = True
						End If

						' Rollback or commit
						If bError Then
							dba.RollbackTransaction()
						Else
							dba.CommitTransaction()
						End If
					Else

						' With a zero total no transaction is opened, and each invoice in the
						' batch is told its open amount was $0.
						sSQL = "SELECT InvoiceKey FROM #tMassBill"
						dv = dba.ExecuteDataView(CommandType.Text, sSQL)
						If dba.Populated Then
							For Each drv In dv
								lInvoiceKey = u.OverrideNull(drv("InvoiceKey"), 0)
								AddInvoiceStatus(lInvoiceKey, "The open amounts for the invoices for this client where $0.")
							Next
						End If
					End If

				End If

				' GetList runs after both the success and failure paths, but it is skipped when an
				' exception is thrown before it.
				GetList()

			Catch ex As Exception
				' Any exception rolls back the transaction and adds the exception message to the
				' errors.
				dba.RollbackTransaction()
				appendError("An error occurred while processing the credit cards. " & ex.Message)
			Finally
				' Now enable closing of connection now that the optimization is complete.
				dba.AutoCloseConnection = True
			End Try

			setEndTime()

			Return response

		End Function

		''' <summary>
		''' Splits on commas, trims each part and keeps only the parts that parse as Long, written
		''' back as plain numbers; e.g. " 12, abc,007" gives "12,7".
		''' </summary>
		Private Shared Function SafeKeyList(ByVal keys As String) As String
			Dim safeKeys As New List(Of String)
			Dim key As Long
			For Each part As String In Split(keys & "", ",")
				If Long.TryParse(Trim(part), key) Then safeKeys.Add(key.ToString())
			Next
			Return String.Join(",", safeKeys)
		End Function
		#End Region

	End Class

End Namespace
