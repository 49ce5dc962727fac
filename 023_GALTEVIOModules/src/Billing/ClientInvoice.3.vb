' Saves one client invoice, new or existing, in a single stored-procedure call, then sends the
' saved state back to the caller. The header and each optional detail array are read from the
' request, and any missing array is replaced with an empty one. Temp tables are then built and
' filled, and sptInvoiceSave inserts or updates everything; its return code becomes either a
' logged event or a user-facing error. Local temp tables such as #KeyMap are visible only on the
' session that created them. That is why auto-close is switched off from table creation until the
' key maps have been read back.
#Region " Imports "
Imports System.Math

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Constants
Imports GALTEVIO.Framework.Controllers
Imports GALTEVIO.Framework.Utilities.Validation
Imports GALTEVIO.Modules.Admin
Imports GALTEVIO.Modules.Billing
Imports GALTEVIO.Modules.Time

Imports nsoftware
Imports ABCupload6.ActiveUp

Imports com.TheSilentGroup.Fluorine

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary

#End Region

Namespace Billing

	Partial Public Class ClientInvoice
		Inherits TransactionEntryBase
		Implements GALTEVIO.Framework.IValidation

		''' <summary>
		''' Updates a record
		''' </summary>
		''' <remarks>The following keys can be set on the response:
		''' <list type="Bullet">
		''' <item>Key: The updated record PK</item>
		''' </list>
		''' </remarks>
		Public Overrides Function updateData(ByVal request As ASObject) As ASObject

			' Identity of a newly inserted invoice; stays 0 on update. A positive value later sets
			' response("key") and replaces invoiceKey, so the status change and the detail reload
			' target the new row.
			Dim eventKey As Long = 0

			'Perform standard initialization
			If (initRequest(request, True, False) = False) Then
				' When initRequest returns False, no database work happens and the response is
				' returned as initRequest left it.
				Return response
			End If

			' dp holds the loaded user record and is used only as the first argument to f.LogEvent
			' after a successful save.
			Dim dp As New DBSession
			dp.Load("user", userKey, False)

			' spName holds only the exception message text built in the Catch block.
			Dim spName As String = ""
			Dim sqlText As String
			Dim dt As DataTable
			Dim ds As DataSet

			'Perform custom validations as necessary
			Dim ClientKey As Long = 0
			Dim AddressKey As Long = 0

			' newRecord is True only for the legacy "header" payload. Together with prevStatus and
			' logEvent, it gates the post-save status change near the end.
			Dim newRecord As Boolean
			Dim prevStatus As Integer
			Dim customerMessage As String = ""
			' logEvent becomes True only when sptInvoiceSave returns 1, so the LogEvent call and
			' the status change run only after a successful save.
			Dim logEvent As Boolean = False
			Dim logInvoiceKey As Long = 0
			Dim logActionKey As Integer = 0
			' Keys 1 and 2 hold the action constants and keys 3 and 4 hold the matching words, so
			' logActionKey and logActionKey + 2 pick a consistent pair.
			Dim logEntityAction As New Collections.Hashtable

			'pull top level detail
			invoice = parms("invoice")

			' With no "invoice" key the request uses the legacy shape: the header sits under
			' "header" and the lines under lines("insertedItems").
			If invoice Is Nothing Then
				'-------------------------------------------
				' legacy support
				'-------------------------------------------
				invoice = parms("header")

				lines = parms("lines")("insertedItems")

				'still has to be BEFORE assignments !!
				newRecord = True 'for logging later on
				' A missing approval flag defaults to 0, so the status change at the end is
				' skipped unless the legacy header sets it to 1.
				prevStatus = u.OverrideBlank(invoice(ACTION_APPROVED), 0, "")

			Else
				'get new detail structure
				lines = parms("lines")
				' The new payload shape never triggers the post-save status change, because
				' newRecord is False and prevStatus is 0.
				newRecord = False
				prevStatus = 0
			End If

			' Each optional detail collection is read by its own key; any key absent from parms
			' leaves the field as Nothing until the checks below.
			laborDetails = parms("labordetails")
			expenseDetails = parms("expensedetails")
			invoicetaxes = parms("invoicetaxes")
			invoicelinetaxes = parms("invoicelinetaxes")
			prepayments = parms("prepayments")
			advbills = parms("advbills")
			advbilltaxes = parms("advbilltaxes")
			splits = parms("splits")
			addresses = parms("addresses")
			credits = parms("credits")

			' A single empty array instance is assigned to every detail field that came in as
			' Nothing, so each field holds an array when the temp tables are filled.
			Dim blankArray() As String = {} 'reuse for optional arrays

			If lines Is Nothing Then lines = blankArray
			If laborDetails Is Nothing Then laborDetails = blankArray
			If expenseDetails Is Nothing Then expenseDetails = blankArray
			If invoicetaxes Is Nothing Then invoicetaxes = blankArray
			If invoicelinetaxes Is Nothing Then invoicelinetaxes = blankArray
			If prepayments Is Nothing Then prepayments = blankArray
			If advbills Is Nothing Then advbills = blankArray
			If advbilltaxes Is Nothing Then advbilltaxes = blankArray
			If splits Is Nothing Then splits = blankArray
			If addresses Is Nothing Then addresses = blankArray
			If credits Is Nothing Then credits = blankArray

			' A blank or 0 InvoiceKey means a new invoice. Only keys above 0 get the exchange-rate
			' warning call and are logged as updates.
			invoiceKey = u.OverrideBlank(invoice("InvoiceKey"), 0, "")
			ClientKey = u.OverrideBlank(invoice("ClientKey"), 0, "")
			AddressKey = u.OverrideBlank(invoice("AddressKey"), 0, "")

			' Runs before the hAddresses lookup below, which resolves the header's AddressKey.
			updateAddresses(ClientKey)

			' A negative AddressKey is resolved through hAddresses when that table holds it; for
			' example, -3 mapped to 1057 becomes 1057.
			If AddressKey < 0 Then
				If hAddresses.ContainsKey(AddressKey) Then
					AddressKey = hAddresses(AddressKey)
				End If
			End If

			' A negative key with no mapping becomes 0, so the save procedure and the returned
			' AddressKey never carry a negative value.
			If AddressKey < 0 Then AddressKey = 0

			'We will handle database updating ourselves
			d.AutoCloseConnection = False

			'Create the temp tables used by the invoice save sp
			If (updateDataCreateTables() = False) Then
				' Each early exit restores auto-close and records the end time before returning,
				' so the connection is not left open.
				d.AutoCloseConnection = True
				setEndTime()
				Return response
			End If

			'Populate the temp tables
			If (updateDataFillTables() = False) Then
				d.AutoCloseConnection = True
				setEndTime()
				Return response
			End If

			'if the exchange rate has changed on this invoice, 
			'then we need to log a warning for downstream credits
			If invoiceKey > 0 Then

				' Runs only for existing invoices and passes the header's exchange rate,
				' defaulting to 1.0 when blank, to spGLPostCreditLogWarning.
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@Entity", "INVOICE", 0, 0)
				d.AddParameter("@EntityKey", invoiceKey, 0, 0)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@NewExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(invoice("ExchangeRate"), 1.0, "", 6), 24, 7)
				d.ExecNonQuery("spGLPostCreditLogWarning")
			End If

			' Clears the warning call's parameters so none of them are sent with the save.
			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
			d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
			' A blank InvoiceStatus is saved as 1.
			d.AddParameter("@InvoiceStatus", SqlDbType.SmallInt, 16, u.DBValue(u.OverrideBlank(invoice("InvoiceStatus"), 1, "")), 0, 0)
			d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("ClientKey"), 0, "")), 0, 0)
			d.AddParameter("@ContactName", SqlDbType.VarChar, 100, u.DBValue(u.OverrideBlank(invoice("ContactName"), "")), 0, 0)
			d.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("PrimaryContactKey"), 0, "")), 0, 0)
			d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(AddressKey, 0), 0, 0)
			d.AddParameter("@AdvanceBill", SqlDbType.TinyInt, 16, u.OverrideBlank(invoice("AdvanceBill"), 0, ""), 0, 0)
			d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 35, u.DBValue(u.OverrideBlank(invoice("InvoiceNumber"), "")), 0, 0)
			d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(invoice("InvoiceDate"), True), 0, 0)
			d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(invoice("DueDate"), True), 0, 0)
			d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(invoice("PostingDate"), True), 0, 0)
			d.AddParameter("@TermsKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("TermsKey"), 0, "")), 0, 0)
			d.AddParameter("@ARAccountKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("ARAccountKey"), 0, "")), 0, 0)
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("ClassKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("ProjectKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@RetainerAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("RetainerAmount"), 0.0, "", 2)), 0, 0)
			d.AddParameter("@WriteoffAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("WriteoffAmount"), 0.0, "", 2)), 0, 0)
			d.AddParameter("@DiscountAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("DiscountAmount"), 0.0, "", 2)), 0, 0)
			d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("SalesTaxAmount"), 0.0, "", 2)), 0, 0)
			d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("SalesTax1Amount"), 0.0, "", 2)), 0, 0)
			d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("SalesTax2Amount"), 0.0, "", 2)), 0, 0)
			d.AddParameter("@TotalNonTaxAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("TotalNonTaxAmount"), 0.0, "", 2)), 0, 0)
			d.AddParameter("@InvoiceTotalAmount", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("InvoiceTotalAmount"), 0.0, "", 2)), 0, 0)
			d.AddParameter("@AmountReceived", SqlDbType.Money, 16, u.DBValue(u.OverrideBlank(invoice("AmountReceived"), 0.0, "", 2)), 0, 0)
			' The Text parameter's size is the comment's own length, so a blank comment gives a
			' size of 0.
			d.AddParameter("@HeaderComment", SqlDbType.Text, Len(u.OverrideBlank(invoice("HeaderComment"), "")), u.DBValue(u.OverrideBlank(invoice("HeaderComment"), "")), 0, 0)
			d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("SalesTaxKey"), 0, "")), 0, 0)
			d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("SalesTax2Key"), 0, "")), 0, 0)
			d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("ApprovedByKey"), 0, "")), 0, 0)
			d.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("InvoiceTemplateKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined1"), "")), 0, 0)
			d.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined2"), "")), 0, 0)
			d.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined3"), "")), 0, 0)
			d.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined4"), "")), 0, 0)
			d.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined5"), "")), 0, 0)
			d.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined6"), "")), 0, 0)
			d.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined7"), "")), 0, 0)
			d.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined8"), "")), 0, 0)
			d.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined9"), "")), 0, 0)
			d.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, u.DBValue(u.OverrideBlank(invoice("UserDefined10"), "")), 0, 0)
			d.AddParameter("@Downloaded", SqlDbType.TinyInt, 16, u.OverrideBlank(invoice("Downloaded"), 0, ""), 0, 0)
			d.AddParameter("@Printed", SqlDbType.TinyInt, 16, u.OverrideBlank(invoice("Printed"), 0, ""), 0, 0)
			d.AddParameter("@ParentInvoice", SqlDbType.TinyInt, 16, u.OverrideBlank(invoice("ParentInvoice"), 0, ""), 0, 0)
			d.AddParameter("@Emailed", SqlDbType.TinyInt, 16, u.OverrideBlank(invoice("Emailed"), 0, ""), 0, 0)
			d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("GLCompanyKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("OfficeKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, u.OverrideBlank(invoice("OpeningTransaction"), 0, ""), 0, 0)
			d.AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("LayoutKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@CampaignKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("CampaignKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@TransactionsUpdated", SqlDbType.TinyInt, 16, u.OverrideBlank(invoice("TransactionsUpdated"), 0, ""), 0, 0)
			d.AddParameter("@AlternatePayerKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("AlternatePayerKey"), 0L, ""), 0L), 0, 0)
			d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(invoice("BillingGroupKey"), 0L, ""), 0L), 0, 0)

			d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(invoice("CurrencyID"), "")), 0, 0)
			' Built with the same default and arguments as @NewExchangeRate in the warning call,
			' so both procedures see the same rate.
			d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(invoice("ExchangeRate"), 1.0, "", 6), 24, 7)
			' The current user is always passed as the creator, on updates as well as inserts.
			d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, userKey, 0, 0)
			' Output parameter that carries the new invoice's identity; it is read back with
			' GetIdentity when invoiceKey was not positive.
			d.AddIdentity("@oIdentity")

			Try
				d.ExecNonQuery("sptInvoiceSave")
				'Check that no SQL errors occurred
				If (d.ErrorCount = 0) Then

					' A return of 1 is success. Each known negative code adds its own message, and
					' any other value adds a generic message with the code, e.g. 0 gives "an error
					' 0 occurred". The logging setup below runs for every return value; only the
					' LogEvent call checks logEvent.
					Select Case CType(d.ReturnValue, System.Int64)

						Case 1
							logEvent = True
						Case -1
							appendError("The invoice could not be updated, an invoice number could not be obtained.", "row", "", "")
						Case -2
							appendError("The invoice could not be updated, the invoice number is already in use.", "row", "", "")
						Case -3
							appendError("One of the transactions added to a line is already on a different invoice.", "row", "", "")
						Case -4
							appendError("You can not remove a vendor invoice if it has a prebilled order and that order has a voucher applied to it.", "row", "", "")

						Case -5
							appendError("The invoice is over applied.", "row", "", "")

						Case -6
							appendError("You cannot apply more than the total SALES amount of an advance billing", "row", "", "")

						Case -7
							appendError("You cannot remove an invoice application if the real invoice is posted", "row", "", "")

						Case -8
							appendError("You cannot change an invoice application if the real invoice is posted", "row", "", "")

						Case -9
							appendError("the advance billing application causes one of the invoices to be over applied", "row", "", "")

						Case -10
							appendError("A split could not be removed, try to open the invoice and delete it", "row", "", "")

						Case -11
							appendError("You cannot change the status of this invoice to 'Parent Invoice' because it has advance billing applications.", "row", "", "")

						Case -12
							appendError("You cannot change the status of this invoice to 'Parent Invoice' because it has credit invoice applications.", "row", "", "")

						Case -13
							appendError("You cannot change the status of this invoice to 'Parent Invoice' because it has beenn applied to receipts.", "row", "", "")

						Case -14
							appendError("Some of the underlying transactions (time, misc cost,etc..) have been deleted and are missing", "row", "", "")

						Case -15
							appendError("You entered some sales tax amount, but the sales tax code or ID is missing", "row", "", "")

						Case -16
							appendError("You entered some sales tax amount (2), but the sales tax code or ID (2) is missing", "row", "", "")

						Case -17
							appendError("A labor entry or an expense has been added twice to an invoice line", "row", "", "")
						Case -18
							appendError("The GL Company for a project on a line does not match the company on the header or the target GL company", "row", "", "")

						Case -19
							appendError("You cannot change the percent split on a split invoice which is posted or has receipts ", "row", "", "")
						Case -20
							appendError("The taxes on one of the lines are incorrect", "row", "", "")
						Case -21
							appendError("The posting date cannot be after the posting date of the VOID invoice. ", "row", "", "")
						Case -22
							appendError("The posting date cannot be before the posting date of the original invoice that was voided. ", "row", "", "")
						Case -23
							appendError("The currency for a project on a line does not match the currency on the header", "row", "", "")
						Case -24
							appendError("The AR account and the invoice must have the same currency", "row", "", "")
						Case -25
							appendError("An invoice line could not be deleted because underlying transactions are linked to closed projects", "row", "", "")
						Case -26
							appendError("You cannot apply more than the total SALES amount of a real invoice", "row", "", "")

						Case Else
							appendError("The invoice could not be updated, an error " & CStr(d.ReturnValue) & " occurred while saving the invoice.", "row", "", "")
					End Select
					'' <<< INVOICE
					logEntityAction.Add(1, ACTION_UPDATED)
					' Keys 1 and 2 are the constants passed to LogEvent; keys 3 and 4 are the
					' words used in customerMessage.
					logEntityAction.Add(2, ACTION_INSERTED)

					logEntityAction.Add(3, "updated")
					logEntityAction.Add(4, "inserted")

					' Starts as an update on the existing key and switches to an insert on the new
					' identity when invoiceKey was not above 0.
					logActionKey = 1 'updated
					logInvoiceKey = invoiceKey
					If Not (invoiceKey > 0) Then
						logActionKey = 2 'inserted
						eventKey = d.GetIdentity("@oIdentity")
						logInvoiceKey = eventKey
					End If

					' For example, an insert (logActionKey 2) reads item 4 and gives "Invoice was
					' inserted". When an invoice number such as INV-100 is present, the next line
					' gives "Invoice INV-100 was inserted".
					customerMessage = "Invoice was " & logEntityAction.Item(logActionKey + 2)
					If Not (u.OverrideBlank(invoice("InvoiceNumber"), "") = "") Then
						customerMessage = "Invoice " & invoice("InvoiceNumber") & " was " & logEntityAction.Item(logActionKey + 2)
					End If

					If (logEvent = True) Then
						' The event is logged under the new identity for inserts and under
						' invoiceKey for updates, with the invoice number and ClientID as extra
						' detail.
						f.LogEvent(dp, "Client Invoice", logInvoiceKey, CType(logEntityAction.Item(logActionKey), String), 0, customerMessage, u.OverrideBlank(invoice("InvoiceNumber"), ""), u.OverrideBlank(invoice("ClientID"), ""), 0)
					End If

				End If
			Catch ex As Exception
				' Any exception during the save or the logging becomes a single row error that
				' includes the exception text; the code after the Try still runs.
				spName = "The invoice could not be updated, an unexpected error occurred while saving the invoice."
				spName &= " " & ex.Message
				appendError(spName, "row", "", "")
			End Try

			'
			' retrieve the #KeyMap tables and return them
			'
			sqlText = "select * from #KeyMap where Entity = 'tInvoiceLine' "
			' The #KeyMap rows are read whether or not the save succeeded. Each entity's rows are
			' returned under their own data key, so the caller can match the keys it sent with the
			' keys the database assigned.
			d.RemoveParameters(False)
			dt = d.ExecuteDataTable(CommandType.Text, sqlText)
			data.Add("keyMapLines", dt)

			sqlText = "select * from #KeyMap where Entity = 'tCheckAppl' "
			d.RemoveParameters(False)
			dt = d.ExecuteDataTable(CommandType.Text, sqlText)
			data.Add("keyMapPrepayments", dt)

			sqlText = "select * from #KeyMap where Entity = 'tInvoiceCredit' "
			d.RemoveParameters(False)
			dt = d.ExecuteDataTable(CommandType.Text, sqlText)
			data.Add("keyMapCredits", dt)

			sqlText = "select * from #KeyMap where Entity = 'tInvoiceAdvanceBill' "
			d.RemoveParameters(False)
			dt = d.ExecuteDataTable(CommandType.Text, sqlText)
			data.Add("keyMapAdvanceBills", dt)

			' Auto-close is restored once the last temp-table read is done; the status change and
			' the detail reload below run with it back on.
			d.AutoCloseConnection = True

			' The new identity is returned as "key" and also becomes invoiceKey, so the status
			' change and the detail reload use the inserted row.
			If (eventKey > 0) Then
				response("key") = eventKey
				invoiceKey = eventKey
			End If

			'change the invoice status
			'Added this to the end so the Date Approved can also be logged
			If (newRecord And prevStatus = 1 And logEvent) Then
				' Runs only for a legacy insert that arrived approved (prevStatus 1) and saved
				' successfully. It sets status 4 and keeps at most the first 500 characters of the
				' approval comment.
				d.RemoveParameters(False)
				d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
				d.AddParameter("@Status", SqlDbType.Int, 16, 4, 0, 0)
				d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 500, Left(u.OverrideBlank(invoice("ApprovalComment")), 500), 0, 0)
				d.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceChangeStatus", True)
				' When ApprovalDate is present it is parsed with CDate and only its date part is
				' stored, overwriting ApprovedDate after the status change.
				If Not u.OverrideBlank(invoice("ApprovalDate"), "").Length <= 0 Then
					Dim approvedDate As Date = CDate(u.OverrideBlank(invoice("ApprovalDate"), ""))
					sqlText = "update tInvoice set ApprovedDate = @ApprovedDate where InvoiceKey = @InvoiceKey"
					d.RemoveParameters(False)
					d.AddParameter("@ApprovedDate", SqlDbType.SmallDateTime, 16, approvedDate.Date, 0, 0)
					d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
					d.ExecNonQuery(CommandType.Text, sqlText, True)
				End If
			End If

			'retrieve the header data
			d.RemoveParameters(False)
			' The saved invoice is always reloaded with all details. For a failed insert,
			' invoiceKey is still 0 at this point.
			d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
			d.AddParameter("@AllDetails", 1, 0, 0)
			ds = d.ExecuteDataset("sptInvoiceGetDetail")
			' Tables are taken by position from sptInvoiceGetDetail: 0 is the header, and 2, 3, 4,
			' 6, 7, 9 and 12 are the detail sets; tables 1, 5, 8, 10 and 11 are not added here.
			data.Add("invoice", ds.Tables(0))
			addTable(ds.Tables(2), "labor", "")
			addTable(ds.Tables(3), "expenses", "")
			addTable(ds.Tables(7), "prepayments", "") 'new
			addTable(ds.Tables(9), "credits", "") 'new
			addTable(ds.Tables(12), "splits", "") 'new
			addTable(ds.Tables(4), "invoicetaxes", "")
			addTable(ds.Tables(6), "addresses", "") 'new

			' return the address key
			data.Add("AddressKey", AddressKey)

			'End of the trip
			setEndTime()


			' Errors added along the way do not stop execution, so the response can hold both
			' errors and the reloaded data.
			Return response

		End Function


	End Class
End Namespace
