' Exposes media plan vouchers over HTTP. GET and DELETE find one voucher by query string, first
' turning the vendor ID into a vendor key and then vendor key, invoice number and optional invoice
' link ID into a voucher key; they then read or delete it through the Voucher module. POST and PUT
' take a batch of up to 100 vouchers. Each voucher goes through addMediaPlanFields and then the
' EDI processor in parent-child mode, and each gets its own error or success entry. After a
' successful save, the detail keys in the caller's item are swapped for encrypted keys, so the
' response can echo the item back.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Media
Imports GALTEVIO.Framework

Namespace WJAPP.API
	Public Class MediaPlanVouchers
		Inherits APIBase
		Public Sub New(ByVal path As String)
			Me.path = path

		End Sub
		''' <summary>
		''' Reports each failed step with its own message. Any exception becomes a 500 error
		''' carrying the exception message.
		''' </summary>
		Public Overrides Sub getHandler()
			'GET is used to retrieve an existing media plan voucher
			Dim vendorID As String = ""
			Dim invoiceNumber As String = ""
			Dim invoiceLinkID As String = ""
			Dim vendorKey As Long = 0
			Dim voucherKey As Long = 0
			Dim voucherData As New ASObject
			Dim moduleProcessor As New Voucher
			Dim remoteRequest As New RemoteObjectRequest(companyKey, userKey)
			Try
				If request.QueryString.HasKeys() Then
					' vendorID and invoiceNumber must both be present. invoiceLinkID is optional
					' and becomes an empty string when absent.
					If request.QueryString("vendorID") IsNot Nothing _
					  And request.QueryString("invoiceNumber") IsNot Nothing Then
						' A present but empty vendorID is rejected here, while an empty
						' invoiceNumber still goes on to the lookup.
						If request.QueryString("vendorID").Length > 0 Then
							vendorID = request.QueryString("vendorID")
							vendorKey = ag.ValidVendor(companyKey, vendorID, 0, -1)
							invoiceNumber = request.QueryString("invoiceNumber")
							invoiceLinkID = OverrideBlank(request.QueryString("invoiceLinkID"), "")
							voucherKey = ag.ValidMediaPlanVoucher(companyKey, vendorKey, invoiceNumber, invoiceLinkID, -1)
							' Only a positive key counts as found; zero or a negative value means
							' no matching voucher.
							If voucherKey > 0 Then
								remoteRequest.clearParams()
								remoteRequest.addParam("MediaPlanVoucherKey", voucherKey)
								Dim processResults As ASObject = moduleProcessor.getData(remoteRequest)
								Dim voucher As ASObject = processResults("data")("mediaplanvoucher")
								Dim vendorId2 As String = OverrideBlank(voucher("VendorID"), String.Empty)
								Dim vendorName As String = OverrideBlank(voucher("VendorName"), String.Empty)
								' Builds the display name, e.g. "V01" and "North" give "V01 -
								' North". If the name is blank the result is just "V01", and if
								' both are blank it is "".
								voucher("VendorFullName") = If(vendorId2.Length > 0 AndAlso vendorName.Length > 0, vendorId2 & " - " & vendorName, vendorId2 & vendorName)
								Dim textFields As New ArrayList
								voucherData.Add("header", getArrayListFromASObject(voucher, textFields))
								voucherData.Add("detail", getArrayListFromDataTable(voucher("details"), textFields, Nothing))
								data.Add("mediaplanvoucher", voucherData)
							Else
								appendError("Unable to find the Media Plan Voucher.", "", 0)
							End If
						Else
							appendError("The Media Plan Vendor is missing.", "", 0)
						End If
					Else
						appendError("The Media Plan Vendor ID or Invoice Number is missing", "", 0)
					End If
				Else
					appendError("Missing Request Keys", "", 0)
				End If
			Catch ex As Exception
				appendError("Unknown error: " & ex.Message, "", 500)
			Finally

			End Try
		End Sub

		''' <summary>
		''' Copies the request's camelCase fields into the processor's column names. Each detail
		''' needs a key: a detail whose linkID matches a stored detail gets that key, and any other
		''' detail gets a unique negative key (-1, -2, ...). The key is written into both the
		''' outgoing row and the caller's detail object, so the keys in the processor's returned key
		''' map can later be matched back to the caller's rows.
		''' </summary>
		Private Sub addMediaPlanFields(ByVal dest As ASObject, ByRef src As ASObject)
			Dim textFields As New ArrayList
			Dim tmp As New ASObject
			dest("isImport") = isImport
			addField(dest, src, "VendorKey", "vendorID", False, Nothing)
			addField(dest, src, "MediaPlanKey", "planID", False, Nothing)
			addField(dest, src, "InvoiceNumber", "invoiceNumber", False, Nothing)
			addField(dest, src, "InvoiceDate", "invoiceDate", False, Nothing)
			addField(dest, src, "PostingDate", "postingDate", False, Nothing)
			addField(dest, src, "InvoiceLinkID", "invoiceLinkID", False, Nothing)
			addField(dest, src, "OrderLinkID", "orderLinkID", False, Nothing)
			addField(dest, src, "BottomLineInvoice", "bottomLineInvoice", False, Nothing)
			addField(dest, src, "InvoiceTotal", "invoiceTotal", False, Nothing)
			addField(dest, src, "CurrencyID", "currency", False, Nothing)
			'Details
			Dim neg = 0
			Dim tmpVoucherDetailKey As Long = 0
			Dim tmpLinkID As String = ""
			If src.ContainsKey("details") Then
				For Each detail As ASObject In src("details")
					' The header's importMap is copied onto every detail before the detail is
					' mapped.
					If src.ContainsKey("importMap") Then
						detail("importMap") = src("importMap")
					End If
					tmp = New ASObject
					' The counter drops on every detail, even when a stored key is found. With
					' three details where only the second matches stored key 57, the keys are -1,
					' 57, -3.
					neg -= 1 'decrement negative counter for the vouchters we are generating
					tmpVoucherDetailKey = 0
					tmpLinkID = OverrideBlank(detail("linkID"), "")
					If tmpLinkID.Length > 0 Then
						tmpVoucherDetailKey = ag.ValidMediaPlanVoucherDetail(companyKey, tmpLinkID, -1)
					End If
					If tmpVoucherDetailKey > 0 Then
						tmp("MediaPlanVoucherDetailKey") = tmpVoucherDetailKey
						detail("mediaPlanVoucherDetailKey") = tmpVoucherDetailKey
					Else
						tmp("MediaPlanVoucherDetailKey") = neg
						detail("mediaPlanVoucherDetailKey") = neg
					End If
					addField(tmp, detail, "LinkID", "linkID", False, Nothing)
					addField(tmp, detail, "SpotLinkID", "spotLinkID", False, Nothing)
					addField(tmp, detail, "Description", "description", False, Nothing)
					addField(tmp, detail, "Quantity", "quantity", False, Nothing)
					addField(tmp, detail, "Cost", "appliedCost", False, Nothing)
					addField(tmp, detail, "Markup", "commission", False, Nothing)
					addField(tmp, detail, "UnitCost", "unitRate", False, Nothing)
					addField(tmp, detail, "Gross", "gross", False, Nothing)
					addField(tmp, detail, "AmountToBill", "amountToBill", False, Nothing)
					addField(tmp, detail, "LastVoucher", "lastVoucher", False, Nothing)
					' Only rows with an existing positive key are flagged for update or delete,
					' and the action text is compared case-insensitively. New rows with negative
					' keys get neither flag, even if their action is DELETE.
					If OverrideBlank(tmp("MediaPlanVoucherDetailKey"), 0&, "") > 0& And UCase(OverrideBlank(detail("action"), "")) <> "DELETE" Then
						tmp("updateItem") = 1
					End If
					If OverrideBlank(tmp("MediaPlanVoucherDetailKey"), 0&, "") > 0& And UCase(OverrideBlank(detail("action"), "")) = "DELETE" Then
						tmp("deleteItem") = 1
					End If
					textFields.Add(tmp)
				Next
			End If
			' "details" is always added, as an empty array when the source has none. Callers
			' therefore pass a fresh dest.
			dest.Add("details", textFields.ToArray())
		End Sub
		''' <summary>
		''' A batch over 100 items or with no items is rejected as a whole with a status code.
		''' Otherwise items are processed one by one, and one item failing does not stop the rest.
		''' </summary>
		Public Overrides Sub postHandler()
			log("Inside post handler", context.Request.HttpMethod, False)
			Dim mediaPlanVoucher As New Framework.EDI(Framework.EDI.ImportType.MediaPlanVouchers, companyKey, userKey)
			Dim result As New ASObject
			Dim requestMediaPlanVoucher As New ASObject
			Dim moduleResults As New ASObject
			Dim tmpMediaPlanVoucherKey As Long = 0
			Dim tmpVendorID As Long = 0
			If parms("array").Length > 100 Then
				'return TOO_MANY_REQUESTS
				result.Clear()
				result.Add("error", responseErrors("-900", "mediaplanvoucher"))
				appendError(result)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			ElseIf parms("array").Length = 0 Then 'nothing in array
				result.Clear()
				result.Add("error", responseErrors("-901", "mediaplanvoucher"))
				appendError(result)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Else
				For Each o As Object In parms("array")
					result = New ASObject
					moduleResults = New ASObject
					requestMediaPlanVoucher = New ASObject
					tmpMediaPlanVoucherKey = 0
					' POST requires an invoice number per item; an item without one is reported
					' and skipped.
					If OverrideBlank(o("invoiceNumber")).Length = 0 Then
						result.Add("error", responseErrors("-902", "mediaplanvoucher"))
						appendError(result)
						Continue For
					End If
					' Unlike PUT, POST also maps addMediaPlanVoucher, passing 1 where the other
					' fields pass Nothing.
					addField(requestMediaPlanVoucher, o, "AddMediaPlanVoucher", "addMediaPlanVoucher", False, 1)
					addMediaPlanFields(requestMediaPlanVoucher, o)
					mediaPlanVoucher.parentChildMode = True
					moduleResults = mediaPlanVoucher.ProcessData(requestMediaPlanVoucher, False)

					If moduleResults.ContainsKey("errors") Then
						' The item's gridKey is copied into the handler's gridKey before the error
						' is built.
						If OverrideBlank(o("gridKey")).Length > 0 Then
							gridKey = o("gridKey")
						End If
						Dim errorType As String = ""
						Try
							' The first error's errorType is used. If the errors structure cannot
							' be read that way, "mediaplanVoucher" is used instead.
							errorType = moduleResults("errors")(0)("errorType")
						Catch ex As Exception
							errorType = "mediaplanVoucher"
						End Try
						result.Add("error", responseErrors(moduleResults, errorType, StatusCodes.BAD_REQUEST))
						appendError(result)
					Else
						tmpMediaPlanVoucherKey = moduleResults("MediaPlanVoucherKey")
						' The voucher key is returned only when positive, and then only in
						' encrypted form.
						If tmpMediaPlanVoucherKey > 0 Then
							result.Add("mediaPlanVoucherKey", Encrypt(tmpMediaPlanVoucherKey))
						End If
						'set mediaplan voucher Detail id for unposted items
						'requires API to pass back gridKey for each item
						setDetailKeys(o, moduleResults("keyMap"), "mediaPlanVoucherDetailKey")
						' The original item is echoed back, with the detail keys already rewritten
						' by the call above.
						result.Add("data", o)
						appendSuccess(result)
					End If
				Next
			End If

		End Sub
		''' <summary>
		''' First builds an old-key to new-key table from keyMap; if an old key appears more than
		''' once, the first mapping wins. Each detail with a nonzero key then gets an encrypted key:
		''' the mapped new key if one exists, otherwise its own key. For example, -1 mapped to 812
		''' becomes Encrypt(812), while an unmapped 57 becomes Encrypt(57). Details whose key is 0
		''' are left unchanged.
		''' </summary>
		Private Sub setDetailKeysForUpdates(ByVal item As ASObject, ByVal keyMap As Array, keyName As String)
			If item("details") Is Nothing Then Exit Sub
			Dim myMaps As New Hashtable
			Dim tmpOldKey As Long
			Dim tmpNewKey As Long
			Dim tmpNewEncKey As String
			For i As Long = 0 To keyMap.Length() - 1
				tmpOldKey = keyMap(i).OldKey
				tmpNewKey = keyMap(i).NewKey
				If Not myMaps.ContainsKey(tmpOldKey) Then
					myMaps.Add(tmpOldKey, tmpNewKey)
				End If
			Next
			For Each detail In item("details")
				tmpOldKey = OverrideBlank(detail(keyName), 0&, "")
				If tmpOldKey = 0 Then
					Continue For
				End If
				If myMaps.ContainsKey(tmpOldKey) Then
					tmpNewKey = myMaps(tmpOldKey)
					tmpNewEncKey = Encrypt(tmpNewKey)
					detail(keyName) = tmpNewEncKey
				Else
					detail(keyName) = Encrypt(tmpOldKey)
				End If
			Next
		End Sub

		''' <summary>
		''' Same batch rules and per-item flow as POST. The differences are that there is no invoice
		''' number check and no addMediaPlanVoucher field, updates are forced, and detail keys are
		''' rewritten by setDetailKeysForUpdates.
		''' </summary>
		Public Overrides Sub putHandler()
			log("Inside put Handler", context.Request.HttpMethod, False)
			Dim mediaPlanVoucher As New Framework.EDI(Framework.EDI.ImportType.MediaPlanVouchers, companyKey, userKey)
			Dim result As New ASObject
			Dim requestMediaPlanVoucher As New ASObject
			Dim moduleResults As New ASObject
			Dim tmpMediaPlanVoucherKey As Long = 0
			Dim tmpVendorID As Long = 0
			If parms("array").Length > 100 Then
				'return TOO_MANY_REQUESTS
				result.Clear()
				result.Add("error", responseErrors("-900", "mediaplanvoucher"))
				appendError(result)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			ElseIf parms("array").Length = 0 Then 'nothing in array
				result.Clear()
				result.Add("error", responseErrors("-901", "mediaplanvoucher"))
				appendError(result)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Else
				For Each o As Object In parms("array")
					result = New ASObject
					moduleResults = New ASObject
					requestMediaPlanVoucher = New ASObject
					tmpMediaPlanVoucherKey = 0
					addMediaPlanFields(requestMediaPlanVoucher, o)
					mediaPlanVoucher.parentChildMode = True
					' Passing True here is the only difference in the processor call between PUT
					' and POST.
					moduleResults = mediaPlanVoucher.ProcessData(requestMediaPlanVoucher, True) 'force updates since this is the PUT method
					If moduleResults.ContainsKey("errors") Then
						If OverrideBlank(o("gridKey")).Length > 0 Then
							gridKey = o("gridKey")
						End If
						Dim errorType As String = ""
						Try
							errorType = moduleResults("errors")(0)("errorType")
						Catch ex As Exception
							errorType = "mediaplanVoucher"
						End Try
						result.Add("error", responseErrors(moduleResults, errorType, StatusCodes.BAD_REQUEST))
						appendError(result)
					Else
						tmpMediaPlanVoucherKey = moduleResults("MediaPlanVoucherKey")
						If tmpMediaPlanVoucherKey > 0 Then
							result.Add("mediaPlanVoucherKey", Encrypt(tmpMediaPlanVoucherKey))
						End If
						'set mediaplan voucher Detail id for unposted items
						'requires API to pass back gridKey for each item
						setDetailKeysForUpdates(o, moduleResults("keyMap"), "mediaPlanVoucherDetailKey")
						result.Add("data", o)
						appendSuccess(result)
					End If
				Next
			End If
		End Sub
		''' <summary>
		''' Finds the voucher with the same query-string lookup as GET. Every lookup failure,
		''' whatever the cause, adds only the code "-504" to errors rather than a message.
		''' </summary>
		Public Overrides Sub deleteHandler()
			Dim module1 As New Modules.Media.Voucher
			Dim remoteRequest As New RemoteObjectRequest(companyKey, userKey)
			Dim result As New ASObject
			Dim processResults As ASObject
			Dim vendorID As String = ""
			Dim invoiceNumber As String = ""
			Dim invoiceLinkID As String = ""
			Dim vendorKey As Long = 0
			Dim voucherKey As Long = 0 'tmp var
			Try
				If request.QueryString.HasKeys() Then
					If request.QueryString("vendorID") IsNot Nothing _
						And request.QueryString("invoiceNumber") IsNot Nothing Then
						If request.QueryString("vendorID").Length > 0 Then
							vendorID = request.QueryString("vendorID")
							vendorKey = ag.ValidVendor(companyKey, vendorID, 0, -1)
							invoiceNumber = request.QueryString("invoiceNumber")
							invoiceLinkID = OverrideBlank(request.QueryString("invoiceLinkID"), "")
							voucherKey = ag.ValidMediaPlanVoucher(companyKey, vendorKey, invoiceNumber, invoiceLinkID, -1)
							If voucherKey > 0 Then
								remoteRequest.clearParams()
								remoteRequest.addParam("MediaPlanVoucherKey", voucherKey)
								processResults = module1.deleteData(remoteRequest)
								' A non-null "errors" entry means the delete failed, and only the
								' first error's message is returned.
								If processResults("errors") IsNot Nothing Then
									result.Add("error", processResults("errors")(0)("message"))
									appendError(result)
								Else
									result.Add("message", "Media Plan Vendor Invoice Deleted.")
									appendSuccess(result)
								End If
							Else
								errors.Add("-504")
							End If
						Else
							errors.Add("-504")
						End If
					Else
						errors.Add("-504")
					End If
				Else
					errors.Add("-504")
				End If

			Catch ex As Exception
				appendError("Unknown error: " & ex.Message, "", 500)
			Finally

			End Try
		End Sub

	End Class
End Namespace
