' Server-side handlers for credit card charges (vouchers with the CreditCard flag), called
' remotely with ASObject requests. Every public handler first calls initRequest and returns the
' prepared response if it fails. It then reads values from parms, runs stored procedures or
' parameterized SQL through the shared db object, and returns setResponse. Because db keeps one
' parameter list, each call is preceded by RemoveParameters. The exceptions are the reads right
' after a rollup in insertVoucherCC and updateVoucherCC, which deliberately reuse the @VoucherKey
' left in place. Several handlers check rights with checkAccess or hasRight before writing, and
' most writes are followed by an f.LogEvent audit entry.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Licensing
Imports WJAPP.Modules.Purchasing
Imports WJAPP.Modules.AppFramework
#End Region
Namespace WJAPP.Modules.Purchasing
Partial Public Class CreditCard
	Inherits RemoteObjectHandler
	Implements IValidation

#Region "Member Variables"
#End Region

#Region "Constants"
#End Region

#Region "Functions"
	''' <summary>
	''' Recalculates project rollup amounts for one voucher, then logs an update event. A blank
	''' VoucherKey becomes 0, and the nested voucher object supplies the invoice number and vendor
	''' ID for the log text.
	''' </summary>
	Public Function projectRollupAndLog(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim VoucherKey As Long = Util.OverrideBlank(parms("VoucherKey"), 0L, "")
		Dim aoVoucher As ASObject = CType(parms("voucher"), ASObject)

		db.RemoveParameters()
		db.AddParameter("@Entity", SqlDbType.VarChar, 50, "tVoucher", 0, 0)	'limit to w/ line items
		db.AddParameter("@EntityKey", SqlDbType.Int, 16, VoucherKey, 0, 0)
		' RecalcAll and ApprovedOnly are both passed as 0 flags to the rollup procedure.
		db.AddParameter("@RecalcAll", SqlDbType.Int, 16, 0, 0, 0)
		db.AddParameter("@ApprovedOnly", SqlDbType.Int, 16, 0, 0, 0)
		db.ExecNonQuery("sptProjectRollupUpdateEntity")

		Dim sInvoiceNumber As String = Util.OverrideBlank(aoVoucher("InvoiceNumber"), "")
		Dim sVendorID As String = Util.OverrideBlank(aoVoucher("VendorID"), "")
		Dim sMsg As String = "Credit Card Charge " & sInvoiceNumber & " was updated"
		f.LogEvent(userKey, "Credit Card Charge", VoucherKey, ACTION_UPDATED, 0, sMsg, sInvoiceNumber, sVendorID, 0)

		Return setResponse()
	End Function

	''' <summary>
	''' Joins the keys of htProjectKeys into one pipe-separated string for a single ProjectRollup
	''' call. For example, keys 12 and 15 give "12|15", and an empty collection gives "". Key order
	''' is whatever the dictionary enumerator yields.
	''' </summary>
	Private Sub projectRollup()
		Dim sKeys As String = ""
		Dim de As System.Collections.IDictionaryEnumerator = htProjectKeys.GetEnumerator()
		While de.MoveNext()
			Dim de2 As System.Collections.DictionaryEntry = CType(de.Current, System.Collections.DictionaryEntry)
			' The separator goes only before the second and later keys, so the string never starts
			' or ends with "|".
			If sKeys.Length > 0 Then sKeys = sKeys & "|"
			sKeys = sKeys & de2.Key
		End While
		Dim f As New GALTEVIO.Framework.Functions
		f.ProjectRollup(0, sKeys, ProjectRollupTranType.Line, 1, 1, 1, 1, 1, 0)


	End Sub

	''' <summary>
	''' Builds one key-mapping entry for the "lines" table, pairing a row's old key with its new
	''' key.
	''' </summary>
	Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject
		Dim ao As New ASObject()
		ao("table") = "lines"
		ao("NewKey") = newKey
		ao("OldKey") = oldKey
		Return ao
	End Function

	''' <summary>
	''' Writes a new LineNumber to each voucher detail row sent in voucherDetails, one UPDATE per
	''' row. A blank LineNumber or VoucherDetailKey is sent as 0.
	''' </summary>
	Public Function updateLineNumber(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim VoucherKey As Long = Util.OverrideBlank(parms("VoucherKey"), 0L, "")
		Dim arHourGroups As Array = parms("voucherDetails")
		Dim lineNumber As String = ""

		For Each aoHourGroup In arHourGroups
			lineNumber = "UPDATE tVoucherDetail SET LineNumber = @LineNumber WHERE VoucherDetailKey = @VoucherDetailKey"
			' Clearing the parameters on every pass stops the previous row's @LineNumber and
			' @VoucherDetailKey from being added a second time.
			db.RemoveParameters()
			db.AddParameter("@LineNumber", Util.OverrideBlank(aoHourGroup("LineNumber"), 0L, ""))
			db.AddParameter("@VoucherDetailKey", Util.OverrideBlank(aoHourGroup("VoucherDetailKey"), 0L, ""))
			db.ExecNonQuery(CommandType.Text, lineNumber, True)
		Next

		Return setResponse()

	End Function


	''' <summary>
	''' Voids a credit card charge through sptVoucherCCVoid, using today's date as the void date. A
	''' negative return value is reported as an error; otherwise a "Voided" event is logged against
	''' the loaded user session. Exceptions are caught and appended as errors, so the caller still
	''' gets setResponse.
	''' </summary>
	Public Function voidCreditCard(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim f As New GALTEVIO.Framework.Functions

		' Get User
		Dim udsUser As New GALTEVIO.Framework.DBSession
		udsUser.Load("user", userKey)

		' Unlike most handlers here, the key and log fields are read from the nested voucher
		' object rather than from top-level parms.
		Dim VoucherKey As Long = parms("voucher")("VoucherKey")
		Dim sInvoiceNumber As String = Util.OverrideBlank(parms("voucher")("InvoiceNumber"), "")
		Dim sVendorID As String = Util.OverrideBlank(parms("voucher")("VendorID"), "")

		Try
			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			db.AddParameter("@VoucherKey", VoucherKey)
			db.AddParameter("@VoidDate", Today().ToShortDateString)
			db.AddParameter("@CreatedByKey", userKey)
			db.ExecNonQuery("sptVoucherCCVoid")
			' VoidVoucherKey is stored before the sign is checked, so the client also receives the
			' negative codes.
			response("data")("VoidVoucherKey") = db.ReturnValue

			If db.ReturnValue < 0 Then
				' The codes -99, -2 and -1 are passed back as bare strings for the client to
				' interpret. Any other negative becomes a message, e.g. -5 gives "An unexpected
				' error occurred, error number -5".
				Select Case db.ReturnValue
					Case Is = -99
						appendError("-99", "row")
					Case Is = -2
						appendError("-2", "row")
					Case Is = -1
						appendError("-1", "row")
					Case Else
						appendError("An unexpected error occurred, error number " & db.ReturnValue, "row")
				End Select
			Else
				f.LogEvent(udsUser, "Credit Card Charge", VoucherKey, "Voided", 0, "Credit Card " & sInvoiceNumber & " was voided", sInvoiceNumber, sVendorID, 0)
			End If
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try


		Return setResponse()
	End Function

	''' <summary>
	''' Asks sptGLAccountRecIsCleared whether the charge, identified as entity CREDITCARD, is
	''' cleared. The procedure's return value goes back unchanged under IsCleared.
	''' </summary>
	Public Function isTransactionCleared(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim VoucherKey As Long = parms("voucher")("VoucherKey")

		db.RemoveParameters()
		db.AddParameter("@Entity", "CREDITCARD")
		db.AddParameter("@EntityKey", VoucherKey)
		db.ExecNonQuery(CommandType.StoredProcedure, "sptGLAccountRecIsCleared", True)

		data.Add("IsCleared", db.ReturnValue)

		Return setResponse()
	End Function

	''' <summary>
	''' Detaches a charge from its credit card transaction. The voucher is read first so its invoice
	''' number and vendor ID are available for the log. The event is written before
	''' sptVoucherUnlinkCC runs.
	''' </summary>
	Public Function unlink(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim VoucherKey As Long = Util.OverrideBlank(parms("VoucherKey"), 0L, "")

		db.RemoveParameters()
		db.AddParameter("@VoucherKey", VoucherKey)
		Dim aoVoucher As ASObject = db.ExecuteASObject("sptVoucherGet")

		f.LogEvent(userKey, "Credit Card Charge", VoucherKey, "Unlinked", 0, "Credit Card Charge " & aoVoucher("InvoiceNumber") & " was unlinked to credit card transaction", CStr(aoVoucher("InvoiceNumber")), CStr(aoVoucher("VendorID")), 0)

		' Parameters are reset because the same db object has just been used for sptVoucherGet.
		db.RemoveParameters()
		db.AddParameter("@VoucherKey", VoucherKey)

		db.ExecNonQuery("sptVoucherUnlinkCC")

		Return setResponse()
	End Function

	''' <summary>
	''' Marks one voucher detail line as billed: it clears WriteOff and InvoiceLineKey and sets
	''' AmountBilled and DateBilled. It then rolls up the project when one is given and logs a
	''' "Billed" event.
	''' </summary>
	Public Function markBilled(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim VoucherKey As Long = Util.OverrideBlank(parms("header")("VoucherKey"), 0L, "")
		Dim VoucherDetailKey As Long = Util.OverrideBlank(parms("VoucherDetailKey"), 0L, "")
		Dim LineNumber As String = Util.OverrideBlank(parms("LineNumber"))
		Dim InvoiceNumber As String = Util.OverrideBlank(parms("header")("InvoiceNumber"))
		Dim VendorID As String = Util.OverrideBlank(parms("header")("VendorID"))
		Dim ProjectKey As Long = Util.OverrideBlank(parms("ProjectKey"), 0L, "")
		Dim PostingDate As String = Util.OverrideBlank(parms("PostingDate"), "")
		Dim BillableCost As Double = Util.OverrideBlank(parms("BillableCost"), 0.0, "", 2)

		' The billable cost is rounded to two decimals before being stored as AmountBilled.
		BillableCost = Util.Round(BillableCost, 2)

		' The access check runs after the inputs are parsed but before any write, so a denied
		' request changes nothing.
		If Not checkAccess("tVoucher", VoucherKey, "purch_usecreditcard") Then
			Return setResponseAccessDenied()
		End If

		Dim sSQL As String = ""
		sSQL = "update tVoucherDetail set WriteOff = 0, InvoiceLineKey = 0, "
		sSQL += "AmountBilled = @AmountBilled"
		sSQL += ", DateBilled = @DateBilled"
		' Matching on VoucherKey as well means a detail key belonging to another voucher updates
		' no row.
		sSQL += " where VoucherDetailKey = @VoucherDetailKey AND VoucherKey = @VoucherKey"

		db.RemoveParameters()
		db.AddParameter("@AmountBilled", BillableCost)
		db.AddParameter("@DateBilled", PostingDate)
		db.AddParameter("@VoucherDetailKey", VoucherDetailKey)
		db.AddParameter("@VoucherKey", VoucherKey)
		db.ExecNonQuery(CommandType.Text, sSQL, True)

		Dim f As Functions = New Functions()

		' A blank ProjectKey becomes 0 and skips the rollup. Here the key comes from top-level
		' parms, whereas markUnbilled reads it from the header.
		If ProjectKey > 0 Then
			f.ProjectRollup(0, ProjectKey, ProjectRollupTranType.Line, 1, 1, 1, 1, 1, 0)
		End If

		f.LogEvent(companyKey, userKey, "Credit Card Charge", VoucherKey, "Billed", ProjectKey, "Credit Card Charge " & InvoiceNumber & ", Line " & LineNumber & " was marked billed", InvoiceNumber, VendorID, 0)
		Return setResponse()
	End Function

	''' <summary>
	''' Reverses a billed mark on one detail line. It checks access to the voucher, confirms the
	''' detail row belongs to that voucher, then runs spProcessWIPUndoMarkBilled with rollup on, and
	''' logs "Unbilled" unless the project is closed.
	''' </summary>
	Public Function markUnbilled(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim VoucherKey As Long = Util.OverrideBlank(parms("header")("VoucherKey"), 0L, "")
		Dim LineNumber As String = Util.OverrideBlank(parms("LineNumber"))
		Dim InvoiceNumber As String = Util.OverrideBlank(parms("header")("InvoiceNumber"))
		Dim VendorID As String = Util.OverrideBlank(parms("header")("VendorID"))
		Dim ProjectKey As Long = Util.OverrideBlank(parms("header")("ProjectKey"), 0L, "")
		Dim VoucherDetailKey As Long = Util.OverrideBlank(parms("VoucherDetailKey"), 0L, "")

		If Not checkAccess("tVoucher", VoucherKey, "purch_usecreditcard") Then
			Return setResponseAccessDenied()
		End If

		'Verify that key matches key into the tVocuherDetail table.  
		'Prevent spurious keys from being passed in.
		db.RemoveParameters()
		db.AddParameter("@VoucherDetailKey", VoucherDetailKey)
		db.AddParameter("@VoucherKey", VoucherKey)
		' A blank scalar result is treated as 0, so a missing row leads to the access-denied
		' response below.
		Dim iRowCount As Long = Util.OverrideBlank(db.ExecScalar(CommandType.Text, "SELECT COUNT(*) FROM tVoucherDetail (nolock) WHERE VoucherDetailKey = @VoucherDetailKey AND VoucherKey = @VoucherKey"), 0L, "")

		If iRowCount = 0 Then
			Return setResponseAccessDenied()
		End If

		db.RemoveParameters()
		db.AddParameter("@EntityKey", VoucherDetailKey)
		db.AddParameter("@WOType", "VOUCHER")
		db.AddParameter("@Rollup", 1L)
		db.ExecNonQuery("spProcessWIPUndoMarkBilled")

		' Only -2 is treated as failure; any other return value, including other negatives, logs
		' the "Unbilled" event.
		If db.ReturnValue = -2 Then
			appendError("The transaction can not be reopened because the project is closed", "row")
		Else
			Dim f As Functions = New Functions()

			f.LogEvent(companyKey, userKey, "Credit Card Charge", VoucherKey, "Unbilled", ProjectKey, "Credit Card Charge " & InvoiceNumber & ", Line " & LineNumber & " was unbilled", InvoiceNumber, VendorID, 0)
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Applies one billing option to many vouchers, given as a comma-separated key string such as
	''' "10,11". Every key is access-checked before any SQL runs, and the first denied key aborts
	''' the whole update.
	''' </summary>
	Public Function updateMultiple(ByVal request As ASObject) As ASObject
		' Multi-Update Billing Options
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Try
			Dim aoOptions As ASObject = CType(parms("options"), ASObject)
			Dim keys As String = CType(parms("keys"), String)
			Dim arKeys As Array = keys.Split(",")
			Dim sKeyList As String = ""

			'validate
			For Each VoucherKey In arKeys
				If Not checkAccess("tVoucher", VoucherKey, "purch_usecreditcard") Then
					Return setResponseAccessDenied()
				End If
				If sKeyList.Length > 0 Then sKeyList &= ","
				' Each key is converted to Long, so a non-numeric key throws and is reported
				' through the Catch below.
				sKeyList &= CLng(VoucherKey)
			Next

			Dim SQL As String = ""

			' Changing the approver is the only option handled. When changeApprover is false, SQL
			' stays empty and no UPDATE runs.
			If CType(aoOptions("changeApprover"), Boolean) Then
				If SQL.Length > 0 Then SQL &= ", "
				SQL &= "ApprovedByKey = " & Util.SQLValue(aoOptions("ApprovedByKey"), False)
			End If

			If SQL.Length > 0 Then
				'execute query
				db.RemoveParameters()
				' With keys "10,11" the statement ends "WHERE VoucherKey in (10,11)".
				db.ExecNonQuery(CommandType.Text, "UPDATE tVoucher SET " & SQL & " WHERE VoucherKey in (" & sKeyList & ")", True)

			End If
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try

		Return setResponse()
	End Function

	''' <summary>
	''' Opens the add-vouchers search. It requires the purch_usecreditcard right, sets up column
	''' widths and WebDAV data only on the first load, and then runs the shared search into the
	''' "vouchers" table.
	''' </summary>
	Public Function loadAddVouchers(ByVal request As ASObject) As ASObject
		' load add vourchers from search

		If Not initRequest(request, True, False) Then
			Return response
		End If

		' Test access Rights
		If Not hasRight("purch_usecreditcard") Then
			Return setResponseAccessDenied()
		End If

		Dim sPackageKey As String = "cccAddVoucherWidths"
		Dim sCols As String = ""
		Dim sSearchFilters As String = ""

		If Not loaded("loaded") Then 'Only load first time into collection
			packageSetup(data, sPackageKey, sCols, sSearchFilters)
			WebDAVUtils.initWebdav(companyKey, userKey, data)
		End If

		searchVouchers()

		Return setResponse()
	End Function


	''' <summary>
	''' Reruns the same search as loadAddVouchers, but without the right check or the package setup.
	''' </summary>
	Public Function searchVouchers(ByVal request As ASObject) As ASObject
		' search Vouchers
		If Not initRequest(request, True, False) Then
			Return response
		End If

		searchVouchers()

		Return setResponse()
	End Function

	''' <summary>
	''' Lists unapplied credit card vouchers for the company, filtered by optional GL company,
	''' voucher, vendor, invoice number, date range and currency. Blank filters are defaulted by
	''' OverrideBlank before Util.DBValue converts them.
	''' </summary>
	Private Sub searchVouchers()
		Dim VoucherKey As Long = Util.OverrideBlank(parms("VoucherKey"), 0L, "")

		db.RemoveParameters()
		db.AddParameter("@CompanyKey", companyKey)
		db.AddParameter("@CreditCard", 1L)
		db.AddParameter("@GLCompanyKey", Util.DBValue(Util.OverrideBlank(parms("GLCompanyKey"), 0L, ""), 0L))
		db.AddParameter("@VoucherKey", VoucherKey)
		db.AddParameter("@VendorKey", Util.DBValue(Util.OverrideBlank(parms("VendorKey"), 0L, ""), 0L))
		db.AddParameter("@InvoiceNumber", Util.DBValue(Util.OverrideBlank(parms("InvoiceNumber"), "")))
		db.AddParameter("@StartDate", Util.DBValue(Util.OverrideBlank(parms("StartDate"), "")))
		db.AddParameter("@EndDate", Util.DBValue(Util.OverrideBlank(parms("EndDate"), "")))
		db.AddParameter("@UserKey", userKey)
		db.AddParameter("@CurrencyID", Util.DBValue(Util.OverrideBlank(parms("CurrencyID"), "")))
		addTable(db.ExecuteDataTable("sptVoucherCCGetUnappliedList"), "vouchers")
	End Sub

	''' <summary>
	''' Applies several unapplied vouchers to one credit card charge, calling sptVoucherCCUpdate
	''' once per row. A failed row appends an error and the loop moves on, so the remaining rows are
	''' still applied. Afterwards the charge totals are rolled up and the list, header and summary
	''' are returned.
	''' </summary>
	Public Function insertVoucherCC(ByVal request As ASObject) As ASObject
		' Insert Multiple Unapplied Invoices
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim arVouchers As Array = CType(parms("unappliedVouchers"), Array)
		Dim VoucherCCKey As Long = Util.OverrideBlank(parms("VoucherCCKey"))

		For Each voucherCC In arVouchers
			Dim VoucherKey As Long = Util.OverrideBlank(voucherCC("VoucherKey"), 0L, "")
			' Amount, Exclude1099 and DiscAmount each default to 0.0 when blank.
			Dim Amount As Double = Util.OverrideBlank(voucherCC("Amount"), 0.0, "", 2)
			Dim Exclude1099 As Double = Util.OverrideBlank(voucherCC("Exclude1099"), 0.0, "", 2)
			Dim DiscAmount As Double = Util.OverrideBlank(voucherCC("DiscAmount"), 0.0, "", 2)

			db.RemoveParameters()
			db.AddParameter("@VoucherCCKey", VoucherCCKey)
			db.AddParameter("@VoucherKey", VoucherKey)
			db.AddParameter("@Amount", Amount)
			db.AddParameter("@Exclude1099", Exclude1099)
			db.AddParameter("@DiscAmount", DiscAmount)
			db.AddParameter("@CreateTemp", 1L)
			Try
				db.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherCCUpdate", True)
			Catch ex As Exception
				appendError("Error updating vendor invoice", "row")
			End Try
		Next
		'update tVoucher
		db.RemoveParameters()
		db.AddParameter("@VoucherKey", VoucherCCKey)
		db.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherRollupAmounts", True)

		' No RemoveParameters precedes these reads, so both run with the @VoucherKey =
		' VoucherCCKey parameter left over from the rollup.
		addTable(db.ExecuteDataTable("sptVoucherCCGetList"), "vouchers")

		data.Add("header", getASObjectFromDataRow(db.ExecuteDataRow("sptVoucherGet"), False))
		data.Add("summary", loadBottomSummary(Util.OverrideBlank(parms("VoucherCCKey"), 0L, "")))

		Return setResponse()
	End Function

	''' <summary>
	''' Updates one applied voucher row on a credit card charge, then rolls up the charge and
	''' returns the refreshed header and summary. Unlike insertVoucherCC, it also passes a GL
	''' company exchange rate and does not return the voucher list.
	''' </summary>
	Public Function updateVoucherCC(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim aoRow As ASObject = CType(parms("dataItem"), ASObject)
		Dim VoucherCCKey As Long = Util.OverrideBlank(parms("VoucherCCKey"))

		' Gather Params
		Dim VoucherKey As Long = Util.OverrideBlank(aoRow("VoucherKey"), 0L, "")
		Dim Amount As Double = Util.OverrideBlank(aoRow("Amount"), 0.0, "", 2)
		Dim Exclude1099 As Double = Util.OverrideBlank(aoRow("Exclude1099"), 0.0, "", 2)
		Dim DiscAmount As Double = Util.OverrideBlank(aoRow("DiscAmount"), 0.0, "", 2)

		db.RemoveParameters()
		db.AddParameter("@VoucherCCKey", VoucherCCKey)
		db.AddParameter("@VoucherKey", VoucherKey)
		db.AddParameter("@Amount", Amount)
		db.AddParameter("@Exclude1099", Exclude1099)
		db.AddParameter("@DiscAmount", DiscAmount)
		db.AddParameter("@CreateTemp", 1L)
		' The exchange rate defaults to 1.0 when blank and is sent as a decimal with precision 24
		' and scale 7.
		db.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, Util.OverrideBlank(aoRow("GLCExchangeRate"), 1.0, "", 6), 24, 7)
		Try
			db.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherCCUpdate", True)
		Catch ex As Exception
			appendError("Error updating vendor invoice", "row")
		End Try

		db.RemoveParameters()
		db.AddParameter("@VoucherKey", VoucherCCKey)
		db.ExecNonQuery(CommandType.StoredProcedure, "sptVoucherRollupAmounts", True)

		' This header read reuses the @VoucherKey set for the rollup, so it loads the credit card
		' charge itself.
		data.Add("header", getASObjectFromDataRow(db.ExecuteDataRow("sptVoucherGet"), False))

		data.Add("summary", loadBottomSummary(VoucherCCKey))

		Return setResponse()
	End Function

#End Region

End Class
End Namespace
