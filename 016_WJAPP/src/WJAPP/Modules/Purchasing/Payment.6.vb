' Handles client requests for payments. It can turn a GL account's ABA bank settings on or off,
' assign temporary check numbers and run the check print report, and confirm printed checks. It
' can also delete payments or payment lines, change the payment type of many payments at once, and
' post a payment to the GL. Each entry point first calls initRequest, which fills parms, data and
' response. It then runs SQL or stored procedures through the shared d session, clearing
' parameters before each call, records failures with appendError, and returns through setResponse.
' Check printing takes two calls: setTempCheckNumbers first, then confirmCheckPrint once the
' checks have printed.
Imports System.Web
Imports GALTEVIO.Framework
Imports System.Data
Imports GALTEVIO.Reports
Imports com.TheSilentGroup.Fluorine
Imports WJ.Configuration
Imports WJAPP.Modules.Connector
Imports WJAPP.Modules.Connector.Payment
Namespace WJAPP.Modules.Purchasing
Partial Public Class Payment
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

	''' <summary>
	''' Writes or clears the ABA bank fields on one GL account, always filtered by CompanyKey as
	''' well as GLAccountKey, so a key from another company updates no rows.
	''' </summary>
	Public Function updateABA(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		Dim glaccountKey As Long = u.OverrideBlank(parms("GLAccountKey"))
		' The fallback value passed here is 1, so when the flag is blank the fields are written
		' rather than disabled.
		Dim abaEnabled As Integer = u.OverrideBlank(parms("ABAEnabled"), 1)
		Dim sql As String = ""
		If abaEnabled <> 0 Then
			sql = "UPDATE tGLAccount SET ABAEnabled = 1, ABAUserID = @ABAUserID, ABABankAbv = UPPER(@ABABankAbv), FIName = @FIName, BankAccountNumber = @BankAccountNumber, BankRoutingNumber = @BankRoutingNumber, ABACompanyName = @ABACompanyName WHERE GLAccountKey = @GLAccountKey AND CompanyKey = @CompanyKey"
		Else
			' Disabling clears only the flag and ABAUserID; the bank name, account and routing
			' numbers stay on the row.
			sql = "UPDATE tGLAccount SET ABAEnabled = 0, ABAUserID = NULL WHERE GLAccountKey = @GLAccountKey AND CompanyKey = @CompanyKey"
		End If

		Try
			d.RemoveParameters()
			d.AddParameter("@GLAccountKey", glaccountKey)
			d.AddParameter("@CompanyKey", companyKey)

			' The bank parameters are added only in the enabled branch because only that statement
			' has placeholders for them.
			If abaEnabled <> 0 Then
				d.AddParameter("@ABAUserID", u.OverrideBlank(parms("ABAUserID")))
				d.AddParameter("@ABABankAbv", u.OverrideBlank(parms("ABABankAbv")))
				d.AddParameter("@FIName", u.OverrideBlank(parms("FIName")))
				d.AddParameter("@BankAccountNumber", u.OverrideBlank(parms("BankAccountNumber")))
				d.AddParameter("@BankRoutingNumber", u.OverrideBlank(parms("BankRoutingNumber")))
				d.AddParameter("@ABACompanyName", u.OverrideBlank(parms("ABACompanyName")))
			End If

			d.ExecNonQuery(CommandType.Text, sql)
		Catch ex As Exception
			' The exception is recorded rather than rethrown, so the client receives it in the
			' response.
			appendError(ex.Message)
		End Try

		Return setResponse
	End Function

	''' <summary>
	''' Step one of check printing gives each selected payment a temporary number, counting up from
	''' NextCheckNumber inside one transaction. If every number succeeds it commits and returns the
	''' print checks report output; otherwise it rolls everything back.
	''' </summary>
	Function setTempCheckNumbers(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		Dim aryPaymentKeys As Array = parms("PaymentKeys")
		' Slots are filled only for payments that got a number; after an error the array is not
		' used, because the transaction is rolled back.
		Dim strPaymentKeys(aryPaymentKeys.Length - 1) As String

		Dim lngArrayIndex As Long = 0
		Dim lngNextCheckNum As Long = CLng(parms("NextCheckNumber"))
		Dim lngCheckStyle As Long = CLng(parms("CheckStyle"))

		'Used to Assign the Single Check Number
		Dim lngPaymentKey As Long

		'Assign Check Numbers
		d.AutoCloseConnection = False
		' The connection has to stay open between the per-payment procedure calls so that they all
		' share the one transaction; AutoCloseConnection is set back to True on both branches
		' below.
		d.BeginTransaction()

		'Loop through each payment setting Temporary Check Numbers
		For Each lngPaymentKey In aryPaymentKeys
			'Using each number so far so this will only select one
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, lngPaymentKey)
			' This parameter goes in as the candidate number and comes back negative when that
			' number already exists. For example, starting at 1001 with three payments gives 1001,
			' 1002 and 1003, and 1004 is returned as NextCheckNumber.
			d.AddParameter("@CheckNumber", SqlDbType.BigInt, ParameterDirection.InputOutput, 64, lngNextCheckNum)
			d.ExecNonQuery("sptPaymentTempAssignNextNumber")

			' A single clash stops the whole batch, since the starting number has to be changed
			' and the run repeated.
			If u.OverrideNull(d.Parameters("@CheckNumber").Value, 0) < 0 Then
				appendError("The check number " & lngNextCheckNum & " already exists. Please select a new starting number.")
				Exit For
			End If

			'Increase number of the counter            
			lngNextCheckNum += 1
			strPaymentKeys(lngArrayIndex) = lngPaymentKey
			lngArrayIndex += 1
		Next lngPaymentKey

		'Commit Transaction
		If Not (errorsExist) Then
			'Commit Temp Check Numbers
			d.CommitTransaction()
			d.CloseConnection()
			d.AutoCloseConnection = True

			'*********  Print Check Change *******
			Dim request2 As New GALTEVIO.Framework.RemoteObjectRequest(request)
			request2.clearParams()
			' The report expects the payment keys as one comma-separated string.
			request2.addParam("PaymentKeys", String.Join(",", strPaymentKeys))
			request2.addParam("CheckStyle", lngCheckStyle)

			Dim rpt As New GALTEVIO.Reports.StandardReports.PurchasingPrintChecks
			response = rpt.run(request2)

			' The report's KeyMap entry is renamed to keyMap, the casing the other payment
			' responses use.
			response("data").Add("keyMap", response("data")("KeyMap"))
			response("data").Remove("KeyMap")
			response("data").Add("NextCheckNumber", lngNextCheckNum)
			'end print check change

		Else
			' On failure the client gets back its original starting number, unchanged.
			data.Add("NextCheckNumber", parms("NextCheckNumber"))
			'RollBack Transaction
			d.RollbackTransaction()
			d.CloseConnection()
			d.AutoCloseConnection = True
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Step two of check printing confirms each printed check, and posts it when PostPayment is
	''' set. It logs every success and saves one more than the highest confirmed number as the
	''' account's next check number.
	''' </summary>
	Function confirmCheckPrint(ByVal request As ASObject) As ASObject
		If Not (initRequest(request, True)) Then Return response

		'Load up the data for any logging
		s.Load("user", userKey)

		'Object Lists
		Dim aryPaymentKeys As Array = parms("PaymentKeys")

		'handle all the integers
		Dim intPostPayment As Integer = u.OverrideBlank(parms("PostPayment"), 0)

		'set as longs
		Dim lngGLAccountKey As Long = parms("GLAccountKey")
		' A blank GLCompanyKey becomes 0, which is passed to sptGLAccountUpdateNextCheck as it
		' stands.
		Dim lngGLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0)
		Dim lngNextCheckNum As Long
		Dim lngCheckNumberTemp As Long

		'Used to set the check style and pre-print option from the form
		Dim checkStyle As Integer = u.OverrideBlank(parms("PaymentType"), 1)

		'SET THE number that was placed on the UI....wiill be switched for 1 higher
		lngNextCheckNum = 0
		lngCheckNumberTemp = 0
		Dim strVendorCode As String = ""

		'Create a list of item ids to assign later
		Dim lngPaymentKey1 As Long
		Dim strDescription As String = ""
		Dim dr2 As DataRow
		Dim keys As ArrayList = New ArrayList

		' There is no transaction here, so each payment is confirmed on its own and a failure on
		' one row does not undo or stop the others.
		For Each lngPaymentKey1 In aryPaymentKeys
			'Save the Temporary Check Number
			d.RemoveParameters()
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, lngPaymentKey1)
			d.AddParameter("@PostPayment", SqlDbType.Int, 16, intPostPayment)
			d.AddParameter("@UserKey", SqlDbType.Int, userKey)
			d.AddParameter("@PaymentType", SqlDbType.Int, checkStyle)

			' The output is either the confirmed check number or a negative failure code, -1 to
			' -3, handled below.
			d.AddParameter("@oCheckNumberTemp", SqlDbType.BigInt, ParameterDirection.Output, 64)

			'ERROR CHECK FOR BAD PAYMENTS
			Try
				d.ExecNonQuery("sptPaymentPrintConfirmSingleCheck")

				lngCheckNumberTemp = u.OverrideNull(d.Parameters("@oCheckNumberTemp").Value, 0)

				If lngCheckNumberTemp < 0 Then
					' A negative code not listed here adds no error, but the payment still stays
					' out of keys.
					Select Case lngCheckNumberTemp
						Case -3
							appendError("This check was not confirmed because payment could not be posted as requested", "row", lngPaymentKey1)
						Case -2
							appendError("This check number has already been used", "row", lngPaymentKey1)
						Case -1
							appendError("This payment had no check number to confirm", "row", lngPaymentKey1)
					End Select
				Else

					'Make sure Check Number is the highest of the bunch
					If lngCheckNumberTemp > lngNextCheckNum Then lngNextCheckNum = lngCheckNumberTemp
					' keys holds only the confirmed payments, which tells the client which rows
					' succeeded.
					keys.Add(lngPaymentKey1)

					'Log the event
					d.RemoveParameters()
					d.AddParameter("@PaymentKey", lngPaymentKey1)


					' The payment row is read only to get the vendor ID for the log entry.
					dr2 = d.ExecuteDataRow(CommandType.StoredProcedure, "sptPaymentGet")
					If d.Populated Then
						strVendorCode = u.OverrideNull(dr2("VendorID"), "")
					End If

					' For example, check 1005 confirmed with PostPayment set is logged as "Check
					' 1005 printed and posted".
					strDescription = "Check " & lngCheckNumberTemp & " printed"
					If intPostPayment > 0 Then strDescription &= " and posted"
					f.LogEvent(s, "Payment", lngPaymentKey1, "Print Check ", 0, strDescription, CStr(lngCheckNumberTemp), strVendorCode)
				End If

			Catch ex As Exception
				appendError(ex.Message)
			End Try
		Next lngPaymentKey1

		'Update the Next Check Number  
		'WE NOW KNOW WE CHECKED OK
		If lngNextCheckNum > 0 Then

			'Normal Process
			lngNextCheckNum += 1
			' Reached only when at least one check was confirmed. If 1001, 1003 and 1002 were
			' confirmed, the highest is 1003 and 1004 is stored.
			d.RemoveParameters()
			d.AddParameter("@GLAccountKey", lngGLAccountKey)
			d.AddParameter("@GLCompanyKey", lngGLCompanyKey)
			d.AddParameter("@NextCheckNumber", lngNextCheckNum)
			d.ExecNonQuery("sptGLAccountUpdateNextCheck")

		End If

		' This is 0 when no check was confirmed, and the stored next number is left unchanged.
		data.Add("NextCheckNumber", lngNextCheckNum)
		data.Add("keys", keys)
		Return setResponse()
	End Function

	''' <summary>
	''' Deletes one payment after checking the edit right. Error codes are returned to the client as
	''' strings, and a successful delete is logged.
	''' </summary>
	Public Function deletePaymentData(ByVal request As ASObject) As ASObject

		If Not (initRequest(request, True)) Then Return response
		If Not (checkAccess("tPayment", u.OverrideBlank(parms("paymentKey"), 0, ""), "purch_editpayment")) Then Return setResponseAccessDenied()

		'Declare Variables
		Dim DBtemp As DBSession = New DBSession
		Dim strLogDescription As String = ""
		Dim strCheckNumber As String = ""
		Dim strVendorCode As String = ""

		' A separate session, loaded with the current user, is passed to LogEvent.
		DBtemp.Load("user", userKey)

		'Get information needed for logging      
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", u.OverrideBlank(parms("paymentKey"), 0, ""))
		' The check number and vendor are read before the delete because the row no longer exists
		' afterwards.
		dt = d.ExecuteDataTable("sptPaymentGet")

		If d.Populated Then
			strCheckNumber = u.OverrideBlank(dt.Rows(0)("CheckNumber"), "")
			strVendorCode = u.OverrideBlank(dt.Rows(0)("VendorID"), "")
		End If

		'Delete the data
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", u.OverrideBlank(parms("paymentKey"), 0, ""))
		d.ExecNonQuery("sptPaymentDelete")

		If d.ErrorCount = 0 Then

			If d.ReturnValue < 0 Then
				' The codes -1 to -3 are passed through as text for the client to interpret, and
				' any other negative value becomes "-100".
				Select Case d.ReturnValue
					Case -1
						appendError("-1", "row")
					Case -2
						appendError("-2", "row")
					Case -3
						appendError("-3", "row")
					Case Else
						appendError("-100", "row")
				End Select
			Else
				strLogDescription = "Payment was deleted"
				' With check number 2050 the description reads "Payment 2050 was deleted"; with no
				' check number the generic text is kept.
				If strCheckNumber <> "" Then strLogDescription = "Payment " & strCheckNumber & " was deleted"

				f.LogEvent(DBtemp, "Payment", u.OverrideBlank(parms("paymentKey"), 0, ""), "Delete", 0, strLogDescription, strCheckNumber, strVendorCode)

				'update EB report
				paymentUpdatedRTN(parms("paymentKey"))
			End If

		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Deletes the listed payment detail lines once the parent payment passes the access check. A
	''' missing or non-positive PaymentKey is refused outright.
	''' </summary>
	Public Function deletePaymentLines(ByVal request As ASObject) As ASObject
		If Not (initRequest(request, True)) Then Return response
		Dim paymentKey As Long = u.OverrideBlank(parms("PaymentKey"), 0, "")
		If paymentKey > 0 Then
			If Not (checkAccess("tPayment", paymentKey, "purch_editpayment")) Then Return setResponseAccessDenied()
		Else
			Return setResponseAccessDenied()
		End If

		Dim deleteLines As Array = parms("deleteLines")
		Dim keyMap As New ArrayList
		If deleteLines.Length > 0 Then
			For i As Long = 0 To deleteLines.Length - 1
				' Each entry maps the line's key to itself (OldKey and NewKey), whether or not the
				' delete succeeded; failures show up only as errors tagged with that key.
				Dim item As ASObject = deleteLines(i)
				Dim newKeyMap As New ASObject
				newKeyMap.Add("OldKey", u.OverrideBlank(item("PaymentDetailKey")))
				newKeyMap("OldKey") = u.OverrideBlank(item("PaymentDetailKey"))
				newKeyMap.Add("NewKey", u.OverrideBlank(deletePaymentDetail(item)))
				keyMap.Add(newKeyMap)
			Next
		End If

		data("keyMap") = keyMap.ToArray()

		Return setResponse()
	End Function

	''' <summary>
	''' Deletes one detail line and returns its parsed key. Negative return codes are reported
	''' against the row with the paymentdeletelines context.
	''' </summary>
	Private Function deletePaymentDetail(ByVal val As ASObject) As Long
		Dim paymentDetailKey As Long = u.OverrideBlank(val("PaymentDetailKey"),0,"")
		d.RemoveParameters()
		d.AddParameter("@PaymentDetailKey", u.OverrideBlank(val("PaymentDetailKey"), 0, ""))
		d.ExecNonQuery("sptPaymentDetailDelete")

		If d.ErrorCount = 0 Then

			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						appendError("-1", "row", u.OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentdeletelines")
					Case -2
						appendError("-2", "row", u.OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentdeletelines")
					Case -3
						appendError("-3", "row", u.OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentdeletelines")
					Case Else
						appendError("-100", "row", u.OverrideBlank(val("PaymentDetailKey"), 0, ""), "paymentdeletelines")
				End Select
			End If

		End If

		Return paymentDetailKey
	End Function

	''' <summary>
	''' Applies the selected options to every payment in the comma-separated keys string. Only a
	''' payment type change is handled.
	''' </summary>
	Function updateMultiple(ByVal request As ASObject) As ASObject
		If Not (initRequest(request, True)) Then Return response

		Try
			Dim item As ASObject = parms("options")
			Dim sKeys As String = parms("keys")
			Dim aryKeys As Array = sKeys.Split(",")
			Dim safeKeys As New List(Of String)
			For Each key As Object In aryKeys
				' Every positive key must pass the edit-rights check; a single refusal denies the
				' whole request before anything is updated.
				If u.OverrideBlank(key, 0, "") > 0 Then
					If Not (checkAccess("tPayment", u.OverrideBlank(key, 0, ""), "purch_editpayment")) Then Return setResponseAccessDenied()
				End If
				' Each key goes through OverrideBlank and CStr before it is placed in the IN list.
				safeKeys.Add(CStr(u.OverrideBlank(key, 0, "")))
			Next
			Dim qry = ""
			If CBool(item("changePaymentType")) Then
				' The SET clause is built as a comma-separated list so that further option fields
				' can be appended the same way.
				If qry.Length > 0 Then qry &= ", "
				qry = qry & "PaymentType = " & u.SQLValue(item("PaymentType"))
			End If

			' When no option is flagged, no statement is run.
			If qry.Length > 0 Then
				d.removeParameters()
				d.execNonQuery(CommandType.Text, "UPDATE tPayment SET " & qry & " WHERE PaymentKey in (" & String.Join(",", safeKeys) & ")")
			End If
		Catch ex As Exception
			appendError(ex.Message)
		End Try

		Return setResponse()
	End Function

	''' <summary>
	''' Saves the payment header, posts it when saving raised no errors, and returns the credit-side
	''' cash transaction for that payment.
	''' </summary>
	Function postPayment(ByVal request As ASObject) As ASObject
		If Not (initRequest(request, True)) Then Return response

		Dim lngpaymentKey As Long = updatePaymentHeader(parms("payment"))
		Dim lngGLCompanyKey As Long = u.OverrideBlank(parms("glcompanyKey"),0,"")
		Dim strCheckNumber As String = u.OverrideBlank(parms("checkNumber"))
		Dim strVendorID As String = u.OverrideBlank(parms("vendorID"))
		Dim boolErrorSave As Boolean = False
		Dim transactionKey As Long

		Dim cashAccountKey As Long = u.OverrideBlank(parms("payment")("CashAccountKey"),0,"")
		If Not errorsExist Then
			post(lngpaymentKey, lngGLCompanyKey, strCheckNumber, strVendorID)
			d.RemoveParameters()
			' This matches the credit entry on the payment's cash account for the same GL company,
			' with a null GLCompanyKey treated as 0.
			Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tTransaction (nolock)
                        WHERE PostSide = 'C' AND Entity = 'PAYMENT' AND GLAccountKey = " & cashAccountKey.ToString & "
                        AND EntityKey = " & lngpaymentKey.ToString & " AND ISNULL(GLCompanyKey, 0) = " & lngGLCompanyKey.ToString)
			If d.Populated Then
				transactionKey = dr("TransactionKey")
			End If
		Else
			boolErrorSave = True
		End If

		' ErrorOnSave reflects only errors from the header save; errors raised by post are
		' reported through appendError but do not set it.
		data.Add("ErrorOnSave", boolErrorSave)
		data.Add("TransactionKey", transactionKey)
		Return setResponse()
	End Function

	''' <summary>
	''' Checks the payment can be posted, works out the closing date that appears in error messages,
	''' checks the posting right, then posts and logs.
	''' </summary>
	Public Sub post(ByVal paymentKey As Long, ByVal glcompanyKey As Long, ByVal checkNumber As String, ByVal vendorID As String)
		Dim f As New GALTEVIO.Framework.Functions


		Dim strMessage As String
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey)
		Dim dv As DataView = d.ExecuteDataView("spGLValidatePostPayment")
		If Not (dv Is Nothing) Then
			' Any row returned blocks posting, because invoices charged to a credit card must be
			' posted first.
			If dv.Count > 0 Then
				strMessage = "The vendor invoices applied to a credit card charge are not posted. They must first be posted before posting the payment "
				appendError(strMessage, "postingError")
				Return
			End If
		End If

		Dim preferences As DataRow = f.GetPreferenceRow(companyKey)
		' The culture defaults to 1033 and is used only to format the closing date in the error
		' message.
		Dim culture As Long = u.OverrideNull(preferences("Culture"), 1033)
		Dim closeDate As String
		' The GL company's own close date is used only when per-company closing is switched on and
		' a GL company was given; otherwise the company-wide date is used.
		If u.OverrideNull(preferences("MultiCompanyClosingDate"), 0) = 1 And glcompanyKey > 0 Then
			Dim gcp As DataRow = f.GetGLCompanyRow(glcompanyKey)
			closeDate = u.OverrideNull(gcp("GLCloseDate"), "")
		Else
			closeDate = u.OverrideNull(preferences("GLClosedDate"), "")
		End If
		If hasRight("gl_postpayment", True) Then
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@PaymentKey", SqlDbType.Int, paymentKey)
			d.AddParameter("@UserKey", userKey)
			d.ExecNonQuery("spGLPostPayment")

			' A negative return value is turned into a posting message that includes the localized
			' closing date.
			If d.ReturnValue < 0 Then
				appendError(f.GetPostingErrorMessage("PAYMENT", d.ReturnValue, u.ToLocalDate(closeDate, culture)), "postingError")
			Else
				f.LogEvent(userKey, "Payment", paymentKey, "Post", 0, "Payment " & checkNumber & " was posted", checkNumber, vendorID)

				'update EB report
				paymentUpdatedRTN(paymentKey)
			End If
		Else
			appendError("You do not have rights to post payments", "postingError")
		End If
	End Sub

End Class
End Namespace
