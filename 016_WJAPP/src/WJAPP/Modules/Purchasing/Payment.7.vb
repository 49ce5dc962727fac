' Methods of the Payment remote handler unpost and void payments through stored procedures, report
' whether a payment's transaction has cleared, remove prepayments, and export selected payments as
' a fixed-width positive-pay file or an ISO 20022 pain.001 credit transfer XML file. Each public
' entry point returns at once if initRequest fails; otherwise it reads its inputs from parms,
' clears the shared data helper d's parameters before each command, records failures with
' appendError and finishes with setResponse. The shared dt field carries the payment rows from
' createPositivePayFile into createFlatFile, and holds the payment rows while createPAINFile
' writes its XML. A successful unpost or void logs an event and calls paymentUpdatedRTN to send
' back the refreshed payment.
Imports System.Xml

Namespace WJAPP.Modules.Purchasing
	
	Partial Public Class Payment
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Implements GALTEVIO.Framework.IValidation

		Public Function unpostPayment(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

			' ******************************************************************************
			' Set up initial variables we'll be using thru out the procedure.
			' ******************************************************************************
			Dim i As Long
			Dim accountnumber As String
			Dim vendorID As String
			Dim openPeriodDate As String
			Dim glCompanyKey As Long
			Dim intCashAccountKey As Long
			Dim intTransactionKey As Long

			If Not initRequest(request, True, False) Then Return response
			Dim functions As New GALTEVIO.Framework.Functions
			Dim row As DataRow
			' i holds the payment key for the whole procedure; it is not a loop counter.
			i = u.OverrideBlank(parms("PaymentKey"), 0L, "")
			accountnumber = u.OverrideBlank(parms("CheckNumber"))
			vendorID = u.OverrideBlank(parms("VendorID"))
			glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), 0L, "")
			intCashAccountKey = u.OverrideBlank(parms("CashAccountKey"), 0L, "")

			' get transaction key
			d.RemoveParameters(False)
			' Looks up the credit-side PAYMENT transaction posted to the given cash account.
			' ISNULL turns a null GLCompanyKey into 0, so a glCompanyKey of 0 matches rows that
			' have no GL company.
			row = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tTransaction (nolock)" & vbCrLf & "                        WHERE PostSide = 'C' AND Entity = 'PAYMENT' AND GLAccountKey = " & intCashAccountKey.ToString & vbCrLf & "                        AND EntityKey = " & i.ToString & " AND ISNULL(GLCompanyKey, 0) = " & glCompanyKey.ToString)
			' When no row is found, intTransactionKey keeps its default of 0, and that 0 is still
			' returned as TransactionKey.
			If d.Populated Then
				intTransactionKey = row("TransactionKey")
			End If
			data.Add("TransactionKey", intTransactionKey)

			' We need to determine if we have a closing date override.
			row = functions.GetPreferenceRow(companyKey)
			Dim culture As Long = u.OverrideNull(row("Culture"), 1033L)
			' The per-GL-company closing date is used only when the preference flag equals 1 and a
			' GL company key was supplied. Otherwise the date comes from the preference row.
			If u.OverrideNull(row("MultiCompanyClosingDate"), 0L) = 1 And glCompanyKey > 0 Then
				row = functions.GetGLCompanyRow(glCompanyKey)
				openPeriodDate = u.OverrideNull(row("GLCloseDate"), "")
			Else
				openPeriodDate = u.OverrideNull(row("GLClosedDate"), "")
			End If

			' ******************************************************************************
			' try to Unpost the check
			' ******************************************************************************
			d.RemoveParameters(False)
			d.AddParameter("@PaymentKey", SqlDbType.Int, i)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.ExecNonQuery("spGLUnPostPayment")
			' On any negative return, the code stops before logging or refreshing. Codes -1 to -4
			' are passed back as the error text; for example, -3 appends "-3". A value such as -5
			' appends nothing but still returns early.
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -4
						appendError("-4", "row", "", "")
					Case -3
						appendError("-3", "row", "", "")
					Case -2
						appendError("-2", "row", "", "")
					Case -1
						appendError("-1", "row", "", "")
				End Select
				Return setResponse()
			End If

			' ******************************************************************************
			' Log unposting
			' ******************************************************************************
			functions.LogEvent(userKey, "Payment", i, "Unposted", 0, "Payment " & accountnumber & " was unposted", accountnumber, vendorID, 0L)

			' ******************************************************************************
			' Return all information related to the PaymentKey passed.
			' ******************************************************************************
			Me.paymentUpdatedRTN(i)

			' ******************************************************************************
			' Return response object to the browser
			' ******************************************************************************
			Return setResponse()
		End Function

		Public Function voidPayment(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

			' ******************************************************************************
			' Validate that there is no reason to not void the payment
			' ******************************************************************************
			If Not initRequest(request, True, False) Then Return response

			Dim functions As New GALTEVIO.Framework.Functions

			' The -9999 starting value is always replaced by the procedure's return value before
			' it is used.
			Dim success As Long = -9999

			Dim paymentKey As Long
			Dim checkNumber As String
			Dim vendorID As String
			paymentKey = u.OverrideBlank(parms("paymentKey"), 0L, "")
			checkNumber = u.OverrideBlank(parms("checkNumber"))
			vendorID = u.OverrideBlank(parms("vendorID"))

			' ******************************************************************************
			' Procedure to void the payment
			' ******************************************************************************
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey)
			' The void date is today's date only. Converting through ToShortDateString drops the
			' time of day.
			d.AddParameter("@VoidDate", SqlDbType.SmallDateTime, Now.ToShortDateString)
			d.ExecNonQuery("sptPaymentVoid")

			success = d.ReturnValue

			' Error checking on return value
			If success < 0 Then
				Select Case d.ReturnValue
					Case -99 ' Can not void a vendor that is not yours
						appendError("-99", "row", "", "")
					Case -2 ' Payment is already void
						appendError("-2", "row", "", "")
					Case -1 ' No payment found
						appendError("-1", "row", "", "")
				End Select
			Else
				' ******************************************************************************
				' Log voiding
				' ******************************************************************************
				functions.LogEvent(userKey, "Payment", paymentKey, "Void", 0, "Payment " & checkNumber & " was voided", checkNumber, vendorID, 0L)

				' ******************************************************************************
				' Return all information related to the PaymentKey passed.
				' ******************************************************************************
				Me.paymentUpdatedRTN(paymentKey)
			End If
			' The key holds the raw return value in both branches, so the caller receives the
			' failure code as well as a success value.
			response("key") = success

			' ******************************************************************************
			' Return response object to the browser
			' ******************************************************************************
			Return setResponse()
		End Function

		Public Function isTransactionCleared(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			Dim paymentKey As Long

			If Not initRequest(request, True, False) Then Return response

			paymentKey = u.OverrideBlank(parms("paymentKey"), 0L, "")

			d.RemoveParameters(False)
			d.AddParameter("@Entity", "PAYMENT", 0, 0)
			d.AddParameter("@EntityKey", paymentKey, 0, 0)
			d.ExecNonQuery(CommandType.StoredProcedure, "sptGLAccountRecIsCleared", True)
			' The stored procedure's return value is passed straight back as IsCleared, with no
			' conversion.
			data.Add("IsCleared", d.ReturnValue)

			Return setResponse()
		End Function

		Public Function removePrePayments(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			Dim paymentKey As Long

			If Not initRequest(request, True, False) Then Return response

			paymentKey = u.OverrideBlank(parms("paymentKey"), 0L, "")

			d.RemoveParameters(False)
			d.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey)
			d.AddParameter("@UserKey", SqlDbType.Int, userKey)
			' The procedure's return value is not checked, so this call never adds an error to the
			' response.
			d.ExecNonQuery("sptPaymentRemovePrepayments")

			Return setResponse()
		End Function

		Public Function createPositivePayFile(ByVal request As Object) As Object

			If Not Me.initRequest(request, True, False) Then Return response

			' KeyList produces a comma-separated key list, or the text "NULL" when nothing was
			' selected; that text is checked below.
			Dim paymentKeys As String = u.KeyList(parms("PaymentKeys"))

			' The edit-permission check runs on the whole key list before any payment data is
			' read.
			If Not Me.canEditPayments(paymentKeys) Then Return MyBase.setResponseAccessDenied()

			Dim positivePayKeys() As String = paymentKeys.Split(","c)
			Dim flatFileKey As Long = parms("FlatFileKey")
			Dim sqlString As String
			Dim fileName As String
			Dim runManager As GALTEVIO.Reports.Framework.ReportRunManager

			' The query joins the vendor company and the cash GL account to get the bank account
			' and routing numbers. VoidedPayment is 1 when a payment's VoidPaymentKey equals its
			' own key. PayToName is replaced by the vendor's DBA when UseDBAForPayment is 1.
			sqlString = "SELECT p.PaymentKey, p.CompanyKey, p.CashAccountKey, p.ClassKey, p.PaymentDate, p.PostingDate, p.CheckNumber, p.CheckNumberTemp, p.VendorKey, " & _
			             "p.AddressKey, p.PayToAddress1, p.PayToAddress2, p.PayToAddress3, p.PayToAddress4, p.PayToAddress5, p.Memo, p.PaymentAmount, p.Posted, " & _
			             "p.VoidPaymentKey, p.UnappliedPaymentAccountKey, p.GLCompanyKey, p.OpeningTransaction, p.RecurringParentKey, gla.BankAccountNumber, " & _
			             "gla.BankRoutingNumber, gla.AccountNumber, gla.AccountName, c.VendorID, " & _
			             "c.CompanyName As VendorName, CASE ISNULL(VoidPaymentKey, 0) When PaymentKey Then 1 Else 0 End As [VoidedPayment], " & _
			             "CASE c.UseDBAForPayment WHEN 1 THEN c.DBA ELSE p.PayToName END AS PayToName FROM tPayment p (nolock) INNER JOIN tCompany c (nolock) ON " & _
			             "p.VendorKey = c.CompanyKey INNER JOIN tGLAccount gla (nolock) ON p.CashAccountKey = gla.GLAccountKey WHERE " & _
			             "p.CompanyKey = " & companyKey & " AND PaymentKey In ("

			If paymentKeys = "NULL" Then appendError("No payments have been selected", "row", "", "")

			' The loop appends each key and closes the list after the last one. For example, keys
			' "12,15" give "... In (12, 15) ORDER BY VoidedPayment", which puts non-voided
			' payments first.
			For i As Integer = 0 To positivePayKeys.Length - 1

				sqlString &= positivePayKeys(i).ToString()

				If i < positivePayKeys.Length - 1 Then

					sqlString &= ", "

				Else

					sqlString &= ") ORDER BY VoidedPayment"

				End If

			Next

			' When the list is "NULL", an error already exists, so no report run or file is
			' created.
			If Not errorsExist Then

				runManager = New GALTEVIO.Reports.Framework.ReportRunManager()

				' The user's settings are loaded so that their culture and time zone are passed to
				' the report run.
				s.Load("user", userKey, False)

				runManager.initReport(companyKey, userKey, s.Culture, s.TimeZoneIndex, False, "", 0L, False, False)

				d.RemoveParameters(False)
				dt = d.ExecuteDataTable(CommandType.Text, sqlString)

				' createFlatFile reads the payment rows through its parameter, then overwrites the
				' shared dt with the layout table.
				fileName = Me.createFlatFile(flatFileKey, dt, runManager)

				response("fileName") = fileName

			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Builds the positive-pay text file from the flat-file definition and returns its name, or
		''' an empty string when errors exist.
		''' </summary>
		Private Function createFlatFile(ByVal flatFileKey As Long, ByVal paymentData As DataTable, ByVal runMgr As GALTEVIO.Reports.Framework.ReportRunManager) As String
			Dim ds As DataSet
			d.RemoveParameters()
			d.AddParameter("@FlatFileKey", flatFileKey)
			ds = d.ExecuteDataset("sptFlatFileGet")

			Dim positivePay As GALTEVIO.Reports.Framework.FixedWidthReport = New GALTEVIO.Reports.Framework.FixedWidthReport(paymentData, runMgr, "positive_pay", response)

			' The second table (index 1) returned by sptFlatFileGet is the field layout. Record
			' type codes 2, 1 and 3 in that layout map to header, detail and footer records.
			dt = ds.Tables(1) 'This table is layout of the records we will add to our data file
			positivePay.addRecordType(2, "Header")
			positivePay.addRecordType(1, "Detail")
			positivePay.addRecordType(3, "Footer")

			positivePay.loadFieldStructure(dt)

			' Rows are loaded only when the field layout is valid. createTextFile still runs
			' unless an error has been recorded.
			If positivePay.ValidFieldSet Then positivePay.loadData()

			If Not errorsExist Then
				Return positivePay.createTextFile()
			End If
			Return ""
		End Function

		Public Function createPAINFile(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			Dim paymentKeys As String
			Dim companyRow As DataRow
			Dim accountRow As DataRow
			Dim outputType As Integer
			Dim monthPart As String
			Dim dayPart As String
			Dim hourPart As String
			Dim minutePart As String
			Dim secondPart As String
			Dim dateString As String
			Dim timeString As String
			Dim fileName As String
			Dim messageID As String
			Dim vendorKey As Long
			Dim folderName As String
			Dim folderPath As String
			Dim sqlString As String
			Dim invoiceView As DataView
			Dim payToName As String
			Dim settings As XmlWriterSettings
			Dim invoiceNumbers As String

			If Not initRequest(request, True, False) Then Return response

			paymentKeys = u.KeyList(parms("PaymentKeys"))

			If Not canEditPayments(paymentKeys) Then Return MyBase.setResponseAccessDenied()

			companyRow = f.GetCompanyRow(companyKey)
			accountRow = f.GetAccountRow(u.OverrideBlank(parms("GLAccountKey"), 0L, ""))
			outputType = u.OverrideBlank(parms("PAINOutputType"), 0L, "")

			' Each date part is zero-padded to two digits; for example, month 3 becomes "03".
			' dateString is year-month-day with dashes, and timeString is "T" followed by hours,
			' minutes and seconds joined by colons.
			monthPart = IIf(Now.Month.ToString.Length = 1, "0", "") & Now.Month.ToString
			dayPart = IIf(Now.Day.ToString.Length = 1, "0", "") & Now.Day.ToString
			hourPart = IIf(Now.Hour.ToString.Length = 1, "0", "") & Now.Hour.ToString
			minutePart = IIf(Now.Minute.ToString.Length = 1, "0", "") & Now.Minute.ToString
			secondPart = IIf(Now.Second.ToString.Length = 1, "0", "") & Now.Second.ToString
			dateString = Now.Year.ToString & "-" & monthPart & "-" & dayPart
			timeString = "T" & hourPart & ":" & minutePart & ":" & secondPart
			fileName = "PAIN001_" & dateString & "-" & hourPart & minutePart & secondPart & ".xml"
			messageID = ""
			vendorKey = -1
			' The folder name combines the user key, the date, the time and the milliseconds, so
			' separate requests write into separate folders.
			folderName = userKey & "_" & dateString & "-" & hourPart & minutePart & secondPart & Now.Millisecond.ToString
			folderPath = ""
			sqlString = ""

			If paymentKeys = "NULL" Then appendError("No payments have been selected", "row", "", "")

			' The chosen GL account must exist and belong to the current company. Otherwise access
			' is denied before any file work starts.
			If accountRow Is Nothing OrElse Not u.OverrideBlank(accountRow("CompanyKey"), 0L, "") = companyKey Then Return MyBase.setResponseAccessDenied()

			' The message ID is the first selected payment key; for example, "12,15" gives "12".
			messageID = paymentKeys.Split(","c)(0)

			If Not errorsExist Then
				Try
					' Ordering by VendorKey keeps each vendor's payments together. The PmtInf
					' grouping below depends on this order.
					sqlString = "SELECT *, CASE ISNULL(VoidPaymentKey, 0) WHEN PaymentKey THEN 1 ELSE 0 END AS [VoidedPayment] FROM tPayment p (nolock) INNER JOIN tCompany v (nolock) ON p.VendorKey = v.CompanyKey WHERE p.CompanyKey = " & companyKey & " AND PaymentKey IN (" & paymentKeys & ") ORDER BY VendorKey, PayToName, VoidedPayment"
					d.RemoveParameters(False)
					dt = d.ExecuteDataTable(CommandType.Text, sqlString)

					' Invoice rows for all selected payments are fetched once and filtered per
					' payment while the XML is written.
					sqlString = "SELECT pd.PaymentKey, v.InvoiceNumber, v.InvoiceDate, v.VoucherTotal FROM tPaymentDetail pd (nolock) INNER JOIN tVoucher v (nolock) ON pd.VoucherKey = v.VoucherKey WHERE v.CompanyKey = " & companyKey & " AND PaymentKey IN (" & paymentKeys & ")"
					d.RemoveParameters(False)
					invoiceView = d.ExecuteDataView(CommandType.Text, sqlString)

					folderPath = System.Web.HttpContext.Current.Server.MapPath("report_files/" & folderName)
					If Not System.IO.Directory.Exists(folderPath) Then System.IO.Directory.CreateDirectory(folderPath)

					settings = New XmlWriterSettings()
					settings.Indent = True

					Using writer As XmlWriter = XmlWriter.Create(folderPath & "\" & fileName, settings)
						With writer
							.WriteStartDocument()
							' The root element uses the pain.001.001.03 namespace.
							.WriteStartElement("Document", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03")
							.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
							.WriteStartElement("CstmrCdtTrfInitn")

							' Group header
							.WriteStartElement("GrpHdr")
							.WriteElementString("MsgId", messageID)
							.WriteElementString("CreDtTm", dateString & timeString)
							' NbOfTxs counts every returned row, including voided payments.
							.WriteElementString("NbOfTxs", dt.Rows.Count.ToString)
							.WriteStartElement("InitgPty")
							.WriteElementString("Nm", CStr(companyRow("CompanyName")))
							.WriteStartElement("Id")
							.WriteStartElement("OrgId")
							' Output type 0 writes the company BIC as BICOrBEI. Any other type
							' writes the same value under Othr/Id.
							If outputType = 0 Then
								.WriteElementString("BICOrBEI", u.OverrideBlank(companyRow("BIC")))
							Else
								.WriteStartElement("Othr")
								.WriteElementString("Id", u.OverrideBlank(companyRow("BIC")))
								.WriteEndElement()
							End If
							' These four calls close OrgId, Id, InitgPty and GrpHdr in that order.
							.WriteEndElement()
							.WriteEndElement()
							.WriteEndElement()
							.WriteEndElement()

							For Each row As DataRow In dt.Rows
								payToName = CStr(row("PayToName"))
								' The payee name is cut to at most 140 characters.
								payToName = payToName.Substring(0, IIf(payToName.Length > 140, 140, payToName.Length))

								' Start a new payment information block for each vendor
								If row("VendorKey") <> vendorKey Then
									If vendorKey > 0 Then .WriteEndElement()
									vendorKey = CLng(row("VendorKey"))

									.WriteStartElement("PmtInf")
									.WriteElementString("PmtInfId", CStr(row("PaymentKey")))
									.WriteElementString("PmtMtd", "TRF")
									.WriteElementString("BtchBookg", "false")
									.WriteStartElement("PmtTpInf")
									.WriteStartElement("SvcLvl")
									.WriteElementString("Cd", "SEPA")
									.WriteEndElement()
									.WriteEndElement()
									.WriteElementString("ReqdExctnDt", u.FormatICSDate(CDate(row("PaymentDate")), False, "-", ""))
									.WriteStartElement("Dbtr")
									.WriteElementString("Nm", u.OverrideBlank(companyRow("CompanyName")))
									.WriteStartElement("PstlAdr")
									.WriteElementString("Ctry", u.OverrideBlank(companyRow("CountryCode")))
									.WriteEndElement()
									.WriteEndElement()
									.WriteStartElement("DbtrAcct")
									.WriteStartElement("Id")
									.WriteElementString("IBAN", u.OverrideBlank(accountRow("IBAN")))
									.WriteEndElement()
									.WriteEndElement()
									.WriteStartElement("DbtrAgt")
									.WriteStartElement("FinInstnId")
									.WriteElementString("BIC", u.OverrideBlank(accountRow("BIC")))
									.WriteStartElement("PstlAdr")
									.WriteElementString("Ctry", u.OverrideBlank(accountRow("CountryCode")))
									.WriteEndElement()
									.WriteEndElement()
									.WriteEndElement()
									.WriteElementString("ChrgBr", "SLEV")
								End If

								' Credit transfer transaction
								.WriteStartElement("CdtTrfTxInf")
								.WriteStartElement("PmtId")
								' InstrId follows the same pattern as the CheckNumberTemp update
								' below; for example, message 12 and payment 15 give "PAIN-12-15".
								.WriteElementString("InstrId", CStr("PAIN-" & messageID & "-" & row("PaymentKey")))
								.WriteElementString("EndToEndId", CStr(row("PaymentKey")))
								.WriteEndElement()
								.WriteStartElement("Amt")
								.WriteStartElement("InstdAmt")
								' The currency is always written as EUR, whatever the payment data
								' holds.
								.WriteAttributeString("Ccy", "EUR")
								.WriteString(CStr(row("PaymentAmount")))
								.WriteEndElement()
								.WriteEndElement()
								.WriteStartElement("CdtrAgt")
								.WriteStartElement("FinInstnId")
								.WriteElementString("BIC", u.OverrideBlank(row("BIC")))
								.WriteStartElement("PstlAdr")
								.WriteElementString("Ctry", u.OverrideBlank(row("CountryCode")))
								.WriteEndElement()
								.WriteEndElement()
								.WriteEndElement()
								.WriteStartElement("Cdtr")
								.WriteElementString("Nm", payToName)
								.WriteEndElement()
								.WriteStartElement("CdtrAcct")
								.WriteStartElement("Id")
								.WriteElementString("IBAN", CStr(row("IBAN")))
								.WriteEndElement()
								.WriteEndElement()

								' Remittance information from the invoices paid
								invoiceView.RowFilter = "PaymentKey = " & row("PaymentKey")
								If invoiceView.Count > 0 Then
									invoiceNumbers = ""
									.WriteStartElement("RmtInf")
									For Each invoiceRow As DataRowView In invoiceView
										If invoiceNumbers.Length > 0 Then invoiceNumbers &= ", "
										invoiceNumbers = invoiceNumbers & invoiceRow("InvoiceNumber")
									Next
									' A single invoice gets a singular label; several get
									' "Number(s)". The combined text is then cut to 105
									' characters.
									If invoiceView.Count = 1 Then
										invoiceNumbers = "Invoice Number: " & invoiceNumbers
									Else
										invoiceNumbers = "Invoice Number(s): " & invoiceNumbers
									End If
									.WriteElementString("Ustrd", invoiceNumbers.Substring(0, IIf(invoiceNumbers.Length > 105, 105, invoiceNumbers.Length)))
									.WriteEndElement()
								End If

								' Closes CdtTrfTxInf. The PmtInf stays open for further payments
								' to the same vendor.
								.WriteEndElement()
							Next

							' Closes the last vendor's PmtInf, then CstmrCdtTrfInitn and Document.
							.WriteEndElement()
							.WriteEndElement()
							.WriteEndElement()
							.WriteEndDocument()
						End With
					End Using

					' CheckNumberTemp is stamped only after the XML file has been written, so an
					' exception during writing leaves it unchanged. LTRIM removes the leading
					' spaces that STR pads in.
					sqlString = "UPDATE tPayment SET CheckNumberTemp = 'PAIN-" & messageID & "-' + LTRIM(STR(PaymentKey)) WHERE PaymentKey IN (" & paymentKeys & ") AND CompanyKey = " & companyKey
					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, sqlString, True)

					' The download link points to the file through the per-request folder created
					' above.
					response("fileDownload") = "reports/fileDownload.aspx?ReportFileName=../report_files/" & folderName & "/" & fileName
				Catch ex As Exception
					' Any exception from the queries, the file writing or the update becomes an
					' error message in the response.
					appendError(ex.Message, "row", "", "")
				End Try
			End If

			Return setResponse()
		End Function

	End Class
End Namespace
