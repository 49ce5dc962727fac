' Handles status changes and a listing for credit card charges that arrive as remote requests.
' Rejecting, unapproving, posting and unposting are keyed by a voucher key. Each action follows
' the same sequence: initRequest fills parms, an access check runs, stored procedures run through
' the shared DB object, a negative DB.ReturnValue becomes an appendError entry (otherwise the
' event is logged), and setResponse builds the reply. DB parameters are shared between calls, so
' every query first clears them with RemoveParameters. The listing method builds SQL text instead
' of calling a stored procedure.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Imports MELVOTRO.Utilities
Imports WJAPI
Imports WJAPI.Delivery.Email
Imports System.Linq


Namespace WJAPP.Modules.Purchasing
Partial Public Class CreditCard : Inherits RemoteObjectHandler : Implements IValidation

#Region "Status Actions"

	''' <summary>
	''' Reads the voucher first to capture buyer, submitter, invoice and total, then sets status 3
	''' and clears the approved date. After that it logs the rejection, emails the buyer and
	''' submitter, and raises a status notification.
	''' </summary>
	Public Function reject(ByVal request As ASObject) As ASObject

		Dim sComment As String

		Dim lBoughtByKey As Int64
		Dim lSubmittedByKey As Int64
		Dim sInvoiceNumber As String
		Dim sVendorId As String
		Dim dTotal As Double
		' These start empty so that the Length checks further down still work when no voucher or
		' user row comes back.
		Dim sInvoiceDate As String = ""
		Dim approverEmail As String = ""

		' When initRequest fails, the response it prepared is returned unchanged.
		If Not initRequest(request) Then Return response

		' A blank VoucherKey is checked as key 0.
		If Not checkAccess("tVoucher", OverrideBlank(parms("VoucherKey"), 0, "")) Then Return setResponseAccessDenied()

		Dim voucherKey As Int64 = OverrideBlank(parms("VoucherKey"), 0, "")
		sComment = OverrideBlank(parms("ApprovalComments"), "")

		sInvoiceNumber = ""
		sVendorId = ""

		DB.RemoveParameters()
		DB.AddParameter("@VoucherKey", voucherKey)
		Dim CCChargeRow As DataRow = DB.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")
		' If no voucher row is found, the keys stay 0 and the strings stay empty, so the log text
		' carries no invoice number.
		If Not IsNothing(CCChargeRow) Then
			lBoughtByKey = OverrideNull(CCChargeRow("BoughtByKey"), 0)
			lSubmittedByKey = OverrideNull(CCChargeRow("SubmittedByKey"), 0)
			sInvoiceNumber = OverrideNull(CCChargeRow("InvoiceNumber"), "")
			dTotal = OverrideNull(CCChargeRow("VoucherTotal"), 0, 2)
			sInvoiceDate = OverrideNull(CCChargeRow("InvoiceDate"), "")
			sVendorId = OverrideNull(CCChargeRow("VendorID"), "")
		End If

		' approverEmail holds the buyer's address, taken from the BoughtByKey user row.
		Dim CCBoughtByRow = getUserRow(lBoughtByKey)
		If Not IsNothing(CCBoughtByRow) Then approverEmail = OverrideNull(CCBoughtByRow("Email"), "")

		' Update Voucher Status
		DB.RemoveParameters()
		' ApprovedDate is sent as DBNull, so a rejected voucher carries no approval date.
		DB.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
		DB.AddParameter("@Status", SqlDbType.SmallInt, 3)
		DB.AddParameter("@ApprovedDate", DBNull.Value)
		DB.AddParameter("@UserKey", SqlDbType.Int, userKey)
		DB.AddParameter("@ApprovalComments", sComment)
		DB.ExecNonQuery("sptVoucherUpdateStatus")

		' A negative return means the procedure refused the change. The error is tagged with the
		' voucher key and "creditCardApprovals", and no log entry or email is produced.
		If (DB.ReturnValue < 0) Then
			appendError(CStr(DB.ReturnValue), "row", CStr(voucherKey), "creditCardApprovals")
		Else
			' The comment is added only when one was given, for example "...was rejected with this
			' comment: wrong vendor".
			LogEvent(companyKey, userKey, "Credit Card Charge", voucherKey, ACTION_REJECTED, 0, "Credit Card Charge " & sInvoiceNumber & " was rejected" & IIf(sComment.Length > 0, " with this comment: " & sComment, ""), sInvoiceNumber, sVendorId)

			'AUTO SEND ANY NEEDED EMAIL
			Dim CCrow As New ASObject
			Dim xMail As New EmailV2(companyKey, userKey)
			' Mail is skipped when the buyer has no address or when the rejecting user is the
			' buyer.
			If approverEmail.Length > 0 Then
				If approverEmail <> userEmail Then
					CCrow("voucherTotal") = dTotal
					CCrow("invoiceDate") = sInvoiceDate

					With xMail
						' The email is built and sent only when processEmailPage returns a
						' positive value. CCrow supplies the total and invoice date to the page.
						If .processEmailPage(EmailV2.EmailType.mtCreditCardRejected, voucherKey, CCrow) > 0 Then
							.subject = .localizeSubject("|36873|Your credit card charge has been rejected|", EmailV2.EmailType.mtCreditCardRejected)
							' When the buyer also submitted the charge, one address is used.
							' Otherwise the buyer and submitter addresses are joined with a comma
							' into a single list.
							If lBoughtByKey = lSubmittedByKey Then
								.addTo(OverrideNull(approverEmail))
							Else
								Dim userEmail_Submitter As String = ""
								Dim userRow = getUserRow(lSubmittedByKey)
								If Not IsNothing(userRow) Then userEmail_Submitter = OverrideNull(userRow("Email"), "")
								.addMultipleTo(OverrideNull(approverEmail) & "," & OverrideNull(userEmail_Submitter))
							End If
							.from = userEmail
							.sendIndividual = True
							.sendMail("approvals", "", 0, "", 0, True, True)
						End If
					End With

				End If
			End If
		End If

		' The comment is echoed back in the reply whether or not the update succeeded.
		data("ApprovalComments") = sComment

		' The notification is raised only when neither the status update nor anything earlier in
		' the request has recorded an error.
		If Not errorsExist Then
			notificationApprovalStatusUpdate(companyKey, userKey, Utilities.NotificationType.CreditCardStatusUpdate, voucherKey, "rejected")
		End If

		Return setResponse()

	End Function

	''' <summary>
	''' Calls sptVoucherUnApprove and reports the resulting status. On success this is 1; on failure
	''' it is the status read beforehand, which is 1 if that column is null and 0 if no voucher row
	''' was found.
	''' </summary>
	Public Function unapprove(ByVal request As ASObject) As ASObject

		Dim iStatus As Integer

		If Not initRequest(request) Then Return response

		If Not checkAccess("tVoucher", OverrideBlank(parms("VoucherKey"), 0, "")) Then Return setResponseAccessDenied()

		Dim sInvoiceNumber As String = ""
		Dim sVendorId As String = ""
		Dim voucherKey As Int64 = OverrideBlank(parms("VoucherKey"), 0, "")

		DB.RemoveParameters()
		DB.AddParameter("@VoucherKey", voucherKey)
		Dim CCChargeRow As DataRow = DB.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")
		If Not IsNothing(CCChargeRow) Then
			sInvoiceNumber = OverrideNull(CCChargeRow("InvoiceNumber"), "")
			sVendorId = OverrideNull(CCChargeRow("VendorID"), "")
			iStatus = CInt(OverrideNull(CCChargeRow("Status"), 1))
		End If

		DB.RemoveParameters()
		DB.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)

		DB.ExecNonQuery("sptVoucherUnApprove")
		If (DB.ReturnValue < 0) Then
			' Codes -1 through -6 are passed on as their own text. Any other negative code adds no
			' error, so the reply looks successful while keeping the old status.
			Select Case DB.ReturnValue
				Case -1
					appendError("-1", "row")
				Case -2
					appendError("-2", "row")
				Case -3
					appendError("-3", "row")
				Case -4
					appendError("-4", "row")
				Case -5
					appendError("-5", "row")
				Case -6
					appendError("-6", "row")
			End Select
		Else
			LogEvent(companyKey, userKey, "Credit Card Charge", voucherKey, ACTION_UNAPPROVED, 0, "Credit Card Charge " & sInvoiceNumber & " was unapproved", sInvoiceNumber, sVendorId)
			' A successful unapprove always reports status 1, without reading the voucher again.
			iStatus = 1
		End If

		data.Add("status", iStatus)

		Return setResponse()

	End Function

#End Region

#Region "Post / Unposting"

	''' <summary>
	''' Posts the voucher to the GL through spGLPostVoucher. The close date is worked out in advance
	''' only so that a posting error can include it in the message.
	''' </summary>
	Public Function post(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		If Not checkAccess("tVoucher", OverrideBlank(parms("VoucherKey"), 0, "")) Then Return setResponseAccessDenied()

		Dim voucherKey As Int64 = OverrideBlank(parms("VoucherKey"), 0, "")

		Dim sInvoiceNumber As String = ""
		Dim sVendorID As String = ""
		' The invoice number and vendor ID for the log come from the request header, not from the
		' database as in reject.
		Dim header As ASObject = parms("header")
		Dim lGLCompanyKey As Int64 = OverrideBlank(header("GLCompanyKey"), 0, "")
		sInvoiceNumber = OverrideBlank(header("InvoiceNumber"), "")
		sVendorID = OverrideBlank(header("VendorID"), "")

		Dim row As DataRow = getPreferenceRow(companyKey)
		Dim lCulture As Long = OverrideNull(row("Culture"), 1033)
		Dim glCloseDate As String
		' A per-GL-company close date is used only when the preference flag equals 1 and a GL
		' company key is positive. For example, flag 1 with key 0 falls back to the company-wide
		' GLClosedDate column.
		If OverrideNull(row("MultiCompanyClosingDate"), 0) = 1 And lGLCompanyKey > 0 Then
			row = getGLCompanyRow(lGLCompanyKey)
			glCloseDate = OverrideNull(row("GLCloseDate"), "")
		Else
			glCloseDate = OverrideNull(row("GLClosedDate"), "")
		End If

		' Exceptions are turned into row errors, so the caller still receives a normal response.
		Try
			DB.RemoveParameters()
			DB.AddParameter("@CompanyKey", companyKey)
			DB.AddParameter("@VoucherKey", voucherKey)
			DB.AddParameter("@UserKey", userKey)

			DB.ExecNonQuery("spGLPostVoucher")

			If (DB.ReturnValue < 0) Then
				' The negative code and the localized close date are passed to
				' GetPostingErrorMessage, which builds the message text.
				appendError(f.GetPostingErrorMessage("VOUCHER", CInt(DB.ReturnValue), ToLocalDate(glCloseDate, CInt(lCulture))), "row")
			Else
				LogEvent(userKey, "Credit Card Charge", voucherKey, ACTION_POSTED, 0, "Credit Card Charge " & sInvoiceNumber & " was posted.", sInvoiceNumber, sVendorID)
			End If
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try

		Return setResponse()

	End Function

	''' <summary>
	''' Reverses a posting through spGLUnPostVoucher, with the same close-date selection as post.
	''' There is no Try block here, so exceptions are not caught.
	''' </summary>
	Public Function unpost(ByVal request As ASObject) As ASObject
		Dim lGLCompanyKey As Int64

		If Not initRequest(request) Then Return response

		If Not checkAccess("tVoucher", OverrideBlank(parms("VoucherKey"), 0, "")) Then Return setResponseAccessDenied()

		Dim voucherKey As Int64 = OverrideBlank(parms("VoucherKey"), 0, "")

		Dim header As ASObject = parms("header")
		Dim sInvoiceNumber As String = OverrideBlank(header("InvoiceNumber"), "")
		Dim sVendorID As String = OverrideBlank(header("VendorID"), "")
		lGLCompanyKey = OverrideBlank(header("GLCompanyKey"), 0, "")

		Dim row As DataRow = getPreferenceRow(companyKey)
		Dim lCulture As Long = OverrideNull(row("Culture"), 1033)
		Dim glCloseDate As String
		If OverrideNull(row("MultiCompanyClosingDate"), 0) = 1 And lGLCompanyKey > 0 Then
			row = getGLCompanyRow(lGLCompanyKey)
			glCloseDate = OverrideNull(row("GLCloseDate"), "")
		Else
			glCloseDate = OverrideNull(row("GLClosedDate"), "")
		End If

		DB.RemoveParameters()
		DB.AddParameter("@VoucherKey", voucherKey)
		DB.AddParameter("@UserKey", userKey)

		DB.ExecNonQuery("spGLUnPostVoucher")

		' Only -3 (before the GL close date) and -4 (a cleared GL transaction) produce messages.
		' Other negative codes return no error and write no log entry.
		If (DB.ReturnValue < 0) Then
			'error was generated.
			Select Case DB.ReturnValue
				Case -3
					appendError("This vendor invoice can not be unposted prior to the GL closing date of " & ToLocalDate(glCloseDate, CInt(lCulture)), "row")
				Case -4
					appendError("This vendor invoice can not be unposted because a GL transaction has been cleared", "row")
			End Select
		Else
			LogEvent(userKey, "Credit Card Charge", voucherKey, ACTION_UNPOSTED, 0, "Credit Card Charge " & sInvoiceNumber & " was unposted", sInvoiceNumber, sVendorID)
		End If

		Return setResponse()

	End Function

#End Region

	''' <summary>
	''' Lists charges whose delivery option is 2 or 3, either not yet sent to the vendor or sent but
	''' not yet viewed. The list is narrowed by GL company access, ownership rights and optional
	''' search text.
	''' </summary>
	Public Function loadCCChargesNotSentNotViewed(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		If Not hasRight("purch_usecreditcard") Then Return setResponseAccessDenied()

		' Any value other than "NotSent" selects charges that were sent but not viewed.
		Dim sCCChargeType As String = OverrideBlank(parms("CCChargeType"), "NotSent")
		Dim sSearchText As String = OverrideBlank(parms("SearchText"), "")

		' Grid width settings are packaged only when the request is not flagged as already loaded.
		If Not loaded("loaded") Then
			packageSetup(data, "CCCNotSentNotViewedGridWidths", "adminUserSettings", "", "", "")
		End If

		Dim RestrictToGLCompany As Int64 = 0
		Dim row As DataRow = getPreferenceRow(companyKey)
		If Not row Is Nothing Then RestrictToGLCompany = OverrideNull(row("RestrictToGLCompany"), 0)

		Dim userId As String = ""
		row = getUserRow(userKey)
		If Not row Is Nothing Then userId = OverrideNull(row("UserID"), "")

		Dim sSQL As String = "select CompanyKey, GLCompanyKey, VoucherKey, CCDeliveryOption, [Delivery Option] as DeliveryOptionName " & vbCrLf
		sSQL &= ", [Card Number] as CardNumber,  [Card Name] as CardName " & vbCrLf
		sSQL &= ", VendorKey,  [Vendor Name] as VendorName,  [Vendor ID] as VendorID,  [Vendor Full Name] as VendorFullName " & vbCrLf
		sSQL &= " , BoughtByKey, [Purchased By Name] as PurchasedByName " & vbCrLf
		sSQL &= " , BoughtFromKey, [Purchased From] as PurchasedFrom " & vbCrLf
		sSQL &= " , [Unique Reference Number] as ReferenceNumber " & vbCrLf
		sSQL &= " , [Charge Amount] as ChargeAmount, [Charge Amount Open] as ChargeAmountOpen " & vbCrLf
		sSQL &= " , [Charge Status] as ChargeStatus " & vbCrLf
		sSQL &= " , [Date Sent to Vendor] as DateSentToVendor " & vbCrLf
		sSQL &= " from vListing_CCCharge " & vbCrLf
		sSQL &= " where CompanyKey = " & companyKey & " " & vbCrLf
		sSQL &= " and (CCDeliveryOption = 2 OR CCDeliveryOption = 3) " & vbCrLf
		If sCCChargeType = "NotSent" Then
			sSQL &= " and [Date Sent to Vendor] IS NULL " & vbCrLf
		Else
			sSQL &= " and [Date Sent to Vendor] IS NOT NULL and [Date Viewed by Vendor] is null " & vbCrLf
		End If
		' When the preference value is 1, rows are limited to the GL companies the current user
		' can access according to tUserGLCompanyAccess.
		If RestrictToGLCompany = 1 Then
			sSQL &= " and (GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ")) "
		End If
		' Users without this right see only charges they bought themselves.
		If Not hasRight("purch_editothercreditcardcharge") Then
			sSQL &= " and BoughtByKey = " & userKey
		End If
		' The search text goes through DBSafe, is uppercased and then matched as a substring of
		' four columns. For example, "acme" becomes LIKE '%ACME%' in each of them.
		If sSearchText.Length > 0 Then
			sSearchText = DBSafe(sSearchText).ToUpper()
			sSQL &= " AND (UPPER([Card Number]) LIKE '%" & sSearchText & "%' " & vbCrLf
			sSQL &= "   or UPPER([Vendor Full Name]) LIKE '%" & sSearchText & "%' " & vbCrLf
			sSQL &= "   or UPPER([Purchased From]) LIKE '%" & sSearchText & "%' " & vbCrLf
			sSQL &= "   or UPPER([Purchased By Name]) LIKE '%" & sSearchText & "%' " & vbCrLf
			sSQL &= ")"

		End If

		' Parameters left over from earlier queries are cleared, even though this text query uses
		' none.
		DB.RemoveParameters()
		dt = DB.ExecuteDataTable(CommandType.Text, sSQL)

		' The rows are returned as table "ccc", along with the current user's ID.
		addTable(dt, "ccc")

		data.Add("UserID", userId)

		Return setResponse()

	End Function

End Class
End Namespace
