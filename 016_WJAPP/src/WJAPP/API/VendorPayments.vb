' Serves vendor payment records through the delete, get, post and put handlers, which read the
' request and report through the inherited appendError and appendSuccess. Delete and get take an
' encrypted paymentKey from the query string, decrypt it and hand it to the purchasing Payment
' module, turning an access-denied result into a -905 error. Post and put take a batch of 1 to 100
' records from parms("array"). They reshape each record through addEntityFields into the field
' names the EDI vendor-payment import uses, then run the records through that import one at a
' time.
Imports GALTEVIO.Framework
Namespace WJAPP.API
Public Class VendorPayments
	Inherits APIBase
	Public Sub New(path As String)
		Me.path = path
	End Sub

	Public Overrides Sub deleteHandler()
		' False is given as the fallback value, so deletes run only when the AllowAPIDeletes
		' setting converts to true; otherwise the request just gets responseInvalid.
		Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
		If Not allowDeletes = True Then

			responseInvalid()

		Else

			'use the url to set the reqestKey
			Dim paymentKey As Long = 0
			Dim bllPay As New WJAPP.Modules.Purchasing.Payment
			Dim ds As New DataTable
			Dim parameter As New RemoteObjectRequest(companyKey, userKey)
			Dim data As New com.TheSilentGroup.Fluorine.ASObject
			Try
				If request.QueryString.HasKeys Then
					'set request key
					If u.OverrideBlank(request.QueryString("paymentKey")).Length > 0 Then
						' The key arrives encrypted, in the same form post and put return it, and
						' is decrypted into a Long before reaching the module. A blank or absent
						' paymentKey appends neither a success nor an error.
						paymentKey = Decrypt(request.QueryString("paymentKey"))

						parameter.clearParams()
						parameter.addParam("paymentKey", paymentKey)

						data = bllPay.deletePaymentData(parameter)
						' accessDenied is read from the module after the call. The returned object
						' is cleared so none of its data reaches the response, and Return skips
						' the success message.
						If bllPay.accessDenied Then
							data.Clear()
							data.Add("error", responseErrors(-905, "vendorPayment"))
							appendError(data)
							Return
						End If

						data.Add("message", "Vendor Payment has been Deleted.")
						appendSuccess(data)
					End If

				End If
			Catch ex As Exception
				' Any exception during the delete is reported as an error carrying its message
				' instead of propagating.
				appendError("Error: " & ex.Message)
			End Try
		End If
	End Sub

	Public Overrides Sub getHandler()
		Dim paymentKey As Long = 0
		Dim bllPay As New WJAPP.Modules.Purchasing.Payment
		Dim ds As New DataTable
		Dim parameter As New RemoteObjectRequest(companyKey, userKey)
		Dim dataObject As New com.TheSilentGroup.Fluorine.ASObject
		Try
			If request.QueryString.HasKeys Then
				'set request key
				If u.OverrideBlank(request.QueryString("paymentKey")).Length > 0 Then
					paymentKey = Decrypt(request.QueryString("paymentKey"))

					parameter.clearParams()
					parameter.addParam("paymentKey", paymentKey)
					' An empty lists parameter is sent along with the key to loadPaymentEdit.
					parameter.addParam("lists", String.Empty)

					dataObject = bllPay.loadPaymentEdit(parameter)
					If bllPay.accessDenied Then
						dataObject.Clear()
						dataObject.Add("error", responseErrors(-905, "vendorPayment"))
						appendError(dataObject)
						Return
					End If

					' Only the data item of the loaded result is reshaped, and the output goes
					' under vendorPayment in the inherited data object.
					data.Add("vendorPayment", generateVendorPaymentResponse(dataObject.Item("data")))
				End If

			End If
		Catch ex As Exception
			appendError("Unknown error: " & ex.Message)
		End Try
	End Sub

	Public Overrides Sub postHandler()

		Dim glImport As New Framework.EDI(Framework.EDI.ImportType.VendorPayments, companyKey, userKey)
		Dim response As New com.TheSilentGroup.Fluorine.ASObject
		Dim useResponse As New com.TheSilentGroup.Fluorine.ASObject
		Dim newData As New com.TheSilentGroup.Fluorine.ASObject

		'overriding this method to handle the full update. For check writing etc we cannot use the EDI flow
		'only allow up to 100 at a time to post
		If parms("array").Length > 100 Then
			' A batch over 100 records is rejected whole with a -500 error and a 400 status before
			' any record is imported. An empty batch gets -501 the same way below.
			response.Clear()
			response.Add("error", responseErrors(-500, "vendorPayment"))
			appendError(response)

			setupResponse(context, StatusCodes.BAD_REQUEST, 0)
			Return
		End If

		If parms("array").Length = 0 Then
			response.Clear()
			response.Add("error", responseErrors(-501, "vendorPayment"))
			appendError(response)

			setupResponse(context, StatusCodes.BAD_REQUEST, 0)
			Return
		End If

		'process each appending to data array any errors or success add to response headers
		For Each record In parms("array")
			' Each record starts from fresh objects so nothing from the previous record's result
			' carries over. Results are appended per record, so one failing record does not stop
			' the rest of the batch.
			response = New com.TheSilentGroup.Fluorine.ASObject
			useResponse = New com.TheSilentGroup.Fluorine.ASObject
			newData = New com.TheSilentGroup.Fluorine.ASObject

			addEntityFields(newData, record)
			'indicate this is parent child call

			glImport.parentChildMode = True
			' The same import instance is reused for every record, with parentChildMode set before
			' each ProcessData call.
			useResponse = glImport.ProcessData(newData)

			If useResponse.ContainsKey("errors") Then
				Dim err As New com.TheSilentGroup.Fluorine.ASObject
				'error
				If u.OverrideBlank(record("gridKey")).Length > 0 Then gridKey = record("gridKey")
				' A non-blank gridKey on the record is copied into the gridKey member before the
				' error is built and appended.
				err.Add("error", responseErrors(useResponse, "vendorPayment", StatusCodes.BAD_REQUEST))
				appendError(err)
			Else
				'success
				If useResponse("data").ContainsKey("PaymentKey") Then response.Add("paymentKey", Encrypt(useResponse("data")("PaymentKey")))
				' On success, a returned PaymentKey is encrypted so it matches the form get and
				' delete decrypt. The submitted record is echoed back as data.
				response.Add("data", record)
				appendSuccess(response)
			End If

		Next

	End Sub

	Public Overrides Sub putHandler()

		Dim glImport As New Framework.EDI(Framework.EDI.ImportType.VendorPayments, companyKey, userKey)
		Dim response As New com.TheSilentGroup.Fluorine.ASObject
		Dim useResponse As New com.TheSilentGroup.Fluorine.ASObject
		Dim newData As New com.TheSilentGroup.Fluorine.ASObject

		'only allow up to 100 at a time to put
		If parms("array").Length > 100 Then
			response.Clear()
			response.Add("error", responseErrors(-500, "vendorPayment"))
			appendError(response)

			setupResponse(context, StatusCodes.BAD_REQUEST, 0)
			Return
		End If

		If parms("array").Length = 0 Then
			response.Clear()
			response.Add("error", responseErrors(-501, "vendorPayment"))
			appendError(response)

			setupResponse(context, StatusCodes.BAD_REQUEST, 0)
			Return
		End If

		'process each appending to data array any errors or success
		For Each record In parms("array")
			response = New com.TheSilentGroup.Fluorine.ASObject
			useResponse = New com.TheSilentGroup.Fluorine.ASObject
			newData = New com.TheSilentGroup.Fluorine.ASObject

			addEntityFields(newData, record)
			'indicate this is parent child call
			glImport.parentChildMode = True
			' Unlike post, put passes True as a second argument to ProcessData.
			useResponse = glImport.ProcessData(newData, True)

			If useResponse.ContainsKey("errors") Then
				Dim err As New com.TheSilentGroup.Fluorine.ASObject
				'error
				If u.OverrideBlank(record("gridKey")).Length > 0 Then gridKey = record("gridKey")
				' The error category comes from the first error's errorType. When it is missing or
				' empty, vendorPayment is used; any other value is passed in its place.
				If IsNothing(useResponse("errors")(0)("errorType")) Then
					err.Add("error", responseErrors(useResponse, "vendorPayment", StatusCodes.BAD_REQUEST))
				Else
					If useResponse("errors")(0)("errorType") <> String.Empty Then
						err.Add("error", responseErrors(useResponse, useResponse("errors")(0)("errorType"), StatusCodes.BAD_REQUEST))
					Else
						err.Add("error", responseErrors(useResponse, "vendorPayment", StatusCodes.BAD_REQUEST))
					End If
				End If
				appendError(err)
			Else
				'success
				If useResponse("data").ContainsKey("PaymentKey") Then response.Add("paymentKey", Encrypt(useResponse("data")("PaymentKey")))
				response.Add("data", record)
				appendSuccess(response)
			End If

		Next
	End Sub

	Private Function generateVendorPaymentResponse(VendorPayment As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		Dim response As New com.TheSilentGroup.Fluorine.ASObject

		' Each paymentHeader column becomes a camel-cased key. With no header rows, only the three
		' lists below are added. Each row's vendor key, ID and name also go to
		' setLegacyVendorResponseFields.
		Dim dtHead As DataTable = VendorPayment("paymentHeader")

		For Each row As DataRow In dtHead.Rows
			For Each col As DataColumn In dtHead.Columns
				response.Add(toCamelCase(col.ColumnName), row(col.ColumnName))
			Next
			setLegacyVendorResponseFields(response, row("VendorKey"), row("VendorID"), row("VendorName"))
		Next

		' invoices, cccs and expenses are passed through as loaded, without reshaping.
		response.Add("invoices", VendorPayment("invoices"))
		response.Add("cccs", VendorPayment("cccs"))
		response.Add("expenses", VendorPayment("expenses"))

		Return response
	End Function

	'add the fields as an asObject ASObject to the supplied  ASObject
	Private Sub addEntityFields(dest As com.TheSilentGroup.Fluorine.ASObject, src As Object)
		' In each addField call the third argument is the import's field name and the fourth the
		' API's name. Several import fields are fed twice: first from an ID-style name, then from
		' a key-style name passed True.
		dest("isImport") = isImport
		Dim list As New ArrayList
		Dim row As New com.TheSilentGroup.Fluorine.ASObject

		addField(dest, src, "PaymentKey", "paymentKey", True)
		addField(dest, src, "VendorKey", "vendorID")
		addField(dest, src, "VendorKey", "vendorKey", True)
		addField(dest, src, "UnappliedPaymentAccountKey", "unappliedPaymentAccountID")
		addField(dest, src, "UnappliedPaymentAccountKey", "unappliedPaymentAccountKey", True)
		addField(dest, src, "CashAccountKey", "cashAccountID")
		addField(dest, src, "CashAccountKey", "cashAccountKey", True)

		addField(dest, src, "GLCompanyKey", "glCompanyID")
		addField(dest, src, "GLCompanyKey", "glCompanyKey", True)
		addField(dest, src, "ClassKey", "classID")
		addField(dest, src, "ClassKey", "classKey", True)
		addField(dest, src, "CurrencyID", "currencyID")
		addField(dest, src, "ExchangeRate", "exchangeRate")
		addField(dest, src, "CheckNumber", "checkNumber")
		addField(dest, src, "PaymentAmount", "checkAmount")

		addField(dest, src, "PaymentDate", "paymentDate")
		addField(dest, src, "PostingDate", "postingDate")
		addField(dest, src, "PayToName", "payToName")
		addField(dest, src, "PayToAddress1", "payToAddress1")
		addField(dest, src, "PayToAddress2", "payToAddress2")
		addField(dest, src, "PayToAddress3", "payToAddress3")
		addField(dest, src, "PayToAddress4", "payToAddress4")
		addField(dest, src, "PayToAddress5", "payToAddress5")
		addField(dest, src, "OpeningTransaction", "openingTransaction")
		addField(dest, src, "Memo", "memo")
		addField(dest, src, "Posted", "posted")

		addField(dest, src, "CurrencyID", "currencyID")
		addField(dest, src, "ExchangeRate", "exchangeRate")
		' GLCExchangeRate is the only header field given a fifth argument, 1.
		addField(dest, src, "GLCExchangeRate", "glcExchangeRate", , 1)
		'handle details
		If src.ContainsKey("details") Then
			Dim i As Integer = 0
			If Not IsNothing(src("details")) Then
				For Each det As com.TheSilentGroup.Fluorine.ASObject In src("details")
					' The parent's importMap is copied onto each detail before mapping, so detail
					' fields are read with the same map as the header.
					If src.ContainsKey("importMap") Then det("importMap") = src("importMap")
					row = New com.TheSilentGroup.Fluorine.ASObject
					' i counts down before each detail, so the first detail is passed -1, the
					' second -2 and so on, as the fifth argument for VendorPaymentDetailKey. No
					' two details in one record share that value.
					i -= 1
					addField(row, det, "VendorPaymentDetailKey", "vendorDetailDetailKey", , i)
					addField(row, det, "GLAccountKey", "glAccountID")
					addField(row, det, "GLAccountKey", "glAccountKey", True)
					addField(row, det, "VoucherKey", "voucherID")
					addField(row, det, "VoucherKey2", "invoiceNumber")
					addField(row, det, "VoucherKey", "voucherKey", True)
					addField(row, det, "OfficeKey", "officeID")
					addField(row, det, "OfficeKey", "officeKey", True)
					addField(row, det, "DepartmentKey", "departmentID")
					addField(row, det, "DepartmentKey", "departmentKey", True)
					addField(row, det, "SalesTaxKey", "salesTaxID")
					addField(row, det, "SalesTaxKey", "salesTaxKey", True)
					addField(row, det, "TargetGLCompanyKey", "targetGLCompanyID")
					addField(row, det, "TargetGLCompanyKey", "targetGLCompanyKey", True)
					addField(row, det, "ClassKey", "classID")
					addField(row, det, "ClassKey", "classKey", True)
					addField(row, det, "Description", "description")
					addField(row, det, "Quantity", "quantity")
					addField(row, det, "UnitAmount", "unitAmount")
					addField(row, det, "Amount", "paymentAmount")
					addField(row, det, "DiscAmount", "discAmount")
					addField(row, det, "Exclude1099", "exclude1099")
					addField(row, det, "ChildGridKey", "childGridKey")
					list.Add(row)
				Next
				' Mapped rows are collected in list and added as one array under details, in the
				' caller's order.
				dest.Add("details", list.ToArray)
			End If
		End If
	End Sub

End Class
End Namespace
